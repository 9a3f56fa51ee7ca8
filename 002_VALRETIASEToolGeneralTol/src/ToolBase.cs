/*
 * Holds the tool's fixed identity and layout values: names, description, key, index, version
 * numbers returned to the host, default language, and default form position and minimum form size.
 * The tool info and command classes read these values.
 */
using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.Framework;
using VALRETIA.ToolsBase;
using System.Windows.Forms;

namespace VALRETIA.SETool.GeneralTol
{
    // Tool specific
    internal static class ToolBase
    {
        private static log4net.ILog logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        public const int MY_SE_VERSION = 224;
        public const int MY_SE_MAX_VERSION = 224;
        public const int MY_TOOL_INDEX = 2;
        public const string MY_SHORT_NAME = "GenTol";
        public const string MY_NAME = "General Tolerances";
        public const string MY_DESC = "Assign tolerances to dimensions (Values like DIN ISO 2768-1)";
        public const string MY_TOOL_UID = "{D92A9F6B-8871-4e55-B0DC-7B8BF5F6BF47}";
        public const string MY_HELP_FILE = "";
        internal const string GLOBAL_PREF_CLASS_CAT = "VALRETIAToolGlobalPreferences";
        public const string MY_TOOL_DEFAULT_LANGUAGE = "en-US";
        public const bool MY_TOOL_NEEDS_GLOBAL_PREFS = false;
        public const bool MY_TOOL_HAS_COMMANDS = true;
        public const int FORM_DEF_X = 10;
        public const int FORM_DEF_Y = 120;

        public const int FORM_TOL_MIN_WIDTH = 300;
        public const int FORM_TOL_MIN_HEIGHT = 300;

        private const string PRIVATE_CONFIG_FILE_SUB_PATH = @"VALRETIA\VALRETIA_Tools";

        /// <summary>
        /// The single command id; its name Cmd1 is also the catalog used for the message box title
        /// in ToleranceTableData.
        /// </summary>
        public enum ECommandId
        {
            Cmd1
        }
    }
}
