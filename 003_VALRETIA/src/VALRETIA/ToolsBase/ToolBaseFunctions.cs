using System.Runtime.InteropServices;

namespace VALRETIA.ToolsBase
{
    public static class ToolBaseFunctions
    {
        /// <summary>Releases a COM object (a Solid Edge object) at once; other objects are left alone.</summary>
        public static void ReleaseCOM(object comObject)
        {
            if (comObject != null && Marshal.IsComObject(comObject))
                Marshal.ReleaseComObject(comObject);
        }
    }
}
