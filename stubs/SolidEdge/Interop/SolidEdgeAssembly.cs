// Stand-in for Solid Edge's assembly interop (renamed SolidEdgeAssembly_VALRETIA): the types and members the
// project's code uses. AssemblyDocument and Occurrences come from 003_VALRETIA/src/SolidEdgeAssembly_VALRETIA.
namespace SolidEdgeAssembly_VALRETIA
{
    public interface Occurrence
    {
    }
}
