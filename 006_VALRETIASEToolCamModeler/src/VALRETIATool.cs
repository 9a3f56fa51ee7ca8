using System;
using System.Collections.ObjectModel;
using System.Reflection;
using Microsoft.Win32;
using System.Windows.Forms;
using System.IO;
using System.Xml.Serialization;
using System.Diagnostics;
using System.Resources;

using SolidEdgeFramework_VALRETIA;
using log4net;

using VALRETIATool.VALRETIAToolInterfaces2;
using VALRETIA.ToolsBase;
using VALRETIA.SolidEdge.Teamcenter;
using VALRETIA.Framework.Text;
using VALRETIA.Framework.IO;

namespace VALRETIA.SETool.CamModeler
{
    public partial class VALRETIATool : IPBUTool
    {
        public const int VALRETIA_TOOL_INTERFACE = 2; // IPBUTool2
        private ILog _Logger = null;
        private bool _IsInitialized = false;
        private bool _CommandsUnlocked = false;
        private static SolidEdgeFramework_VALRETIA.Application _SEApplication = null;
        private static VALRETIA.AddIn.SolidEdgeAddin _SolidAddin = null;
        private static int _SolidEdgeVersion;
        private static int _SolidEdgeMPack;
        private static ToolCommands _ToolCommands = null;
        private static NLS _Nls = null;
        private static MyProgramOptions _ToolOptions = null;
        private string _HelpFile = "";
        private string _Culture;

        // SE Applicationsevents
        private ISEApplicationEvents_Event _EdgeAppEvents = null;
        private SE_Teamcenter.ETCMode _TCConnection;
        private bool _TCModeOffline;
        internal static CAM.CamWorker CamModelWorker;

        internal static SolidEdgeFramework_VALRETIA.Application SEApplication
        {
            get
            {
                return _SEApplication;
            }
        }

        internal static int SolidEdgeVersion
        {
            get
            {
                return _SolidEdgeVersion;
            }
        }

        internal static int SolidEdgeMPack
        {
            get
            {
                return _SolidEdgeMPack;
            }
        }

        internal static VALRETIA.AddIn.SolidEdgeAddin ToolAddin
        {
            get
            {
                return _SolidAddin;
            }
        }

        internal static NLS ToolNls
        {
            get
            {
                return _Nls;
            }
        }

        internal static ToolOptions ToolOptions
        {
            get
            {
                return _ToolOptions;
            }
        }

        internal static ToolCommands MyCommands
        {
            get
            {
                return _ToolCommands;
            }
        }

        #region IPBUTool implementation
#region init & terminate

        public bool InitializeTool(string Language, ref object SEApplication)
        {
            if (SEApplication == null)
            {
                return Initialize(Language, null, null, "");
            }
            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, "");
        }

        public bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath)
        {
            if (SEApplication == null)
            {
                return Initialize(Language, null, null, "");
            }
            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        public bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath)
        {
            if (SEAddin == null)
            {
                return Initialize(Language, null, null, "");
            }
            else
            {
                SolidEdgeFramework_VALRETIA.AddIn addin = SEAddin as SolidEdgeFramework_VALRETIA.AddIn;
                return Initialize(Language, addin, addin.Application as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
            }
        }

        private bool Initialize(string Language, SolidEdgeFramework_VALRETIA.AddIn SEAddin, object SEAppl, string GlobalPath)
        {
            const int _MIN_VERSION = 224;
            const int _MAX_VERSION = 224;
            bool halt = false;
            int RC = 0;
#if DEBUG
            TraceClavier tracer = null;
#endif
            _Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            _SEApplication = SEAppl as SolidEdgeFramework_VALRETIA.Application;
            if (SEAddin != null)
            {
                _SolidAddin = new AddIn.MyAddin(SEAddin);
            }
            else
            {
                _SolidAddin = new AddIn.SolidEdgeAddin(_SEApplication);
            }
            GetAppVersion(_SolidAddin);
            if ((SEAddin == null) && (SEAppl == null))
            {
                _CommandsUnlocked = true;
            }
            else
            {
                _CommandsUnlocked = CheckSEVersion(_SEApplication, _MIN_VERSION, _MAX_VERSION); // Initialize for specified SolidEdgeVersion
                if (_CommandsUnlocked)
                {
                    _EdgeAppEvents = _SEApplication.ApplicationEvents as ISEApplicationEvents_Event;
                    RegisterApplEvents();
                }
            }
            if (_Nls == null)
            {
                _Nls = new NLS();
            }
            if (Language == "")
            {
                _Culture = "en-US";
            }
            else
            {
                _Culture = Language;
            }
            if (SetMyLanguage(_Culture) == "")
            {
                halt = true;
            }

            _ToolOptions = new MyProgramOptions(GlobalPath, "CamMod");

            
#if DEBUG
            tracer = new TraceClavier(_Logger);
            tracer.TraceIn("VALRETIATool.InitializeTool");
#endif
            if ((_CommandsUnlocked == false) && (SEApplication != null))
            {
                return false;
            }

            _TCModeOffline = _ToolOptions.GlobalConfig.TCOffline;
            // Start ToolCommands
            if (_CommandsUnlocked == true)
            {
                _ToolCommands = new ToolCommands();
                _ToolCommands.HelpFile = _HelpFile;
                _ToolCommands.ToolPostActionInfo = new MyPostActionInfo();
            }
            // set TeamCenter infos
            if (_TCModeOffline == false)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
                if ((int)_TCConnection < (int)SE_Teamcenter.ETCMode.NotLoggedOn)
                {
                    _CommandsUnlocked = false;
                }
            }

            // set logger
            VALRETIAIndentConverter.Indent = 2;
            _Logger.Debug("Start VALRETIA Tool");
            _Logger.Debug($"global options : {_ToolOptions.GlobalPrefsFilename}");
            _Logger.Debug($"private options: {_ToolOptions.PrivatePrefsFilename}");
            _Logger.Debug($"private common options: {_ToolOptions.PrivateCommonPrefsFilename}");

            VALRETIAIndentConverter.Indent = 0;
            _IsInitialized = (halt == false && _CommandsUnlocked);
            return _IsInitialized;
        }

        public bool TerminateTool()
        {
            _Nls = null;
            UnregisterApplEvents();
            ToolBaseFunctions.ReleaseCOM(_EdgeAppEvents);
            _SEApplication = null;
            _ToolCommands = null;
            return true;
        }
