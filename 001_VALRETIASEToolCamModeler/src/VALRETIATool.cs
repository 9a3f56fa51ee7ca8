/*
 * Implements the host's tool interface: it sets up the Solid Edge connection, language, options
 * and command table in static fields, and decides whether commands are unlocked. The host calls
 * one of the InitializeTool methods first. The command metadata getters, StartCommand and
 * GetUpdatedUICommand then rely on the static _ToolCommands, _ToolOptions and _SEApplication set
 * there. Application event handlers refresh the TC connection state and, after a host command for
 * which post actions were flagged, build the CAM model. TerminateTool unregisters the events and
 * clears the application, language and command references. Because these fields are static, every
 * instance shares them.
 */
using VALRETIA.AddIn;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Teamcenter;
using VALRETIA.ToolsBase;
using SolidEdgeFramework_VALRETIA;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using log4net;

namespace VALRETIA.SETool.CamModeler
{
    public partial class VALRETIATool : global::VALRETIATool.VALRETIAToolInterfaces2.IPBUTool
    {
        private log4net.ILog _Logger;
        public const int VALRETIA_TOOL_INTERFACE = 2;
        private bool _IsInitialized = false;
        /// <summary>
        /// Gates StartCommand and GetUpdatedUICommand. It is set by the version check or the
        /// headless path, and cleared when the TC state is below Connected.
        /// </summary>
        private bool _CommandsUnlocked = false;
        private static SolidEdgeFramework_VALRETIA.Application _SEApplication = null;
        private static SolidEdgeAddin _SolidAddin = null;
        private static int _SolidEdgeVersion;
        private static int _SolidEdgeMPack;
        private static ToolCommands _ToolCommands;
        private static NLS _Nls;
        private string _HelpFile = "";
        private static MyProgramOptions _ToolOptions;
        private string _culture;
        private ISEApplicationEvents_Event _EdgeAppEvents;
        private SE_Teamcenter.ETCMode _TCConnection;
        /// <summary>
        /// Read once from the global configuration in Initialize; when true, the TC state is never
        /// queried.
        /// </summary>
        private bool _TCModeOffline;

        #region VALRETIATool properties
        /// <summary>
        /// These static accessors return null or 0 until Initialize has run. SEApplication and
        /// MyCommands are null again after TerminateTool.
        /// </summary>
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

        internal static SolidEdgeAddin ToolAddin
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
        /// <summary>
        /// Exposes the MyProgramOptions instance through its ToolOptions type.
        /// </summary>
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
        #endregion //VALRETIATool properties

        #region IPBUTool Members
        /// <summary>
        /// A null application leads to the headless path in Initialize, where commands are unlocked
        /// without a version check.
        /// </summary>
        public bool InitializeTool(string Language, ref object SEApplication)
        {
            if (SEApplication == null)
            {
                return Initialize(Language, null, null, "");
            }

            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, "");
        }

