using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

using log4net;

using SolidEdgeFramework_VALRETIA;

using VALRETIA.AddIn;
using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;
using VALRETIATool.VALRETIAToolInterfaces2;

namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// Schnittstelle zur VALRETIA-Tool-DLL
    /// </summary>
    public class VALRETIATool : IPBUTool
    {
        #region *** Attributes ***

        public const int VALRETIA_TOOL_INTERFACE = 2;

        static private    SolidEdgeFramework_VALRETIA.Application _SEApplication;
        static private    VALRETIA.AddIn.SolidEdgeAddin _SolidAddin;
        static private    int                      _SolidEdgeVersion;
        static private    int                      _SolidEdgeMPack;
        static private    ToolCommands             _ToolCommands;
        static private    VALRETIA.Framework.Text.NLS   _Nls;
        static private    MyProgramOptions         _ToolOptions;

        private           log4net.ILog _Logger;
        private           string _HelpFile = "";
        private           bool   _IsInitialized = false;
        private           bool   _CommandsUnlocked = false;
        private           string _culture;

        #endregion

        #region *** Properties ***

        internal static SolidEdgeFramework_VALRETIA.Application SEApplication
        {
            get { return _SEApplication; }
        }

        internal static int SolidEdgeVersion
        {
            get { return _SolidEdgeVersion; }
        }

        internal static int SolidEdgeMPack
        {
            get { return _SolidEdgeMPack; }
        }

        internal static VALRETIA.AddIn.SolidEdgeAddin ToolAddin
        {
            get { return _SolidAddin; }
        }

        internal static VALRETIA.Framework.Text.NLS ToolNls
        {
            get { return _Nls; }
        }

        internal static ToolOptions ToolOptions
        {
            get { return _ToolOptions; }
        }

        internal static ToolCommands MyCommands
        {
            get { return _ToolCommands; }
        }
        #endregion

        #region *** Methods ***

        #region IPBUTools Members

        /// <summary>
        /// Initialisieren der DLL-Schnittstelle VALRETIATool
        /// </summary>
        /// <param name="Language">Sprache (Culture) des Programmes. Wird der string leer übergeben, dann wird
        ///                        englisch angenommen.
        /// </param>
        /// <param name="SEApplication">Handle auf Solid Edge (kann auf NULL gesetzt werden)</param>
        /// <returns>true, wenn alles initialisiert wurde, sonst false</returns>
        public bool InitializeTool(string Language, ref object SEApplication)
        {
            // loading of settings etc. until terminate tool
            if (SEApplication == null) {
                return Initialize(Language, null, null, "");
            }
            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, "");
        }

        /// <summary>
        /// Extended Interface for VALRETIATool DLL with option for reading the options file from the VALRETIA Path given in GlobalPath. 
        /// </summary>
        /// <param name="Language">Language for the runtime texts. Can be empty for all Solid Edge Language keys
        /// or the culture definition of .NET (x-en or x-de or...).</param>
        /// <param name="SEApplication">SolidEdge Application Handle or NULL.</param>
        /// <param name="GlobalPath">Path of the VALRETIA Settings. No Path or empty for default values.</param>
        /// <returns></returns>
        public bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath)
        {
            if (SEApplication == null) {
                return Initialize(Language, null, null, "");
            }
            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        /// <summary>
        /// Extended Interface for VALRETIATool DLL with option for reading the options file from the VALRETIA Path given in GlobalPath. 
        /// </summary>
        /// <param name="Language">Language for the runtime texts. Can be empty for all Solid Edge Language keys
        /// or the culture definition of .NET (x-en or x-de or...).</param>
        /// <param name="SEAddin">SolidEdge AddIn-Handle or NULL.</param>
        /// <param name="GlobalPath">Path of the VALRETIA Settings. No Path or empty for default values.</param>
        /// <returns></returns>
        public bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath)
        {
            if (SEAddin == null) {
                return Initialize(Language, null, null, "");
            }
            SolidEdgeFramework_VALRETIA.AddIn addin = SEAddin as SolidEdgeFramework_VALRETIA.AddIn;
            return Initialize(Language, addin, addin.Application as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        /// <summary>
        /// gemeinsame Initialisierung: Version, Sprache, Optionen und Kommandos
        /// </summary>
        /// <param name="Language">Sprache (Culture), leer für englisch</param>
        /// <param name="SEAddin">SolidEdge AddIn-Handle oder NULL</param>
        /// <param name="SEAppl">SolidEdge Application Handle oder NULL</param>
        /// <param name="GlobalPath">Pfad der globalen Einstellungen</param>
        /// <returns>true, wenn alles initialisiert wurde, sonst false</returns>
        private bool Initialize(string Language, SolidEdgeFramework_VALRETIA.AddIn SEAddin, object SEAppl, string GlobalPath)
        {
            bool langError = false;
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            _SEApplication = SEAppl as SolidEdgeFramework_VALRETIA.Application;
            if (SEAddin != null)
                _SolidAddin = new VALRETIA.AddIn.MyAddin(SEAddin);
            else
                _SolidAddin = new VALRETIA.AddIn.SolidEdgeAddin(_SEApplication);
            GetAppVersion(_SolidAddin);

            if (SEAddin == null && SEAppl == null)
                _CommandsUnlocked = true;
            else
                _CommandsUnlocked = CheckSEVersion(_SEApplication, ToolBase.MY_SE_VERSION, ToolBase.MY_SE_MAX_VERSION);

            if (_Nls == null)
                _Nls = new VALRETIA.Framework.Text.NLS();

            if (Language == "")
                _culture = "en-US";
            else
                _culture = Language;

            if (SetMyLanguage(_culture) == "")
                langError = true;

            _ToolOptions = new MyProgramOptions(GlobalPath, "GenTol");

            if (!_CommandsUnlocked && SEApplication != null)
                return false;

            if (_CommandsUnlocked)
            {
                _ToolCommands = new ToolCommands();
                _HelpFile = "";
                _ToolCommands.HelpFile = _HelpFile;
            }

            VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2;
            _Logger.Debug("Start VALRETIA Tool");
            _Logger.Debug("private options: " + _ToolOptions.PrivatePrefsFilename);
            VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0;

            _IsInitialized = !langError && _CommandsUnlocked;
            return _IsInitialized;
        }

        /// <summary>
        /// beenden aller Aktionen, werden die Settings gespeichert
        /// </summary>
        /// <returns></returns>
        public bool TerminateTool()
        {
            _ToolOptions.SaveMyUserChanges();
            _Nls = null;
            _SEApplication = null;
            _ToolCommands = null;
            return true;
        }

        /// <summary>
        /// Anzahl der Kommandos zurückliefern
        /// </summary>
        public int GetCommandCount()
        {
            if (_ToolCommands == null)
                return 0;
            else
                return _ToolCommands.CommandDefinitions.Count;
        }

        /// <summary>
        /// Kommandotext zum Index
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetCommandText(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandText;
        }

        /// <summary>
        /// Command-Tip
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetCommandDescription(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandToolTip;
        }

        /// <summary>
        /// Command-StatusBar
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetCommandStatusBar(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStatusText;
        }

        /// <summary>
        /// Commandogruppe festlegen (“PartEditor”, “AssemblyEditor” and „DraftEditor“ )
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetCommandGroup(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandGroup;
        }

        /// <summary>
        /// Icon-Datei für die Toolbar
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetCommandIconFile(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandIcon;
        }

        /// <summary>
        /// Wie soll der Button angezeigt werden, Toggle-Button etc. 0 = Standard
        /// </summary>
        /// <param name="i">Commandoindex</param>
        /// <returns>s. DLL-Definitions</returns>
        public int GetCommandStyle(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStyle;
        }

        /// <summary>
        /// Help-Context
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public int GetHelpContext(short i)
        {
            return i + 1;
        }

        /// <summary>
        /// Welche Help-Datei
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public string GetHelpFile(short i)
        {
            return _HelpFile;
        }

        /// <summary>
        /// set path for help file
        /// </summary>
        /// <param name="HelpFile">filepath</param>
        public void SetHelpFile(string HelpFile)
        {
            _HelpFile = HelpFile;
            if (_IsInitialized)
                _ToolCommands.HelpFile = _HelpFile;
        }

        /// <summary>
        /// ausführen des Kommandos
        /// </summary>
        /// <param name="CmdIndex">Commandoindex</param>
        /// <param name="SEDocument">Solid Edge Dokument-Handle</param>
        public void StartCommand(short CmdIndex, ref object SEDocument)
        {
            if (this._CommandsUnlocked)
            {
                if (SEDocument == null)
                {
                    MessageBox.Show("Keine Referenz auf SE Document", "GenTol", MessageBoxButtons.OK, MessageBoxIcon.Warning);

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
                _ToolCommands.HelpFile = _HelpFile;
                _ToolCommands.ToolPostActionInfo.ClearActions();

                _ToolCommands.StartCommand(CmdIndex, SEApplication, ToolNls, ToolOptions, false);
             }

        }

        /// <summary>
        /// aktualisieren eines Buttons
        /// </summary>
        /// <param name="i">Commandoindex</param>
        public int GetUpdatedUICommand(short i)
        {
            int rv=0;
            if (_CommandsUnlocked == true)
            {
                rv = 1;//enabled for all 
                if (_ToolCommands.TestActivation == true)
                    rv = _ToolCommands.GetActivation(i, _SEApplication);
            }
            else
                rv = 0;


            return rv;
        }
        /// <summary>
        /// definitions for command which should be enabled in the specific environment
        /// </summary>
        /// <param name="EnvCatid">category id for environment</param>
        public System.Collections.ObjectModel.Collection<int> GetEnvironmentCommands(string EnvCatid)
        {
            System.Collections.ObjectModel.Collection<int> EnvIDs = null;
            foreach (VALRETIA.ToolsBase.EnvCommands env in _ToolCommands.Environments)
            {
                if (EnvCatid.ToLower() == env.Catid)
                {
                    EnvIDs = env.CommandIDs;
                    break;
                }
            }
            return EnvIDs;
        }
        #endregion


        /// <summary>
        /// Get SolidEdge Version and Maintenance Pack from AddIn-Interface
        /// </summary>
        /// <param name="SEAddin"></param>
        private void GetAppVersion(VALRETIA.AddIn.SolidEdgeAddin SEAddin)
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
        /// Get SolidEdge Version and Maintenance Pack from Application-Handle
        /// </summary>
        /// <param name="Application">SE Application Handle</param>
        private void GetAppVersion(SolidEdgeFramework_VALRETIA.Application Application)
        {
            _SolidEdgeVersion = -1;
            _SolidEdgeMPack = -1;
                if (Application == null)
                    return;
            string[] ver = Application.Version.Split('.');
                if (ver.Length >= 0)
                    _SolidEdgeVersion = Int32.Parse(ver[0]);
                if (ver.Length >= 3)
                    _SolidEdgeMPack = Int32.Parse(ver[2]);
        }
        /// <summary>
        /// Test is SE-Version valid
        /// </summary>
        /// <param name="application">SE Application</param>
        /// <param name="testVersion">Version the tool is valid for (if 0, tool is valid with versions <= maxVersion)</param>
        /// <param name="maxVersion">max Version for the tool</param>
        /// <returns></returns>
        private bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application application, int testVersion, int maxVersion)
        {
            int version = 0;
            bool rc = false;
            if (application == null) return rc;

            version = Int32.Parse(application.Version.Split('.')[0]);
            if (testVersion != 0) {
                rc = (version == testVersion);
                if (!rc)
                    _Logger.FatalFormat("Version of Solid Edge must be {0}", testVersion);
            }
            else if (version <= maxVersion) {
                rc = true;
            }
            else {            
                _Logger.FatalFormat("Highest supported version of Solid Edge is {0}", maxVersion);
            }
            return rc;
        }

        /// <summary>
        /// set the Language behind NLS
        /// </summary>
        /// <param name="Culture">culture name</param>
        /// <returns></returns>
        private string SetMyLanguage(string Culture)
        {
            string libraryDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            _Nls.LangFilePath = "";
            _Nls.AppName = "GenTol";
            _Nls.LangFilePath = VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(libraryDir);
            _Nls.Language = Culture;
            if (_Nls.LastError != "")
            {
                _Nls.Language = "en-US";
            }
            return _Nls.Language;
        }

        /// <summary>
        /// show Error Message of LanguageFile
        /// </summary>
        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string t = "";
            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                    t = "Key: " + Tip + " not found";
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                    t = "Substitute error: " + Tip;
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                    t = "Value error: " + Tip;
                MessageBox.Show(t, "GenTol", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                FoundError = true;
            }
        }

        #endregion
    }
}
