/*
 * Holds the tool's fixed identity, version, preference and form settings as constants. It also
 * holds the option enums for calculation type, dimension selection, output file type and file
 * suffix, which the CAM modeler uses.
 */
namespace VALRETIA.SETool.CamModeler
{
    using VALRETIA.SETool.Common;

    internal static class ToolBase
    {
        /// <summary>
        /// Both version bounds are the same number, so the supported range is the single release
        /// 224. Public constants are compiled into their callers, so changing one means rebuilding
        /// every assembly that reads it.
        /// </summary>
        public const int MY_SE_VERSION = 224;		//!< tool was developed for this release of SolidEdge
        public const int MY_SE_MAX_VERSION = 224;	//!< tool supports SolidEdge up to this release

        public const int MY_TOOL_INDEX = 5;
        public const string MY_SHORT_NAME = "CamMod";
        public const string MY_NAME = "CAM Modeler";
        public const string MY_DESC = "Build minimum/maximum/centered 3D model from dimension tolerances";
        public const string MY_TOOL_UID = "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";

        internal const string GLOBAL_PREF_CLASS_CAT = "VALRETIAToolGlobalPreferences";
        public const string MY_TOOL_DEFAULT_LANGUAGE = "en-US";
        public const bool MY_TOOL_NEEDS_GLOBAL_PREFS = false;

        public const string ATTR_SET_NAME = "PBUCAMAction";
        public const bool MY_TOOL_HAS_COMMANDS = true;

        public enum ECommandId
        {
            IdCam
        };

        public const int FORM_DEF_X = 10;
        public const int FORM_DEF_Y = 120;

        private const string PRIVATE_CONFIG_FILE_SUB_PATH = @"VALRETIA\VALRETIA_Tools";
    }

    public static class ToolOptionValues
    {

        public enum ETypeOfCalculation
        {
            /// <summary>
            /// noCalc has value zero, so a field of this enum holds it before anything sets it.
            /// </summary>
            noCalc,
            maxCalc,
            meanCalc,
            minCalc,
            user
        }

        public enum EDimSelectOption
        {
            UserDefined,
            SelectDimsWithClass,
            SelectDimsWithTolerance,
            SelectDimsWithClassAndTol
        }

        public enum EFileType
        {
            par,
            x_t,
            jt,
            xgl,
            sat,
            model,
            catpart,
            igs,
            stp,
            stl,
            plmxml
        }

        public enum EFileSuffix
        {
            Auto,
            UserDefined,
            NoSuffix
        }
    }
}
