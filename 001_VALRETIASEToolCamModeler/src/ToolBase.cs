using System;

namespace VALRETIA.SETool.CamModeler
{
	/// <summary>
	/// This is the most abstract definition of the tool.
	/// </summary>
  internal static class ToolBase
  {
    public const int    MY_SE_VERSION       = 224;
    public const int    MY_SE_MAX_VERSION   = 224;
    public const int    MY_TOOL_INDEX       = 5;
    public const string MY_SHORT_NAME       = "CamMod_2";          // internal name, e.g. for use in Option File ("_ShortName")
    
    // short name, must (!) be same as in ToolXmlDefinition.xml - Tool Key
    public const string MY_NAME             = "CAM Modeler";                         // tool name
    public const string MY_DESC             = "Build minimum/maximum/centered 3D model from dimension tolerances";   // tool description

    public const string MY_TOOL_UID         = "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";

    internal const string GLOBAL_PREF_CLASS_CAT     = "VALRETIAToolGlobalPreferences";


    // This is a tool specific setting. It is used for language selection dialog.

    /// <summary>
    /// String specifying the language to be used for each tool to use if no
    /// preferences are set or available.</summary>
    public const string MY_TOOL_DEFAULT_LANGUAGE   = "en-US";

    public const bool   MY_TOOL_NEEDS_GLOBAL_PREFS = false;

    // information about the attributes that this tool schedules
    /// <summary>name of the Setool attribute set</summary>
    public const string ATTR_SET_NAME = "PBUCAMAction"; // Attribut-Set-Name für SE-Variablentabelle


    public const bool MY_TOOL_HAS_COMMANDS = true;     // informing the framework that the tool supports custom commands

    public enum ECommandId : int
    {
      CamMod = 0
    }


    public const Int32 FORM_DEF_X = 10;   // formating variable for form
    public const Int32 FORM_DEF_Y = 120;  // formating variable for form

    private const String PRIVATE_CONFIG_FILE_SUB_PATH = @"VALRETIA\VALRETIA_Tools";

  }
}
