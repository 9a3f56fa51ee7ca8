// Stand-in for Solid Edge's framework interop (renamed SolidEdgeFramework_VALRETIA): only the types,
// members and enum names the project's code uses. The classes behind them are in StandIn/.
using System;
using System.Collections;

namespace SolidEdgeFramework_VALRETIA
{
    public enum SeConnectMode { seConnectAtStartup = 0, seConnectByUser = 1, seConnectExternally = 2 }

    public enum SeDisconnectMode { seDisconnectAtShutdown = 0, seDisconnectByUser = 1, seDisconnectExternally = 2 }

    public enum SeControlType { seControlTypeCommandBarButton = 1 }

    public enum DocumentTypeConstants
    {
        igUnknownDocument = 0, igPartDocument = 1, igDraftDocument = 2, igAssemblyDocument = 3,
        igSheetMetalDocument = 4, igSyncPartDocument = 8, igSyncSheetMetalDocument = 9, igSyncAssemblyDocument = 10
    }

    /// <summary>What Solid Edge calls on an add-in it loads.</summary>
    public interface ISolidEdgeAddIn
    {
        void OnConnection(object Application, SeConnectMode ConnectMode, AddIn AddInInstance);
        void OnConnectToEnvironment(string EnvCatID, object pEnvironmentDispatch, bool bFirstTime);
        void OnDisconnection(SeDisconnectMode DisconnectMode);
    }

