/*
 * Wraps the host's collection of occurrences as a COM-imported IDispatch interface, with indexed
 * access through Item, a Count, and enumeration by foreach through the inherited IEnumerable.
 */
namespace SolidEdgeAssembly_VALRETIA
{
    using System;
    using System.Collections;
    [global::System.Reflection.DefaultMemberAttribute("Item")]
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.GuidAttribute("7AD88CC9-E2F4-11D2-BED3-080036B4D502")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface Occurrences : global::System.Collections.IEnumerable
    {

        /// <summary>
        /// Dispatch id 0 makes Item the COM default member, which matches the DefaultMember
        /// attribute. The index is passed as a VARIANT, so callers may give any value the host
        /// accepts as an index.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0)]
        [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        SolidEdgeAssembly_VALRETIA.Occurrence Item([global::System.Runtime.InteropServices.In(), global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);

        int Count { get; }
    }
}
