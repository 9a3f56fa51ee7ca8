using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using VALRETIA.Framework.Config;

namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// The option files of a tool: the global preferences "&lt;globalPath&gt;\&lt;toolName&gt;.xml" an administrator
    /// sets, and the user's private ones in "%APPDATA%\VALRETIA\VALRETIA_Tools". A file holds the tool's option
    /// blocks (IToolOptions), each as its own XML under one root element.
    /// </summary>
    public class ToolOptions
    {
        protected ToolOptions()
        {
        }

        public ToolOptions(string globalPath, string toolName)
        {
            string userPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VALRETIA", "VALRETIA_Tools");
            GlobalPath = globalPath ?? "";
            UserPreferencesPath = userPath;
            GlobalPrefsFilename = string.IsNullOrEmpty(globalPath) ? "" : Path.Combine(globalPath, toolName + ".xml");
            PrivatePrefsFilename = Path.Combine(userPath, toolName + ".xml");
            PrivateCommonPrefsFilename = Path.Combine(userPath, "VALRETIA_Tools.xml");
            _Options = new ProgramOptions(PrivatePrefsFilename, GlobalPrefsFilename);
        }

        /// <summary>The option blocks the tool registers, read from and written to the files.</summary>
        protected ProgramOptions _Options;
        /// <summary>The global preferences could not be read.</summary>
        protected bool _GlobalPrefError;

        /// <summary>The folder of the global preferences (the tools' shared settings and data), "" when none is given.</summary>
        public string GlobalPath { get; } = "";
        /// <summary>The folder of the user's options.</summary>
        public string UserPreferencesPath { get; } = "";
        /// <summary>The folder, under UserPreferencesPath, of global preferences upgraded to a newer version.</summary>
        public string PrivateUpgradePath => "Upgrade";
        /// <summary>The global preferences file (GlobalPrefsFilename), "" without a global path.</summary>
        public string OptionsFilename => GlobalPrefsFilename;
        public string GlobalConfigFullFilename => GlobalPrefsFilename;
        /// <summary>The tool's global blocks were read from the global preferences file.</summary>
        public bool HasGlobalPrefs => _Options?.GlobalOptionsRead ?? false;

        /// <summary>Writes the global blocks into a new file (e.g. upgraded to a newer version); false when it fails.</summary>
        public bool SaveToNewOptionsFile(string fileName, ProgramOptions options, List<VersionableOptions> optionList)
        {
            try
            {
                ProgramOptions.Write(fileName, optionList);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public string GlobalPrefsFilename { get; } = "";
        public string PrivatePrefsFilename { get; } = "";
        /// <summary>The user's options common to all tools.</summary>
        public string PrivateCommonPrefsFilename { get; } = "";

        /// <summary>Writes the user's options (the tool's private blocks) to PrivatePrefsFilename.</summary>
        public virtual void SaveMyUserChanges() => _Options?.SavePrivate();

        /// <summary>Writes the blocks (IToolOptions.ToXML) under one root element to the file, making its folder.</summary>
        protected static void WriteOptions(string fileName, params string[] blocks)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            new XDocument(new XElement("Options", blocks.Select(b => XElement.Parse(b)))).Save(fileName);
        }

        /// <summary>The block of type T stored in the file, else the defaults given.</summary>
        protected static T ReadOptions<T>(string fileName, T defaults) where T : IToolOptions<T>
        {
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName)) return defaults;
            XName blockName = XDocument.Parse(defaults.ToXML()).Root.Name;
            XElement block = XDocument.Load(fileName).Root.DescendantsAndSelf(blockName).FirstOrDefault();
            return block == null ? defaults : defaults.FromXML(block.ToString());
        }
    }
}