    public interface Application
    {
        string Version { get; }
        bool Visible { get; set; }
        object ApplicationEvents { get; }
        object ActiveDocument { get; }
        DocumentTypeConstants ActiveDocumentType { get; }
        Documents Documents { get; }
        bool ScreenUpdating { get; set; }
        bool Interactive { get; set; }
        /// <summary>Built-in data management: bGet true reads the option into Value, false sets it.</summary>
        void Get_Set_UseBiDM_SEOption(bool bGet, ref bool Value);
        Environments Environments { get; }
        string ActiveEnvironment { get; }
        void Quit();
        bool DisplayAlerts { get; set; }
        void DoIdle();
        void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value);
        /// <summary>A command of an add-in, run as Solid Edge runs its own: Start, then Done ends it.</summary>
        Command CreateCommand(CmdType CmdFlags);
        /// <summary>The text of the status bar.</summary>
        string StatusBar { get; set; }
        /// <summary>The Teamcenter connection (a SolidEdgeTCE).</summary>
        object SolidEdgeTCE { get; }
        /// <summary>The handle of Solid Edge's main window.</summary>
        int HWnd { get; }
        /// <summary>The state of the main window (SeWindowState).</summary>
        int WindowState { get; }
    }

    /// <summary>The kind of an add-in command: igCmdDlgBar for a command with its own dialogs.</summary>
    public enum CmdType { igCmd = 0, igCmdDlgBar = 1 }

    /// <summary>A running command: Start raises BeforeCommandRun, setting Done ends it (Terminate, then AfterCommandRun).</summary>
    public interface DISECommand
    {
        void Start();
        bool Done { get; set; }
        /// <summary>The command's mouse: what it locates and the events of clicks in Solid Edge's windows.</summary>
        Mouse Mouse { get; }
    }

    public delegate void ISECommandEvents_TerminateEventHandler();
    public delegate void ISECommandEvents_ActivateEventHandler();
    public delegate void ISECommandEvents_DeactivateEventHandler();
    public delegate void ISECommandEvents_IdleEventHandler(int lCount, out bool pbMore);
    public delegate void ISECommandEvents_KeyPressEventHandler(ref short KeyAscii);

    /// <summary>A command's events: Activate when it becomes the active command (after Start), Deactivate when another
    /// command interrupts it, Idle while Solid Edge waits, KeyPress for a key, Terminate when it ends.</summary>
    public interface ISECommandEvents_Event
    {
        event ISECommandEvents_TerminateEventHandler Terminate;
        event ISECommandEvents_ActivateEventHandler Activate;
        event ISECommandEvents_DeactivateEventHandler Deactivate;
        event ISECommandEvents_IdleEventHandler Idle;
        event ISECommandEvents_KeyPressEventHandler KeyPress;
    }

    public interface Command : DISECommand, ISECommandEvents_Event
    {
    }

    /// <summary>What the mouse of a command locates: LocateMode 1 one element; AddToLocateFilter(34) dimensions only.</summary>
    public interface DISEMouse
    {
        bool EnabledMove { get; set; }
        bool EnabledDrag { get; set; }
        int WindowTypes { get; set; }
        int LocateMode { get; set; }
        void ClearLocateFilter();
        void AddToLocateFilter(int Filter);
    }

    /// <summary>sButton 1 left, 2 right, 3 middle; sShift 1 Shift, 2 Ctrl, 4 Alt; pGraphicDispatch the located element or null.</summary>
    public delegate void ISEMouseEvents_MouseClickEventHandler(short sButton, short sShift, double dX, double dY, double dZ,
        object pWindowDispatch, int lKeyPointType, object pGraphicDispatch);

    public interface ISEMouseEvents_Event
    {
        event ISEMouseEvents_MouseClickEventHandler MouseClick;
    }

    public interface Mouse : DISEMouse, ISEMouseEvents_Event
    {
    }

    /// <summary>The layers of a draft sheet (1-based).</summary>
    public interface Layers
    {
        int Count { get; }
        Layer Item(object Index);
    }

    public interface Layer
    {
        string Name { get; }
    }

    /// <summary>The state of Solid Edge's main window (0: shown normally).</summary>
    public enum SeWindowState { igWindowMinimized = 1 }

    /// <summary>Objects drawn highlighted in the document's windows.</summary>
    public interface HighlightSets
    {
        int Count { get; }
        HighlightSet Add();
        HighlightSet Item(object Index);
    }

    public interface HighlightSet
    {
        int Count { get; }
        /// <summary>The colour as a Windows COLORREF (0x00BBGGRR).</summary>
        int Color { get; set; }
        void AddItem(object Item);
        void RemoveAll();
        void Draw();
        void Delete();
    }

    /// <summary>The connection of Solid Edge to Teamcenter.</summary>
    public interface SolidEdgeTCE
    {
        void GetTeamCenterMode(out bool bTeamCenterMode);
        void GetPDMCachePath(out string CachePath);
        /// <summary>Downloads (bOnlyDownload) a file of the item revision into the cache.</summary>
        void CheckOutDocumentsFromTeamCenterServer(string bstrItemId, string bstrItemRevId, bool bOnlyDownload, string bstrFileName,
            DocumentDownloadLevel eDownloadLevel);
        /// <summary>The kind of session: "Online", "Offline" (the server is not reached) or "Concept".</summary>
        string SessionMode { get; }
        /// <summary>The item revision a file (a dataset) belongs to and the dataset's state; false when Teamcenter has no such file.
        /// ModifiedSeconds: the dataset's last change, in seconds since 1970 (UTC).</summary>
        bool GetDatasetInfo(string FileName, out string ItemId, out string ItemRevId, out string ItemName, out string ItemType,
            out string Status, out string CheckedOutBy, out int ModifiedSeconds);
        /// <summary>Where-used: the file names of the drafts whose views show the model file.</summary>
        string[] GetWhereUsedDrafts(string ModelFileName);
        /// <summary>The item types: each key with the name shown for it.</summary>
        void GetItemTypes(out string[] Keys, out string[] DisplayNames);
    }

    /// <summary>How far a download from Teamcenter follows the links of the file.</summary>
    public enum DocumentDownloadLevel { SEECDownloadFirstLevel = 1 }

    public interface Documents : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
        object Open(string Filename, object DocRelationAutoServer = null, object AltPath = null,
            object RecognizeFeaturesIfPartTemplate = null, object RevisionRuleOption = null,
            object StopFileOpenIfRevisionRuleNotApplicable = null);
        void Close();
        /// <summary>Opens the document without a window, leaving the active document as it is.</summary>
        object OpenInBackground(string Filename);
    }

    public interface SolidEdgeDocument
    {
        string Name { get; }
        string FullName { get; }
        string Path { get; }
        Application Application { get; }
        DocumentTypeConstants Type { get; }
        void Save();
        /// <summary>The document's PropertySets.</summary>
        object Properties { get; }
        /// <summary>The application.</summary>
        object Parent { get; }
        DocumentStatus Status { get; }
        /// <summary>Summary values (LastSavedBy, DocumentNumber, RevisionNumber) read from the property sets.</summary>
        object SummaryInfo { get; }
        void Close(object SaveChanges = null, object FileName = null, object RouteWorkbook = null);
        object Variables { get; }
        HighlightSets HighlightSets { get; }
        void SaveAs(string NewName, object ReadOnlyEnforce = null, object CreationLocale = null, object AssemblyDocumentPath = null,
            object PartDocumentPath = null, object UpdateLinkInContainer = null, object UpdateAllLinksInContainer = null,
            object DocumentPathAndLinks = null, object UseFileSaveAsDialog = null);
    }

    public enum ApplicationGlobalConstants
    {
        igSEClassesFile = 1, seApplicationGlobalHighlightSetColor1, seApplicationGlobalDrivingColor, seApplicationGlobalDrivenColor,
        seApplicationGlobalPMIColor
    }

    /// <summary>The variables (here: the dimensions) of a document.</summary>
    public interface Variables
    {
        /// <summary>Criterion: a name with * and ? wildcards. VarType: VariableVarType, or 5 for dimensions with the PMI ones.</summary>
        object Query(string pFindCriterium, object NamedBy = null, object VarType = null, bool CaseInsensitive = false);
        object Translate(string VariableName);
    }

    public interface VariableList : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
    }

    public interface Windows : IEnumerable
    {
        object Item(object Index);
    }

    public interface Window
    {
        View View { get; }
    }

    public interface View
    {
        void Fit();
    }

    /// <summary>The life-cycle status; 0 available ... 6 unknown, as a list index.</summary>
    public enum DocumentStatus { igStatusInWork = 1, igStatusUnknown = 6 }

    /// <summary>The material table: gages of sheet-metal documents.</summary>
    public interface MatTable
    {
        void GetCurrentGageName(object Document, ref string GageName);
    }

    /// <summary>The attribute sets of an object (dimension, hole data, model).</summary>
    public interface AttributeSets : IEnumerable
    {
        AttributeSet Add(string Name);
        void Remove(string Name);
    }

    public interface AttributeSet : IEnumerable
    {
        string SetName { get; }
        int Count { get; }
        Attribute Add(string Name);
        void Remove(string Name);
    }

    public interface Attribute
    {
        string Name { get; }
        object Value { get; set; }
    }

    /// <summary>A document's property sets (SummaryInformation, Custom, ...).</summary>
    public interface PropertySets
    {
        Properties Item(object Index);
    }

    public interface Properties : IEnumerable
    {
        /// <summary>The property of that name; throws when there is none.</summary>
        Property Item(object Index);
        Property Add(string Name, object Value);
    }

    public interface Property
    {
        string Name { get; }
        object Value { get; set; }
        /// <summary>The value's variant type: 3 integer, 5 double, 11 boolean, 31 text, 64 date.</summary>
        int Type { get; }
        /// <summary>Removes the property from its set.</summary>
        void Delete();
    }

    public interface Environments : IEnumerable
    {
        int Count { get; }
        Environment Item(object Index);
    }

    public interface Environment
    {
        string Name { get; }
        string CATID { get; }
        CommandBars CommandBars { get; }
    }

    public interface CommandBars
    {
        CommandBarButton FindControl(SeControlType Type, object Id, object Tag, object Visible);
    }

    public interface CommandBarButton
    {
        void LoadFace(string FileName);
        int Style { get; set; }
        string HelpFile { get; set; }
        int HelpContextId { get; set; }
    }

    public interface AddIn
    {
        object Application { get; }
        string Description { get; set; }
        int GuiVersion { get; set; }
        string GUID { get; }
    }

    public interface ISEAddInEx
    {
        void SetAddInInfo(int InstanceHandle, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium,
            int IDColorBitmapLarge, int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands,
            ref Array CommandNames, ref Array CommandIDs);
        CommandBarButton AddCommandBarButton(string EnvironmentCatID, string CommandBarName, int CommandID);
    }

    /// <summary>The add-in's command sink, advised through the add-in object's connection point.</summary>
    public interface ISEAddInEventsEx
    {
        void OnCommand(int CommandID);
        void OnCommand1(int CommandID);
        void OnCommandUpdateUI(int CommandID, ref int CommandFlags, ref string MenuItemText, ref int BitmapID);
        void OnCommandUpdateUI1(int CommandID, ref int CommandFlags, ref string MenuItemText, ref int BitmapID);
        void OnCommandHelp(int hFrameWnd, int HelpCommandID, int CommandID);
        void OnCommandHelp1(int hFrameWnd, int HelpCommandID, int CommandID);
        void OnCommandOnLineHelp(int HelpCmdID, int CmdID, ref string HelpURL);
    }

    public delegate void ISEApplicationEvents_AfterEnvironmentActivateEventHandler(object theEnvironment);
    public delegate void ISEApplicationEvents_DocumentEventHandler(object theDocument);
    public delegate void ISEApplicationEvents_CommandEventHandler(int theCommandID);

    public interface ISEApplicationEvents_Event
    {
        event ISEApplicationEvents_AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;
        event ISEApplicationEvents_DocumentEventHandler BeforeDocumentSave;
        event ISEApplicationEvents_DocumentEventHandler AfterDocumentSave;
        event ISEApplicationEvents_DocumentEventHandler AfterActiveDocumentChange;
        event ISEApplicationEvents_DocumentEventHandler AfterDocumentOpen;
        event ISEApplicationEvents_CommandEventHandler BeforeCommandRun;
        event ISEApplicationEvents_CommandEventHandler AfterCommandRun;
    }
}
