/*
 * Declares a COM-imported IDispatch interface through which managed code reads an assembly
 * document of the host application: its full name, its collection of occurrences, and several
 * flags and property objects. The runtime supplies every member body, so each call goes to the COM
 * object and nothing here holds state.
 */
namespace SolidEdgeAssembly_VALRETIA
{
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.GuidAttribute("00C6BF00-483B-11CE-951A-08003601BE52")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface AssemblyDocument
    {
        [global::System.Runtime.InteropServices.DispIdAttribute(9)]
        string FullName
        {
            // The runtime implements the getter over COM, and the BStr marshalling turns the
            // returned COM string into a managed string.
            [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [global::System.Runtime.InteropServices.DispIdAttribute(9)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Calls on an IDispatch interface are routed by dispatch id, so 16390 has to match the
        /// host's id for this property.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(16390)]
        Occurrences Occurrences
        {
            [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [global::System.Runtime.InteropServices.DispIdAttribute(16390)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        object DimensionStyles { get; }

        bool InPlaceActivated { get; }
        bool WeldmentAssembly { get; }
        bool IsFileFamilyByDocument { get; }
        AssemblyProperties AssemblyProperties { get; }
        AssemblyPhysicalProperties PhysicalProperties { get; }
    }
}
