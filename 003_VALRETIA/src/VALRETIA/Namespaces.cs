// Framework namespaces that files of the library import and that hold nothing the built code uses.
namespace VALRETIA.Framework.Log { }

namespace VALRETIA.AssemblyData { }
