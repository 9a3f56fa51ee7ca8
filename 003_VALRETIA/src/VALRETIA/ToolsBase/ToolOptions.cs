using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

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
            GlobalPrefsFilename = string.IsNullOrEmpty(globalPath) ? "" : Path.Combine(globalPath, toolName + ".xml");
            PrivatePrefsFilename = Path.Combine(userPath, toolName + ".xml");
            PrivateCommonPrefsFilename = Path.Combine(userPath, "VALRETIA_Tools.xml");
        }

        public string GlobalPrefsFilename { get; } = "";
        public string PrivatePrefsFilename { get; } = "";
        /// <summary>The user's options common to all tools.</summary>
        public string PrivateCommonPrefsFilename { get; } = "";

        /// <summary>Writes the user's options (the tool's private blocks) to PrivatePrefsFilename; a tool without any writes nothing.</summary>
        public virtual void SaveMyUserChanges()
        {
        }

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
