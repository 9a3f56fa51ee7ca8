using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using log4net;
using log4net.Config;

using VALRETIA.Framework.Config;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.GeneralTol
{
    internal class MyProgramOptions : ToolOptions
    {
        private ILog _logger;

        private ToolPrivateOptions _PrivateOptions;
        private List<VALRETIA.ToolsBase.VersionableOptions> _GlobalOptions;

        internal ToolPrivateOptions PrivateConfig 
        { 
            get => _PrivateOptions;
            set { 
                ToolPrivateOptions privateOptions = _PrivateOptions;
                _PrivateOptions = value;
                if (_Options != null && _PrivateOptions != null) {
                    _Options.RemovePrivateOption(privateOptions);
                }
                _Options.AddPrivateOption(_PrivateOptions);
            }
        }
        internal string ErrorMessage { get; private set; }

        /// <summary>
        /// Gibt den Global Config zurueck - der Typ ist kompatibel fuer alle Versionen, die ich angelegt habe
        /// </summary>
        internal ToolGlobalOptions0 GlobalConfig
        {
            get
            {
                if (_GlobalOptions != null && _GlobalOptions.Count > 0) {
                    return _GlobalOptions[0] as ToolGlobalOptions0;
                }
                return null;
            }
        }

        /// <summary>
        /// Create a list of global options all the options with class attribute Global=true
        /// If you want options only for the private config file, don't add options to this list 
        /// </summary>
        /// <returns></returns>
        private List<VALRETIA.ToolsBase.VersionableOptions> CreateGlobalOptions()
        {
            return new List<VALRETIA.ToolsBase.VersionableOptions>();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public MyProgramOptions(string GPath, string ToolName)
            : base(GPath, ToolName)
        {
            ErrorMessage = "";
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            InitMyProfiles();
        }

        /// <summary>
        /// alle von diesem Tool verwendeten Profile in der Propertieklase aufmachen
        /// </summary>
        private void InitMyProfiles()
        {
            _PrivateOptions = new ToolPrivateOptions();
            _Options.AddPrivateOption(_PrivateOptions);
            _Options.InitializePrivate();
            if (OptionsFilename != "")
            {
                _GlobalOptions = CreateGlobalOptions();
                AddGlobalOptions(_Options, _GlobalOptions);
                _GlobalPrefError = !_Options.InitializeGlobal(false);
                if (!_GlobalPrefError && HasGlobalPrefs)
                {
                    bool adoptToNewVersion = true;

                    string upgradeFileName = GetUpgradeFileName(_Options.GlobalFileName);
                    if (_GlobalOptions[0].ToolPrefsVersion > _GlobalOptions[0].FilePrefsVersion && upgradeFileName != "")
                    {
                        RemoveGlobalOptions(_Options, _GlobalOptions);
                        for (int i = 0; i < _GlobalOptions.Count; i++)
                        {
                            VersionableOptions options = _GlobalOptions[i];
                            adoptToNewVersion = adoptToNewVersion && UpgradeGlobalPrefs(_Options, ref options);
                        }
                        if (adoptToNewVersion && SaveToNewOptionsFile(upgradeFileName, _Options, _GlobalOptions))
                        {
                            WrongOptionMessage(VALRETIATool.ToolNls.NLTranslate("MessageText", "OldPreferenceVersion", upgradeFileName, Path.GetDirectoryName(_Options.GlobalFileName)));
                        }
                    }
                    // Falsche Version beim Tool gefunden
                    else if (_GlobalOptions[0].ToolPrefsVersion < _GlobalOptions[0].FilePrefsVersion)
                    {
                        WrongOptionMessage(VALRETIATool.ToolNls.NLTranslate("MessageText", "ErrorPreferenceVersion", GlobalConfigFullFilename));
                        RemoveGlobalOptions(_Options, _GlobalOptions);
                    }
                }
            }
        }

        /// <summary>
        /// Show error message with pop-up to user
        /// </summary>
        /// <param name="message">message text for the user</param>
        private void WrongOptionMessage(string message)
        {
            _logger.Error(message.Replace(Environment.NewLine, " "));
            this.ErrorMessage = message;
            MessageBox.Show(message, "General Tolerances", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Add the global option objects to the owner
        /// </summary>
        /// <param name="addTo">the options object which should add the global settings objects</param>
        /// <param name="optList">the objects which should be added to the optionset</param>
        private void AddGlobalOptions(ProgramOptions addTo, List<VALRETIA.ToolsBase.VersionableOptions> optList)
        {
            if (addTo != null)
            {
                foreach (VALRETIA.ToolsBase.VersionableOptions option in optList)
                {
                    addTo.AddGlobalOption(option);
                }
            }
        }
        /// <summary>
        /// remove the global option objects from the owner
        /// </summary>
        /// <param name="removeFrom">the options object which should remove the global settings objects</param>
        /// <param name="optList">the objects which should be removed from the optionset</param>
        private void RemoveGlobalOptions(ProgramOptions removeFrom, List<VALRETIA.ToolsBase.VersionableOptions> optList)
        {
            if (removeFrom != null)
            {
                foreach (VALRETIA.ToolsBase.VersionableOptions option in optList)
                {
                    removeFrom.RemoveGlobalOption(option);
                }
            }
        }
        private bool UpgradeGlobalPrefs(ProgramOptions toolOptions, ref VersionableOptions currentOptions)
        {
            bool rc = false;

            try
            {
                currentOptions.Upgrade(currentOptions.FilePrefsVersion, toolOptions);
                rc = true;
            }
            catch (Exception)
            {
                // Not Logged: rc schon "false"
            }
            return rc;
        }

        private string GetUpgradeFileName(string optionsFilename)
        {
            string path = "";
            string upgradePath = Path.Combine(UserPreferencesPath, PrivateUpgradePath);
            if (!Directory.Exists(upgradePath))
            {
                try
                {
                    Directory.CreateDirectory(upgradePath);
                    path = upgradePath;
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "General Tolerances", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                }
            }
            else
            {
                path = upgradePath;
            }
            if (path != "")
            {
                path = Path.Combine(path, Path.GetFileName(optionsFilename));
            }
            return path;
        }
    }
}
