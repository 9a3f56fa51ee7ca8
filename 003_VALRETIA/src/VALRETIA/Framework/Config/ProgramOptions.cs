using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;

namespace VALRETIA.Framework.Config
{
    /// <summary>
    /// The option blocks of a program, each an object with ToXML and FromXML (ToolsBase.IToolOptions), kept in XML files
    /// under one root element: the private blocks in the user's file, the global blocks in the global preferences file.
    /// Reading fills the registered objects in place; a block the file does not hold keeps its values.
    /// </summary>
    public class ProgramOptions
    {
        private readonly List<object> _privateOptions = new List<object>();
        private readonly List<object> _globalOptions = new List<object>();

        public ProgramOptions(string privateFileName, string globalFileName)
        {
            PrivateFileName = privateFileName ?? "";
            GlobalFileName = globalFileName ?? "";
        }

        public string PrivateFileName { get; }
        /// <summary>The global preferences file, "" when there is none.</summary>
        public string GlobalFileName { get; }
        /// <summary>InitializeGlobal read a global block from the file.</summary>
        public bool GlobalOptionsRead { get; private set; }

        public void AddPrivateOption(object option) => _privateOptions.Add(option);
        public void RemovePrivateOption(object option) => _privateOptions.Remove(option);
        public void AddGlobalOption(object option) => _globalOptions.Add(option);
        public void RemoveGlobalOption(object option) => _globalOptions.Remove(option);

        /// <summary>Reads the private blocks; an unreadable file leaves them as they are.</summary>
        public void InitializePrivate()
        {
            try
            {
                Read(PrivateFileName, _privateOptions);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>Reads the global blocks; false (with a message when showWarnings) when the file cannot be read.</summary>
        public bool InitializeGlobal(bool showWarnings)
        {
            try
            {
                GlobalOptionsRead = Read(GlobalFileName, _globalOptions) > 0;
                return true;
            }
            catch (Exception ex)
            {
                if (showWarnings) MessageBox.Show(GlobalFileName + ": " + ex.Message, "Options", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
        }

        /// <summary>Writes the private blocks into the user's file.</summary>
        public void SavePrivate() => Write(PrivateFileName, _privateOptions);

        /// <summary>Reads one block (e.g. of an older version) from the global file.</summary>
        internal void ReadGlobalBlock(object option) => Read(GlobalFileName, new[] { option });

        internal static void Write(string fileName, IEnumerable<object> options)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(fileName));
            new XDocument(new XElement("Options", options.Select(o => XDocument.Parse(ToXml(o)).Root))).Save(fileName);
        }

        private static int Read(string fileName, IEnumerable<object> options)
        {
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName)) return 0;
            XElement root = XDocument.Load(fileName).Root;
            int read = 0;
            foreach (object option in options)
            {
                XElement block = root.DescendantsAndSelf(XDocument.Parse(ToXml(option)).Root.Name).FirstOrDefault();
                if (block == null) continue;
                object loaded = option.GetType().GetMethod("FromXML").Invoke(option, new object[] { block.ToString() });
                foreach (PropertyInfo p in option.GetType().GetProperties().Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0))
                    p.SetValue(option, p.GetValue(loaded));
                read++;
            }
            return read;
        }

        private static string ToXml(object option) => (string)option.GetType().GetMethod("ToXML").Invoke(option, null);
    }
}
