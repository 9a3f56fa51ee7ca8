/*
 * Loads the add-in's tools from the DLLs in a folder, keeps them sorted by tool index, and holds
 * the add-in's settings, read from the current user's registry when the constructor is asked to.
 * The constructor reads the settings and either refreshes the local copy of the global preferences
 * or falls back to it. LoadPBUSETools needs ToolPath set and a licence object already read. It
 * then describes each DLL, applies the licence and enable flags, and can initialise each tool with
 * the preferences folder the constructor chose. GetToolsHashCode sums up the visible commands, and
 * the other public methods build help addresses and language texts.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using log4net;
using Microsoft.Win32;
using VALRETIA.Framework.Text;
using VALRETIATool.VALRETIAToolInterfaces1;
using IPBUTool2 = VALRETIATool.VALRETIAToolInterfaces2.IPBUTool;

namespace VALRETIA.Tools
{
    /// <summary>
    /// The tools of the add-in, keyed by tool index, and the add-in's settings. The settings are values of
    /// the registry key HKEY_CURRENT_USER\Software\VALRETIA\SE Tools\Version 224 (all optional):
    /// Culture, TestMode, GlobalPreferencesPath, HelpPath, HelpURLBase, RibbonTabName, AutoUpdatePrefs,
    /// LicenseWarnThreshold, HideNewVersionMessage, VersionListURL; a tool is switched off by the value
    /// Enabled = 0 in its subkey Tools\&lt;short name&gt;.
    /// </summary>
    public class SEAddinTools : SortedList<int, SEAddinTool>
    {
        /// <summary>The Solid Edge version this add-in is built for.</summary>
        public const int SE_MAIN_VERSION = 224;
        public const string SETTINGS_KEY = @"Software\VALRETIA\SE Tools\Version 224";
        /// <summary>
        /// Is read with Registry.GetValue, which takes the full path including the hive.
        /// </summary>
        private const string SETUP_KEY = @"HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools";
        private const string DEFAULT_HELP_URL = "https://www.cadtools.example/tools/help";

        private static readonly ILog logger = LogManager.GetLogger(typeof(SEAddinTools));
        /// <summary>
        /// Is null when settings are not read. Every read then returns its default and every write
        /// is skipped.
        /// </summary>
        private readonly RegistryKey _settings;

        /// <param name="readSettings">Read the settings from the registry; else the defaults are used.</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public SEAddinTools(bool readSettings)
        {
            // CreateSubKey opens the key for writing and creates it when it is missing, so
            // HideNewVersionMessage and the time the preferences were saved can be stored.
            _settings = readSettings ? Registry.CurrentUser.CreateSubKey(SETTINGS_KEY) : null;
            // When there is no entry assembly, as when managed code is loaded by an unmanaged
            // host, the calling assembly is used instead; NoInlining on the constructor keeps that
            // caller the real one.
            string addinPath = Path.GetDirectoryName((Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly()).Location);

            // The culture is chosen in this order: the Culture setting, then the user-interface
            // culture, then en-US. An invariant user-interface culture has the name "", so it
            // falls through to en-US. CultureResult records which source was used, for the log.
            string culture = Setting("Culture", "");
            if (culture != "")
                CultureResult = $"Culture '{culture}' from the settings";
            else if ((culture = CultureInfo.CurrentUICulture.Name) != "")
                CultureResult = $"Culture '{culture}' of the user interface";
            else
                CultureResult = $"Culture '{culture = "en-US"}' by default";
            Culture = culture;

            TestMode = Setting("TestMode", 0) != 0;
            // Both preference paths must be set before CheckGlobalPreferences runs, because it
            // reads both of them.
            GlobalPreferencesPath = Setting("GlobalPreferencesPath", Path.Combine(addinPath, "GlobalPreferences"));
            SavedGlobalPreferencesPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData),
                "VALRETIA", "SE Tools", "Version " + SE_MAIN_VERSION, "GlobalPreferences");
            CheckGlobalPreferences();

            HelpPath = Setting("HelpPath", Path.Combine(addinPath, "Help"));
            HelpURLBase = Setting("HelpURLBase", DEFAULT_HELP_URL);
            RibbonTabName = Setting("RibbonTabName", "SE Tools");
            AutoUpdatePrefs = Setting("AutoUpdatePrefs", 0) != 0;
            // Integer settings go through Convert.ToInt32, so a value stored as a number and one
            // stored as numeric text both work.
            LicenseWarnThreshold = Setting("LicenseWarnThreshold", 30);
            VersionListURL = Setting("VersionListURL", "");
            SetupVersion = ReadSetupVersion();
        }

        public string ToolPath { get; set; } = "";
        public string Culture { get; }
        public string CultureResult { get; }
        public bool TestMode { get; }
        public int SEMainVersion => SE_MAIN_VERSION;
        /// <summary>The full version of the running Solid Edge, known once the tools are loaded.</summary>
        public Version SEVersion { get; private set; }
        /// <summary>The installed version of the tools (setup), null when the setup is not registered.</summary>
        public Version SetupVersion { get; }

        public string GlobalPreferencesPath { get; }
        /// <summary>The local copy of the global preferences, used while their folder cannot be reached.</summary>
        public string SavedGlobalPreferencesPath { get; }
        /// <summary>
        /// Both are set by CheckGlobalPreferences in the constructor. IsOffline is true only when
        /// the shared folder is missing and the local copy exists.
        /// </summary>
        public bool GlobalPathExists { get; private set; }
        public bool GlobalPathIsOffline { get; private set; }
        /// <summary>Hours since the local copy of the global preferences was made.</summary>
        public int OfflineHours { get; private set; }

        public string HelpPath { get; }
        public string HelpURLBase { get; }
        public string RibbonTabName { get; }
        public bool AutoUpdatePrefs { get; }
        /// <summary>The address of the version list; "" for the add-in's own.</summary>
        public string VersionListURL { get; }

        public VALRETIATools_Licenses.ELicenseForm ToolLicenseMode { get; private set; } = VALRETIATools_Licenses.ELicenseForm.NoLicense;
        public int LicenseDaysLeft { get; private set; }
        public int LicenseWarnThreshold { get; }
        public int LicenseCount { get; private set; }
        /// <summary>A loaded tool needs a licence it does not have.</summary>
        public bool NeedsAnyLicense { get; private set; }
        public string LicenseErrorText { get; private set; } = "";
        public bool LicenseWarningShown { get; set; }

        /// <summary>Kept in the settings, so the new-version check stays off in later sessions.</summary>
        public bool HideNewVersionMessage
        {
            // Without settings this reads false and the setter does nothing.
            get => Setting("HideNewVersionMessage", 0) != 0;
            set => _settings?.SetValue("HideNewVersionMessage", value ? 1 : 0, RegistryValueKind.DWord);
        }

        /// <summary>
        /// Finds each tool DLL in ToolPath (its VALRETIATool and VALRETIAToolInfo classes), describes it in the
        /// add-in's language, checks its licence, initialises it (interface 2 with the add-in object, 1 with
        /// the application) and reads its commands.
        /// </summary>
        public void LoadPBUSETools(SolidEdgeFramework_VALRETIA.Application app, SolidEdgeFramework_VALRETIA.ISEAddInEx addin,
            VALRETIATools_Licenses licenses, bool initializeTools, NLS nls)
        {
            if (app != null && Version.TryParse(app.Version, out Version seVersion)) SEVersion = seVersion;
            // The licence values are copied first, so they are set even when the tool folder is
            // missing.
            ToolLicenseMode = licenses.LicenseForm;
            LicenseDaysLeft = licenses.DaysLeft;
            LicenseCount = licenses.LicenseCount;
            LicenseErrorText = licenses.ErrorText;

            string toolFolder = ToolPath.Replace('\\', Path.DirectorySeparatorChar);
            logger.InfoFormat("Load tools from '{0}'", ToolPath);
            if (!Directory.Exists(toolFolder))
            {
                logger.Error("Tool folder not found");
                return;
            }
            // Tools get the local copy of the global preferences while the shared folder cannot be
            // reached.
            string globalPath = GlobalPathIsOffline ? SavedGlobalPreferencesPath : GlobalPreferencesPath;
            // Files are taken in case-insensitive name order. When two DLLs claim the same tool
            // index, the one that sorts first keeps it and the other is logged and skipped.
            foreach (string file in Directory.GetFiles(toolFolder, "*.dll").OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
            {
                // A failure in one DLL is logged, and the loop goes on with the next file.
                try
                {
                    SEAddinTool entry = DescribeTool(file);
                    if (entry == null) continue;
                    if (ContainsKey(entry.ToolIndex))
                    {
                        logger.ErrorFormat("Tool {0} in {1} skipped: index {2} is taken by {3}", entry.ToolShortName,
                            Path.GetFileName(file), entry.ToolIndex, this[entry.ToolIndex].ToolShortName);
                        continue;
                    }
                    // A tool that is unlicensed or disabled is still initialised and added; the
                    // flags travel with the entry.
                    entry.IsLicensed = licenses.IsToolLicensed(entry.ToolKey);
                    entry.Enabled = ToolSetting(entry.ToolShortName, "Enabled", 1) != 0;
                    // Becomes true for the first tool found without a licence and is never cleared
                    // afterwards.
                    NeedsAnyLicense |= !entry.IsLicensed;
                    if (initializeTools) InitializeTool(entry, app, addin, globalPath);
                    Add(entry.ToolIndex, entry);
                    logger.Info("Tool " + entry);
                }
                catch (Exception ex)
                {
                    logger.Error("Tool file " + Path.GetFileName(file) + " not loaded", ex);
                }
            }
            logger.InfoFormat("{0} tools loaded, licence mode {1}, needs licence {2}", Count, ToolLicenseMode, NeedsAnyLicense);
        }

        /// <summary>The tool of a DLL with its description; null when the DLL holds no tool.</summary>
        private SEAddinTool DescribeTool(string file)
        {
            // Only the exported (public) types of the DLL are searched.
            Assembly asm = Assembly.LoadFrom(file);
            Type[] types = asm.GetExportedTypes();
            // A DLL counts as a tool only if it has both a public VALRETIATool implementing
            // IPBUTool and a public VALRETIAToolInfo implementing IPBUToolInfo, matched by exact
            // name.
            Type toolType = types.FirstOrDefault(t => t.Name == "VALRETIATool" && typeof(IPBUTool).IsAssignableFrom(t));
            Type infoType = types.FirstOrDefault(t => t.Name == "VALRETIAToolInfo" && typeof(IPBUToolInfo).IsAssignableFrom(t));
            if (toolType == null || infoType == null)
            {
                logger.DebugFormat("{0} holds no tool", Path.GetFileName(file));
                return null;
            }
            FieldInfo versionField = toolType.GetField("VALRETIA_TOOL_INTERFACE", BindingFlags.Public | BindingFlags.Static);
            // The interface version comes from a public static VALRETIA_TOOL_INTERFACE field when
            // the class has one. Otherwise it is 2 if the class implements the version 2
            // interface, and 1 if not.
            int interfaceVersion = versionField != null ? Convert.ToInt32(versionField.GetValue(null))
                                   : typeof(IPBUTool2).IsAssignableFrom(toolType) ? 2 : 1;

            var info = (IPBUToolInfo)Activator.CreateInstance(infoType);
            // The language is set before any text is read, so the names and the description come
            // in the add-in's culture.
            info.SetLanguage(Culture);
            // Both classes are created with their parameterless constructors. The tool object is
            // made here but initialised only later, by InitializeTool.
            var entry = new SEAddinTool
            {
                FileName = file,
                InterfaceVersion = interfaceVersion,
                ToolShortName = info.GetToolShortName(),
                ToolName = info.GetToolName(),
                ToolDescription = info.GetToolDescription(),
                ToolIndex = info.GetToolIndex(),
                ToolKey = info.GetToolKey(),
                ToolSEVersion = info.GetToolSEVersion(),
                AsmVersionNumber = asm.GetName().Version.ToString(),
                Tool = Activator.CreateInstance(toolType),
            };
            logger.InfoFormat("Found tool {0} '{1}' in {2}: index {3}, key {4}, interface {5}, Solid Edge {6}", entry.ToolShortName,
                entry.ToolName, Path.GetFileName(file), entry.ToolIndex, entry.ToolKey, interfaceVersion, entry.ToolSEVersion);
            return entry;
        }

        private void InitializeTool(SEAddinTool entry, SolidEdgeFramework_VALRETIA.Application app,
            SolidEdgeFramework_VALRETIA.ISEAddInEx addin, string globalPath)
        {
            try
            {
                // A version 2 tool receives the add-in object and a version 1 tool the
                // application. Each is passed by reference as object, which is the form the
                // interface methods take.
                if (entry.InterfaceVersion >= 2)
                {
                    object seAddin = addin;
                    entry.IsInitalised = ((IPBUTool2)entry.Tool).InitializeToolEx2(Culture, ref seAddin, globalPath);
                }
                else
                {
                    object seApp = app;
                    entry.IsInitalised = ((IPBUTool)entry.Tool).InitializeToolEx(Culture, ref seApp, globalPath);
                }
                // A tool that reports false keeps IsInitalised false and gets no help file and no
                // commands.
                if (!entry.IsInitalised)
                {
                    logger.WarnFormat("Tool {0} not initialised", entry.ToolShortName);
                    return;
                }
                // The help file is looked for as the short name plus .chm in HelpPath, and is
                // handed to the tool only if it exists.
                string helpFile = Path.Combine(HelpPath, entry.ToolShortName + ".chm");
                if (File.Exists(helpFile)) ((IPBUTool)entry.Tool).SetHelpFile(helpFile);
                entry.ReadCommands();
            }
            catch (Exception ex)
            {
                // Any exception leaves the tool marked as not initialised, so GetCurrentToolTexts
                // and GetToolsHashCode ignore it.
                entry.IsInitalised = false;
                logger.Error("Tool " + entry.ToolShortName + " failed to initialise", ex);
            }
        }

        /// <summary>
        /// A number that changes when the commands on the ribbon change (the licensed, initialised and enabled
        /// tools and their command texts, groups and icons); with forceUpdate it changes at every start.
        /// </summary>
        public int GetToolsHashCode(bool forceUpdate)
        {
            // Uses multiply-by-31 hashing over the tools in index order (the list is sorted) and
            // over their command texts, groups and icons. Overflow wraps silently, and only tools
            // that are initialised, enabled and licensed count.
            int hash = 17;
            foreach (SEAddinTool tool in Values.Where(t => t.IsInitalised && t.Enabled && t.IsLicensed))
            {
                hash = hash * 31 + tool.ToolIndex;
                foreach (string text in tool.Commands.Concat(tool.Groups).Concat(tool.Icons))
                    hash = hash * 31 + StableHash(text);
            }
            // TickCount differs at each start, so forceUpdate gives a new number that earlier
            // values are unlikely to match.
            if (forceUpdate) hash ^= System.Environment.TickCount;
            // Clearing the sign bit keeps the result at zero or above.
            return hash & int.MaxValue;
        }

        private static int StableHash(string text)
        {
            // Unlike string.GetHashCode, which is not guaranteed to be the same between processes,
            // this depends only on the characters. For example, "ab" gives 97 * 31 + 98 = 3105,
            // and null counts as "", giving 0.
            int hash = 0;
            foreach (char c in text ?? "") hash = hash * 31 + c;
            return hash;
        }

        /// <summary>The NLS text of key, or defaultText when the language file has none; both with the arguments.</summary>
        public string GetNlsWithDefault(NLS nls, string key, string defaultText, params string[] args)
        {
            // GetNLString sets rc. A null nls or an rc of NLS_NOT_FOUND falls back to defaultText,
            // which gets the same argument substitution.
            int rc = 0;
            string text = nls?.GetNLString(key, ref rc, args);
            if (nls != null && rc != NLS.NLS_NOT_FOUND) return text;
            return NLS.Substitute(defaultText, args, ref rc);
        }

        /// <summary>The help file of a tool in the help folder as a file URL.</summary>
        public string GetLocalHelpURL(string shortName, string helpFile)
        {
            // An empty helpFile means the short name plus .chm in HelpPath. The full path is then
            // turned into an absolute file URI.
            string file = string.IsNullOrEmpty(helpFile) ? Path.Combine(HelpPath, shortName + ".chm") : helpFile;
            return new Uri(Path.GetFullPath(file.Replace('\\', Path.DirectorySeparatorChar))).AbsoluteUri;
        }

        /// <summary>The online help page of a tool's build and function: HelpURLBase/short name/build/function.htm.</summary>
        public string GetCommandHelpURL(string shortName, string helpFile, int build, string functionTag, ref string link)
        {
            // For example, a base of "<base>/" with short name "AB", build 12 and no function tag
            // gives "<base>/AB/12/index.htm". A trailing slash on the base is trimmed so the
            // separator is not doubled.
            link = $"{HelpURLBase.TrimEnd('/')}/{shortName}/{build}/{(string.IsNullOrEmpty(functionTag) ? "index" : functionTag)}.htm";
            return link;
        }

        private void CheckGlobalPreferences()
        {
            // When the shared folder exists, it is copied over the local copy and the time is
            // stored. When it is missing but a copy exists, the copy is used and its age in hours
            // is worked out.
            string global = GlobalPreferencesPath.Replace('\\', Path.DirectorySeparatorChar);
            GlobalPathExists = Directory.Exists(global);
            if (GlobalPathExists)
            {
                try
                {
                    // Overwrites files of the same name and leaves any other files in the copy. A
                    // copy error is only logged, and GlobalPathIsOffline stays false.
                    CopyFolder(global, SavedGlobalPreferencesPath);
                    // The round-trip "o" format keeps the time-zone offset, and the time is read
                    // back with RoundtripKind.
                    _settings?.SetValue("GlobalPreferencesSaved", DateTime.Now.ToString("o", CultureInfo.InvariantCulture));
                }
                catch (Exception ex)
                {
                    logger.Warn("Global preferences not saved: " + ex.Message);
                }
            }
            else if (Directory.Exists(SavedGlobalPreferencesPath))
            {
                GlobalPathIsOffline = true;
                // A missing or unreadable time leaves OfflineHours at 0. Otherwise the hours are
                // truncated, so 30 hours and 50 minutes gives 30.
                if (DateTime.TryParse(Setting("GlobalPreferencesSaved", ""), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out DateTime saved))
                    OfflineHours = (int)(DateTime.Now - saved).TotalHours;
            }
        }

        private static void CopyFolder(string source, string target)
        {
            Directory.CreateDirectory(target);
            foreach (string file in Directory.GetFiles(source))
                File.Copy(file, Path.Combine(target, Path.GetFileName(file)), true);
            foreach (string folder in Directory.GetDirectories(source))
                CopyFolder(folder, Path.Combine(target, Path.GetFileName(folder)));
        }

        private static Version ReadSetupVersion()
        {
            try
            {
                // A missing key gives null, which converts to "" and fails to parse. A missing
                // value gives the default "". Either way, or on a registry error, the result is
                // null.
                return Version.TryParse(Convert.ToString(Registry.GetValue(SETUP_KEY, "DisplayVersion", "")), out Version v) ? v : null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// A missing value, or having no settings key at all, gives the default.
        /// </summary>
        private string Setting(string name, string defaultValue) => Convert.ToString(_settings?.GetValue(name) ?? defaultValue);

        private int Setting(string name, int defaultValue) => Convert.ToInt32(_settings?.GetValue(name) ?? defaultValue);

        private int ToolSetting(string shortName, string name, int defaultValue)
        {
            // A tool without a subkey, or a run without settings, gets the default. LoadPBUSETools
            // passes 1, so a tool stays enabled unless its value is set to 0.
            using (RegistryKey key = _settings?.OpenSubKey(@"Tools\" + shortName))
                return Convert.ToInt32(key?.GetValue(name) ?? defaultValue);
        }
    }
}