#endregion

#region ToolCommands infos
        public int GetCommandCount()
        {
            if (_ToolCommands == null)
            {
                return 0;
            }
            return _ToolCommands.CommandDefinitions.Count;
        }

        public string GetCommandText(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandText;
        }

        public string GetCommandDescription(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandToolTip;
        }

        public string GetCommandStatusBar(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStatusText;
        }

        public string GetCommandGroup(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandGroup;
        }

        public string GetCommandIconFile(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandIcon;
        }

        public int GetCommandStyle(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStyle;
        }

        public int GetHelpContext(short i) // used as offset in the .chm file
        {
            return i + 1;
        }

        public string GetHelpFile(short i)
        {
            return _HelpFile;
        }
        public void SetHelpFile(string HelpFile)
        {
            _HelpFile = HelpFile;
            if (_IsInitialized == true)
            {
                _ToolCommands.HelpFile = _HelpFile;
            }
        }
#endregion

        public void StartCommand(short CmdIndex, ref object SEDocument)
        {
#if DEBUG
            TraceClavier tracer = null;
#endif

            if (_TCModeOffline == false)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
            _ToolOptions.ModelConfig.TeamcenterOn = false;
            if ((_TCModeOffline == true) || (_TCConnection >= SE_Teamcenter.ETCMode.LoggedIn))
            {
                _ToolOptions.ModelConfig.TeamcenterOn = true;
                _ToolOptions.ModelConfig.WorkspaceName = SE_Teamcenter.WorkspaceName;
            }

            if (_CommandsUnlocked == true)
            {
#if DEBUG
                tracer = new TraceClavier(_Logger);
                tracer.TraceIn("StartCommand Index={0}", CmdIndex);
#endif
                if (SEDocument == null)
                {
                    System.Windows.Forms.MessageBox.Show("Keine Referenz auf SE Document", "CamMod", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (_ToolCommands == null)
                {
                    _ToolCommands = new ToolCommands();
                }
                if (CmdIndex >= _ToolCommands.CommandDefinitions.Count)
                {
                    return;
                }
                else
                {
                    _ToolCommands.HelpFile = _HelpFile;
                    _ToolCommands.ToolPostActionInfo.ClearActions();
                    _ToolCommands.StartCommand(CmdIndex, _SEApplication, _Nls, _ToolOptions, false);
                }
            }
        }

        public int GetUpdatedUICommand(short i)
        {
            int rv = 0;
            if (_CommandsUnlocked == true)
            {
                rv = _ToolCommands.GetActivation(i, _SEApplication);
            }
            return rv;
        }

        public Collection<int> GetEnvironmentCommands(string EnvCatid)
        {
            Collection<int> rv = null;
            foreach (EnvCommands EC in _ToolCommands.Environments)
            {
                if (EnvCatid.ToLower() == EC.Catid)
                {
                    rv = EC.CommandIDs;
                    break;
                }
            }
            return rv;
        }

#endregion

        #region Funktionen
        private void GetAppVersion(VALRETIA.AddIn.SolidEdgeAddin SEAddin)
        {
#if DEBUG
            TraceClavier tracer = new TraceClavier(_Logger);
            tracer.TraceIn("VALRETIATool.GetAppVersion");
#endif

            try
            {
                _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion;
                _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack;
            }
            catch { }
        }
        private void GetAppVersion(SolidEdgeFramework_VALRETIA.Application Application)
        {
            string[] Version;

#if DEBUG
            TraceClavier tracer = new TraceClavier(_Logger);
            tracer.TraceIn("VALRETIATool.GetAppVersion");
#endif
            Version = Application.Version.Split(new char[] { '.' });

            _SolidEdgeVersion = -1;
            _SolidEdgeMPack = -1;
            if (Application == null)
            {
                return;
            }
            if (Version.Length >= 0)
            {
                _SolidEdgeVersion = int.Parse(Version[0]);
            }
            if (Version.Length >= 3)
            {
                _SolidEdgeMPack = int.Parse(Version[2]);
            }
        }

        private bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application application, int testVersion, int MaxVersion)
        {
            int CurrentVersion = 0;
            bool rv = false;
#if DEBUG
            TraceClavier tracer = null;
#endif

            if (application == null)
            {
                return rv;
            }

            CurrentVersion = int.Parse(application.Version.Split(new char[] { '.' })[0]);

            if (testVersion != 0)
            {
#if DEBUG
                tracer = new TraceClavier(_Logger);
                tracer.TraceIn("VALRETIATool.CheckSEVersion() Version={0}", testVersion);
#endif
                rv = (CurrentVersion == testVersion);
                if (rv == false)
                {
                    _Logger.FatalFormat("Version of Solid Edge must be {0}", testVersion);
                }
            }
            else
            {
                if (CurrentVersion <= MaxVersion)
                {
                    rv = true;
                }
                else
                {
                    _Logger.FatalFormat("Highest supported version of Solid Edge is {0}", MaxVersion);
                }
            }
            return rv;
        }

        private string SetMyLanguage(string Culture)
        {
#if DEBUG
            TraceClavier tracer = new TraceClavier(_Logger);
            tracer.TraceIn("VALRETIATool.SetMyLanguage() Culture={0}", Culture);
#endif
            string VALRETIADir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            _Nls.LangFilePath = "";
            _Nls.AppName = "CamMod";
            _Nls.LangFilePath = ToolBaseFunctions.GetLanguageSource(VALRETIADir);

            _Nls.Language = Culture;

            if (_Nls.LastError != "")
            {
                _Nls.Language = "en-US";
            }
            return _Nls.Language;
        }

        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string ErrorMsg = "";
            if (RC != 0)
            {
                switch (RC)
                {
                    case (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND:
                        ErrorMsg = "Key: " + Tip + " not found";
                        break;
                    case (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR:
                        ErrorMsg = "Substitute error: " + Tip;
                        break;
                    case (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR:
                        ErrorMsg = "Value error: " + Tip;
                        break;
                }
                MessageBox.Show(ErrorMsg, "CamMod", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                FoundError = true;
            }
        }

        #endregion

        #region SE events

        private void EdgeAppEvents_BeforeDocumentSave(object theDocument)
        {
            _Logger.DebugFormat("BeforeDocumentSave {0}", (theDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name);
        }

        private void EdgeAppEvents_AfterDocumentSave(object theDocument)
        {
            _Logger.DebugFormat("AfterDocumentSave {0}", (theDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name);
        }

        private void EdgeAppEvents_AfterActiveDocumentChange(object theDocument)
        {
            if (_TCModeOffline == false)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
        }

        private void EdgeAppEvents_AfterDocumentOpen(object theDocument)
        {
            if (_TCModeOffline == false)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
        }

        private void EdgeAppEvents_BeforeCommandRun(int theCommandID)
        {
#if DEBUG
            TraceClavier tracer = new TraceClavier(_Logger);
            tracer.TraceIn("EdgeAppEvents_BeforeCommandRun {0}", theCommandID);
#endif
            _ToolCommands.ToolPostActionInfo.BeforeCommandRun(theCommandID);
        }

        private void EdgeAppEvents_AfterCommandRun(int theCommandID)
        {
#if DEBUG
            TraceClavier tracer = new TraceClavier(_Logger);
            tracer.TraceIn("EdgeAppEvents_AfterCommandRun {0}", theCommandID);
#endif
            if (_ToolCommands.ToolPostActionInfo.IsPostActionsNeeded(theCommandID))
            {
                if (_SEApplication != null)
                {
                    _Logger.InfoFormat("Do post actions for {0}", theCommandID);
                    CAM.CamWorker worker = VALRETIATool.CamModelWorker;

                    // do post action stuff
                    if (worker.PrepareCAMFile())
                    {
                        worker.GenerateCAMModel();
                    }
                    worker.FinishCAMFile();
                }
                _ToolCommands.ToolPostActionInfo.ClearActions();
            }
        }


        #endregion
    }
}
