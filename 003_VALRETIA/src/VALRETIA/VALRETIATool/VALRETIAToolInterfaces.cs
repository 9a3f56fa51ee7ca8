using System.Collections.ObjectModel;

// The contract between the add-in and its tools. A tool assembly has the public classes VALRETIATool
// (IPBUTool, with the constant VALRETIA_TOOL_INTERFACE naming the version) and VALRETIAToolInfo (IPBUToolInfo).
// Version 1 tools are initialised with the Solid Edge application, version 2 tools with the add-in object.

namespace VALRETIATool.VALRETIAToolInterfaces1
{
    public interface IPBUTool
    {
        bool InitializeTool(string Language, ref object SEApplication);
        bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath);
        bool TerminateTool();
        int GetCommandCount();
        string GetCommandText(short i);
        string GetCommandDescription(short i);
        string GetCommandStatusBar(short i);
        string GetCommandGroup(short i);
        string GetCommandIconFile(short i);
        int GetCommandStyle(short i);
        int GetHelpContext(short i);
        string GetHelpFile(short i);
        void SetHelpFile(string HelpFile);
        void StartCommand(short CmdIndex, ref object SEDocument);
        int GetUpdatedUICommand(short i);
        Collection<int> GetEnvironmentCommands(string EnvCatid);
    }

    public interface IPBUToolInfo
    {
        string GetLanguage();
        void SetLanguage(string Language);
        string GetToolShortName();
        string GetToolName();
        string GetToolDescription();
        int GetToolIndex();
        string GetToolKey();
        int GetToolSEVersion();
    }
}

namespace VALRETIATool.VALRETIAToolInterfaces2
{
    public interface IPBUTool : VALRETIAToolInterfaces1.IPBUTool
    {
        bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath);
    }

    public interface IPBUToolInfo : VALRETIAToolInterfaces1.IPBUToolInfo
    {
    }
}