        /// <summary>
        /// When the application is null, GlobalPath is not passed on and an empty path is used.
        /// </summary>
        public bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath)
        {
            if (SEApplication == null)
            {
                return Initialize(Language, null, null, "");
            }
            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        /// <summary>
        /// The host application is taken from the add-in object itself.
        /// </summary>
        public bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath)
        {
            if (SEAddin == null)
            {
                return Initialize(Language, null, null, "");
            }
            SolidEdgeFramework_VALRETIA.AddIn localAddin = SEAddin as SolidEdgeFramework_VALRETIA.AddIn;

            return Initialize(Language, localAddin, localAddin.Application as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        /// <summary>
        /// Sets up the static state in this order: application and add-in wrapper, version and
        /// unlock check, language, options, command table, then the TC state check. Returns true
        /// only when the language loaded and commands are unlocked.
        /// </summary>
        private bool Initialize(string Language, SolidEdgeFramework_VALRETIA.AddIn SEAddin, object SEAppl, string GlobalPath)
        {
            bool LanguageError = false;
            int RC = 0;

            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            // A value that is not an Application becomes null here, which later makes
            // CheckSEVersion return false.
            _SEApplication = SEAppl as SolidEdgeFramework_VALRETIA.Application;
            if (SEAddin != null)
            { _SolidAddin = new MyAddin(SEAddin); }
            else
            { _SolidAddin = new SolidEdgeAddin(_SEApplication); }

            // Version reading failures are swallowed, leaving the previous static values in place
            // (0 on first run).
            GetAppVersion(_SolidAddin);
            if (SEAddin == null && SEAppl == null)
            {   // started headless (Add-in Manager)
                _CommandsUnlocked = true;
            }
            else
            {   // check version (for real startup)
                // Application events are registered only when the version check passes here, so a
                // later TC lock leaves them registered.
                _CommandsUnlocked = CheckSEVersion(_SEApplication, ToolBase.MY_SE_VERSION, ToolBase.MY_SE_MAX_VERSION);
                if (_CommandsUnlocked)
                {
                    _EdgeAppEvents = _SEApplication.ApplicationEvents as ISEApplicationEvents_Event;
                    RegisterApplEvents();
                }
            }

            // A single NLS instance is reused across repeated Initialize calls until TerminateTool
            // clears it.
            if (_Nls == null)
            {
                _Nls = new NLS();
            }
            if (Language == "")
            {
                _culture = "en-US";
            }
            else
            {
                _culture = Language;
            }

            // NLS: SetMyLanguage
            if (SetMyLanguage(_culture) == "")
            {
                LanguageError = true;
            }

            // Options are rebuilt on every call from GlobalPath and the tool's short name.
            _ToolOptions = new MyProgramOptions(GlobalPath, "CamMod_2");
            // SEApplication here is the static property, so this early false applies only when a
            // real application failed the version check. The headless case continues.
            if (!_CommandsUnlocked && SEApplication != null)
            {
                return false;
            }

            _TCModeOffline = _ToolOptions.GlobalConfig.TCOffline;

            // The command table is built only when unlocked; otherwise _ToolCommands keeps
            // whatever it held before, possibly null.
            if (_CommandsUnlocked)
            {
                _ToolCommands = new ToolCommands();
                _ToolCommands.HelpFile = _HelpFile;
                _ToolCommands.ToolPostActionInfo = new MyPostActionInfo();
            }

            // In online mode, a TC state below Connected locks commands after the command table
            // has been built.
            if (!_TCModeOffline)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
                if (_TCConnection < SE_Teamcenter.ETCMode.Connected)
                {
                    _CommandsUnlocked = false;
                }
            }

            // The indent is raised only for these debug lines and then reset to 0.
            VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2;
            // Dump infos about path names
            _Logger.Debug("Start VALRETIA Tool");
            _Logger.Debug("global options : " + _ToolOptions.GlobalPrefsFilename);
            _Logger.Debug("private options: " + _ToolOptions.PrivatePrefsFilename);
            _Logger.Debug("private common options: " + _ToolOptions.PrivateCommonPrefsFilename);
            VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0;

            _IsInitialized = !LanguageError && (_CommandsUnlocked);

            return _IsInitialized;

        }

        /// <summary>
        /// Events are unregistered before the event source is released. _SolidAddin and
        /// _ToolOptions are not cleared.
        /// </summary>
        public bool TerminateTool()
        {
            _Nls = null;
            UnregisterApplEvents();
            ToolBaseFunctions.ReleaseCOM(_EdgeAppEvents);
            _SEApplication = null;
            _ToolCommands = null;
            return true;
        }

        /// <summary>
        /// Reports zero commands when no command table exists, for example when Initialize ran
        /// while commands were locked.
        /// </summary>
        public int GetCommandCount()
        {
            if (_ToolCommands == null)
            {
                return 0;
            }

            return _ToolCommands.CommandDefinitions.Count;
        }

        /// <summary>
        /// The index goes straight into CommandDefinitions, so this and the following getters need
        /// an initialized tool and a valid index.
        /// </summary>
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

        /// <summary>
        /// Help context ids are the command index plus one, so index 0 maps to context 1.
        /// </summary>
        public int GetHelpContext(short i)
        {
            return i + 1;
        }

        public string GetHelpFile(short i)
        {
            return _HelpFile;
        }

        /// <summary>
        /// Always stored, but pushed to the command table only after a successful Initialize.
        /// StartCommand copies it again on each run.
        /// </summary>
        public void SetHelpFile(string HelpFile)
        {
            _HelpFile = HelpFile;
            if (_IsInitialized)
            {
                _ToolCommands.HelpFile = _HelpFile;
            }
        }

        /// <summary>
        /// The generate mode is decided before the unlock check, so the options change even when
        /// the command then returns early. Order of precedence: new model file, replaced by part
        /// copy, replaced by in-place.
        /// </summary>
        public void StartCommand(short CmdIndex, ref object SEDocument)
        {
            _ToolOptions.ModelConfig.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateNewModelFile;
            if (CamModelGenerator.IsPartCopyModel(SEDocument))
            {   // code copy command exists in CAM model file
                _ToolOptions.ModelConfig.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy;
            }
            if (!_TCModeOffline)
            {
                // fetch the current TC state
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
            // Offline mode always generates in place. Online mode does so only when the workspace
            // is mounted, and takes the workspace name from SE_Teamcenter.
            if (_TCModeOffline || _TCConnection >= SE_Teamcenter.ETCMode.WorkspaceMounted)
            {   // generate 'In-Place' when mounted
                _ToolOptions.ModelConfig.GenerateMode = CamModelGenerator.EModelGenerateMode.GenerateInPlace;
                _ToolOptions.ModelConfig.WorkspaceName = SE_Teamcenter.WorkspaceName;
            }

            if (_CommandsUnlocked == false)
            {
                return;
            }

            if (SEDocument == null)
            {
                MessageBox.Show("Keine Referenz auf SE Document", "CamMod_2", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Recreates the command table if TerminateTool or a locked start left it null.
            if (_ToolCommands == null)
            {
                _ToolCommands = new ToolCommands();
            }

            // An index past the end is silently ignored.
            if (CmdIndex >= _ToolCommands.CommandDefinitions.Count)
            {
                return;
            }

            _ToolCommands.HelpFile = _HelpFile;

            // Pending post actions are cleared before the command runs, so only requests made
            // during this command reach AfterCommandRun.
            _ToolCommands.ToolPostActionInfo.ClearActions();

            _ToolCommands.StartCommand(CmdIndex, SEApplication, ToolNls, ToolOptions, false);

        }

        /// <summary>
        /// Returns 0 while commands are locked; otherwise the command table decides the activation
        /// state against the application.
        /// </summary>
        public int GetUpdatedUICommand(short i)
        {
            if (_CommandsUnlocked)
            {
                return _ToolCommands.GetActivation(i, _SEApplication);
            }
            return 0;
        }

        /// <summary>
        /// The category id is lowercased before it is compared with each stored Catid; the first
        /// match wins. It returns null when nothing matches.
        /// </summary>
        public Collection<int> GetEnvironmentCommands(string EnvCatid)
        {
            Collection<int> rValue = null;

            foreach (EnvCommands ec in _ToolCommands.Environments)
            {
                if (EnvCatid.ToLower() == ec.Catid)
                {
                    rValue = ec.CommandIDs;
                    break;
                }
            }

            return rValue;
        }

        #endregion

        #region private methods
        /// <summary>
        /// Takes the main version and maintenance pack from the add-in wrapper. An exception leaves
        /// both static values unchanged.
        /// </summary>
        private void GetAppVersion(SolidEdgeAddin SEAddin)
        {
            try
            {
                _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion;
                _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack;
            }
            catch
            {

            }
        }
        /// <summary>
        /// Parses the application's dotted version string: the first part is the main version and
        /// the third part is the maintenance pack. Example: "12.3.4" gives 12 and 4. Both stay -1
        /// when the application is null, and the pack stays -1 when there are fewer than three
        /// parts.
        /// </summary>
        private void GetAppVersion(SolidEdgeFramework_VALRETIA.Application Application)
        {
            _SolidEdgeVersion = -1;
            _SolidEdgeMPack = -1;

            if (Application == null)
            {
                return;
            }
            string[] versionInfo = Application.Version.Split(new Char[] { '.' });
            if (versionInfo.Length >= 0)
            {
                _SolidEdgeVersion = int.Parse(versionInfo[0]);
            }
            if (versionInfo.Length >= 3)
            {
                _SolidEdgeMPack = int.Parse(versionInfo[2]);
            }
        }

        /// <summary>
        /// A nonzero testVersion requires an exact main-version match; zero checks only the upper
        /// bound. Example: MaxVersion 20 with application version 21 returns false and logs a fatal
        /// message. A null application returns false.
        /// </summary>
        private bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application application, int testVersion, int MaxVersion)
        {
            int SEVersion = 0;
            bool RC = false;
            if (application == null)
            {
                return RC;
            }

            // int.Parse throws if the first dotted part is not numeric, and nothing in this method
            // catches it.
            SEVersion = int.Parse(application.Version.Split(new Char[] { '.' })[0]);

            if (testVersion != 0)
            {
                RC = SEVersion == testVersion;
                if (RC == false)
                {
                    _Logger.FatalFormat("Version of Solid Edge must be {0}", testVersion);
                }
            }
            else
            {
                // Maximal Solid Edge Version to use the add-in
                if (SEVersion <= MaxVersion)
                {
                    RC = true;
                }
                else
                {
                    _Logger.FatalFormat("Highest supported version of Solid Edge is {0}", MaxVersion);
                }
            }

            return RC;
        }

        /// <summary>
        /// Points NLS at the language source next to this assembly, then applies the culture,
        /// switching to en-US if NLS reports an error.
        /// </summary>
        private string SetMyLanguage(string Culture)
        {
            string myPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);

            _Nls.LangFilePath = "";
            _Nls.AppName = "CamMod_2";
            _Nls.LangFilePath = ToolBaseFunctions.GetLanguageSource(myPath);

            _Nls.Language = Culture;

            if (_Nls.LastError != "")
            {
                _Nls.Language = "en-US";
            }

            return _Nls.Language;
        }

        /// <summary>
        /// Maps an NLS return code to a message and sets FoundError for any nonzero code. A nonzero
        /// code not listed still shows a box, with an empty message.
        /// </summary>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string Msg = "";

            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                    Msg = "Key: " + Tip + " not found";
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                    Msg = "Substitute error: " + Tip;
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                    Msg = "Value error: " + Tip;

                MessageBox.Show(Msg, "CamMod_2", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                FoundError = true;
            }
        }
        #endregion
        #region event support methods
        void EdgeAppEvents_BeforeDocumentSave(object theDocument)
        {
            _Logger.DebugFormat("BeforeDocumentSave {0}", (theDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name);
        }
        void EdgeAppEvents_AfterDocumentSave(object theDocument)
        {
            _Logger.DebugFormat("AfterDocumentSave {0}", (theDocument as SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name);
        }
        /// <summary>
        /// Refreshes the TC state whenever the active document changes, so the last known state is
        /// current between commands.
        /// </summary>
        void EdgeAppEvents_AfterActiveDocumentChange(object theDocument)
        {
            // fetch the current TC state
            if (!_TCModeOffline)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
        }
        void EdgeAppEvents_AfterDocumentOpen(object theDocument)
        {
            // fetch the current TC state
            if (!_TCModeOffline)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
        }
        /// <summary>
        /// Records the host command about to run, so that AfterCommandRun can ask whether post
        /// actions are due for it.
        /// </summary>
        void EdgeAppEvents_BeforeCommandRun(int theCommandID)
        {
            _ToolCommands.ToolPostActionInfo.BeforeCommandRun(theCommandID);
        }
        void EdgeAppEvents_AfterCommandRun(int theCommandID)
        {
            // When post actions are due, the CAM model is built from the application after the
            // host command has finished. The pending actions are cleared even when no application
            // is present.
            if (_ToolCommands.ToolPostActionInfo.IsPostActionsNeeded(theCommandID))
            {
                if (SEApplication != null)
                {
                    _Logger.InfoFormat("Do post actions for {0}", theCommandID);
                    // create the CAM model, after Solid Edge command has been finished
                    _ToolOptions.ModelGenerator.CreateCAMModel(SEApplication);
                }
                _ToolCommands.ToolPostActionInfo.ClearActions();
            }
        }
        #endregion
    }
}
