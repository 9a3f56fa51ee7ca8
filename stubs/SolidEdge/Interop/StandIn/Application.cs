// Stand-in for the Solid Edge application object (the host is not rebuilt): version, documents kept as
// XML files, environments, application events. VB's CreateObject("SolidEdge.Application") finds it by its ProgId.
using System;
using System.Runtime.InteropServices;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    [ProgId("SolidEdge.Application")]
    [ComVisible(true)]
    public class StandInApplication : SolidEdgeFramework_VALRETIA.Application
    {
        public const string StandInVersion = "224.0.5.12";

        private readonly StandInDocuments _documents;
        private readonly StandInEnvironments _environments = new StandInEnvironments();
        private string _activeEnvironment = StandInEnvironments.ApplicationName;

        public StandInApplication()
        {
            _documents = new StandInDocuments(this);
            Events = new StandInApplicationEvents();
            // An installed Solid Edge has its user settings key; add-ins add to it (e.g. start page links).
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\Siemens\Solid Edge\Version 224")?.Close();
        }

        public string Version { get; set; } = StandInVersion;
        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public bool Interactive { get; set; } = true;
        private bool _useBiDM;

        /// <summary>The option "use built-in data management" (off unless set): bGet reads it into Value, else sets it.</summary>
        public void Get_Set_UseBiDM_SEOption(bool bGet, ref bool Value)
        {
            if (bGet) Value = _useBiDM;
            else _useBiDM = Value;
        }

        /// <summary>The material table; it reads the gage from the document's &lt;Material&gt;.</summary>
        public MatTable GetMaterialTable() => new StandInMaterialTable();
        public bool Quitted { get; private set; }

        /// <summary>The object that raises the application events.</summary>
        public StandInApplicationEvents Events { get; }
        public object ApplicationEvents => Events;

        public Documents Documents => _documents;
        public StandInDocuments StandInDocuments => _documents;
        public object ActiveDocument => _documents.Active;
        public DocumentTypeConstants ActiveDocumentType => _documents.Active?.Type ?? DocumentTypeConstants.igUnknownDocument;

        public Environments Environments => _environments;
        public string ActiveEnvironment => _activeEnvironment;

        /// <summary>Switches the active environment and raises AfterEnvironmentActivate when it changes.</summary>
        public void ActivateEnvironment(string name)
        {
            if (name == _activeEnvironment) return;
            _activeEnvironment = name;
            Events.RaiseAfterEnvironmentActivate(_environments.Item(name));
        }

        /// <summary>The environment a document is edited in, "Application" without one.</summary>
        internal void ActivateEnvironmentFor(StandInDocument doc)
        {
            ActivateEnvironment(doc == null ? StandInEnvironments.ApplicationName : doc.EnvironmentName);
        }

        /// <summary>The classes file (ISO 286 fit classes) shipped beside the stand-in; global parameter igSEClassesFile.</summary>
        public string ClassesFile { get; set; } = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(StandInApplication).Assembly.Location), "ISO286Classes.txt");

        public void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value)
        {
            if (Parameter == ApplicationGlobalConstants.igSEClassesFile) Value = ClassesFile;
            if (Colors.TryGetValue(Parameter, out int color)) Value = color;
        }

        /// <summary>The colour settings (global parameters) as Windows COLORREFs 0x00BBGGRR; -1 (0xFFFFFFFF): none set.</summary>
        public System.Collections.Generic.Dictionary<ApplicationGlobalConstants, int> Colors { get; } =
            new System.Collections.Generic.Dictionary<ApplicationGlobalConstants, int>
            {
                [ApplicationGlobalConstants.seApplicationGlobalHighlightSetColor1] = 0x0000FF,
                [ApplicationGlobalConstants.seApplicationGlobalDrivingColor] = 0x000000,
                [ApplicationGlobalConstants.seApplicationGlobalDrivenColor] = 0xC00000,
                [ApplicationGlobalConstants.seApplicationGlobalPMIColor] = -1,
            };

        public string StatusBar { get; set; } = "";

        /// <summary>The running command (one at a time), null when none runs.</summary>
        public StandInCommand RunningCommand { get; internal set; }
        private int _lastCommandId = 40000;

        /// <summary>A new add-in command; its Start ends the command that runs.</summary>
        public Command CreateCommand(CmdType CmdFlags) => new StandInCommand(this, ++_lastCommandId);

        /// <summary>The Teamcenter connection; its CacheFolder (initially the SOLIDEDGE_STANDIN_TEAMCENTER environment variable) logs it on.</summary>
        public StandInTeamcenter Teamcenter { get; } = new StandInTeamcenter(System.Environment.GetEnvironmentVariable("SOLIDEDGE_STANDIN_TEAMCENTER"));
        public object SolidEdgeTCE => Teamcenter;

        /// <summary>The handle of the stand-in's main window (set by the stand-in program), 0 without one.</summary>
        public int HWnd { get; set; }
        public int WindowState { get; set; }

        /// <summary>Solid Edge runs its pending idle work; the stand-in has none.</summary>
        public void DoIdle()
        {
        }

        public void Quit()
        {
            _documents.CloseAll();
            Quitted = true;
        }
    }

    /// <summary>Raises the application events from what happens in the stand-in.</summary>
    public class StandInApplicationEvents : ISEApplicationEvents_Event
    {
        public event ISEApplicationEvents_AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;
        public event ISEApplicationEvents_DocumentEventHandler BeforeDocumentSave;
        public event ISEApplicationEvents_DocumentEventHandler AfterDocumentSave;
        public event ISEApplicationEvents_DocumentEventHandler AfterActiveDocumentChange;
        public event ISEApplicationEvents_DocumentEventHandler AfterDocumentOpen;
        public event ISEApplicationEvents_CommandEventHandler BeforeCommandRun;
        public event ISEApplicationEvents_CommandEventHandler AfterCommandRun;

        internal void RaiseAfterEnvironmentActivate(object env) => AfterEnvironmentActivate?.Invoke(env);
        internal void RaiseBeforeDocumentSave(object doc) => BeforeDocumentSave?.Invoke(doc);
        internal void RaiseAfterDocumentSave(object doc) => AfterDocumentSave?.Invoke(doc);
        internal void RaiseAfterActiveDocumentChange(object doc) => AfterActiveDocumentChange?.Invoke(doc);
        internal void RaiseAfterDocumentOpen(object doc) => AfterDocumentOpen?.Invoke(doc);
        internal void RaiseBeforeCommandRun(int id) => BeforeCommandRun?.Invoke(id);
        internal void RaiseAfterCommandRun(int id) => AfterCommandRun?.Invoke(id);
    }
}
