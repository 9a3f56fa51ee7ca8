using System.IO;
using System.Runtime.InteropServices;
using VALRETIA.Framework.Text;

namespace VALRETIA.ToolsBase
{
    public static class ToolBaseFunctions
    {
        /// <summary>The result codes of the NLS lookups (NLS.GetNLString, GetNLInt).</summary>
        public enum NLSError
        {
            NLS_NOT_FOUND = NLS.NLS_NOT_FOUND,
            NLS_SUBTITUDE_ERROR = NLS.NLS_SUBSTITUTE_ERROR,
            NLS_VALUE_ERROR = NLS.NLS_VALUE_ERROR
        }

        /// <summary>Releases a COM object (a Solid Edge object) at once; other objects are left alone.</summary>
        public static void ReleaseCOM(object comObject)
        {
            if (comObject != null && Marshal.IsComObject(comObject))
                Marshal.ReleaseComObject(comObject);
        }

        /// <summary>
        /// The folder of the language files for a tool DLL in dllDirectory: its Languages folder, or the Languages
        /// folder of the add-in beside the Tools folder the DLL lies in.
        /// </summary>
        public static string GetLanguageSource(string dllDirectory)
        {
            string languages = Path.Combine(dllDirectory, "Languages");
            if (Directory.Exists(languages)) return languages;
            string parent = Path.GetDirectoryName(dllDirectory);
            return parent == null ? languages : Path.Combine(parent, "Languages");
        }

        /// <summary>Shows a prompt in Solid Edge's status bar.</summary>
        public static void SetStatusBar(SolidEdgeFramework_VALRETIA.Application application, string text)
        {
            if (application != null) application.StatusBar = text ?? "";
        }
    }
}
