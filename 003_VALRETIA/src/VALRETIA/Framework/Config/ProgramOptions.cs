using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace VALRETIA.Framework.Config
{
    /// <summary>
    /// The option blocks of a program, each an object with ToXML and FromXML (ToolsBase.IToolOptions), kept in XML files
    /// under one root element: the private blocks in the user's file, the global blocks in the global preferences file.
    /// Reading fills the registered objects in place; a block the file does not hold keeps its values. A tool's property
    /// object (OptTypePrivate.Private_ToolProperties) has Save and Load instead of ToXML and FromXML; an object with
    /// neither is kept as its public read/write properties: the block is named after its class, each property an element
    /// (a list holds an element per item, an object its own properties), values in invariant form.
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

        /// <summary>The options of the tool toolName: the user's file is "&lt;PrivatePath&gt;/&lt;toolName&gt;.xml", the global file is set.</summary>
        public ProgramOptions(string toolName)
        {
            _toolName = toolName;
            PrivateFileName = "";
            GlobalFileName = "";
        }

        private readonly string _toolName;

        /// <summary>How the global file holds the blocks: the tool's option objects.</summary>
        public enum OptTypeGlobal { Global_ToolOptions }

        /// <summary>How the user's file holds the blocks: the tool's property objects.</summary>
        public enum OptTypePrivate { Private_ToolProperties }

        public OptTypeGlobal GlobalOptType { get; set; }
        public OptTypePrivate PrivateOptType { get; set; }

        public string PrivateFileName { get; private set; }
        /// <summary>The global preferences file, "" when there is none.</summary>
        public string GlobalFileName { get; set; }

        /// <summary>The folder of the user's file.</summary>
        public string PrivatePath
        {
            set => PrivateFileName = Path.Combine(value, _toolName + ".xml");
        }

        /// <summary>InitializeGlobal read the global file without an error.</summary>
        public bool GlobalInitialized { get; private set; }
        /// <summary>Why the global file could not be read, "" when it was.</summary>
        public string GlobalError { get; private set; } = "";
        /// <summary>InitializePrivate read the user's file without an error (or there is none yet).</summary>
        public bool PrivateInitialized { get; private set; }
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
                PrivateInitialized = true;
            }
            catch (Exception)
            {
                PrivateInitialized = false;
            }
        }

        /// <summary>Reads the private blocks again (the user's changes made meanwhile).</summary>
        public void ReadUserChanges() => InitializePrivate();

        /// <summary>Writes the private blocks into the user's file.</summary>
        public void SaveUserChanges() => SavePrivate();

        /// <summary>Reads the global blocks; false (with a message when showWarnings) when the file cannot be read.</summary>
        public bool InitializeGlobal(bool showWarnings)
        {
            try
            {
                GlobalOptionsRead = Read(GlobalFileName, _globalOptions) > 0;
                GlobalError = "";
                return GlobalInitialized = true;
            }
            catch (Exception ex)
            {
                GlobalError = ex.InnerException?.Message ?? ex.Message;
                GlobalInitialized = false;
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
                MethodInfo fromXml = option.GetType().GetMethod("FromXML") ?? option.GetType().GetMethod("Load", new[] { typeof(string) });
                if (fromXml == null)
                {
                    FromElement(block, option.GetType(), option);
                    read++;
                    continue;
                }
                object loaded = fromXml.Invoke(option, new object[] { block.ToString() });
                foreach (PropertyInfo p in option.GetType().GetProperties().Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0))
                    p.SetValue(option, p.GetValue(loaded));
                read++;
            }
            return read;
        }

        private static string ToXml(object option)
        {
            MethodInfo toXml = option.GetType().GetMethod("ToXML") ?? option.GetType().GetMethod("Save", Type.EmptyTypes);
            return toXml != null ? (string)toXml.Invoke(option, null) : ToElement(option.GetType().Name, option).ToString();
        }

        private static IEnumerable<PropertyInfo> Stored(Type type) =>
            type.GetProperties().Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && !p.IsDefined(typeof(XmlIgnoreAttribute)));

        private static bool IsValue(Type type) => type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal);

        private static XElement ToElement(string name, object value)
        {
            var element = new XElement(name);
            if (value is bool flag) element.Value = flag ? "true" : "false";
            else if (IsValue(value.GetType())) element.Value = Convert.ToString(value, CultureInfo.InvariantCulture);
            else if (value is IList list) element.Add(list.Cast<object>().Select(item => ToElement(item.GetType().Name, item)));
            else element.Add(Stored(value.GetType()).Select(p => (name: p.Name, value: p.GetValue(value))).Where(p => p.value != null)
                .Select(p => ToElement(p.name, p.value)));
            return element;
        }

        /// <summary>The value of element as type; an object (into, else a new one) gets the properties the element holds.</summary>
        private static object FromElement(XElement element, Type type, object into = null)
        {
            if (type.IsEnum) return Enum.Parse(type, element.Value.Trim());
            if (type == typeof(bool)) return bool.Parse(element.Value.Trim());
            if (IsValue(type)) return Convert.ChangeType(element.Value, type, CultureInfo.InvariantCulture);
            if (typeof(IList).IsAssignableFrom(type))
            {
                var list = (IList)Activator.CreateInstance(type);
                foreach (XElement item in element.Elements()) list.Add(FromElement(item, type.GetGenericArguments()[0]));
                return list;
            }
            object value = into ?? Activator.CreateInstance(type);
            foreach (XElement child in element.Elements())
            {
                PropertyInfo property = Stored(type).FirstOrDefault(p => p.Name == child.Name.LocalName);
                property?.SetValue(value, FromElement(child, property.PropertyType));
            }
            return value;
        }
    }
}
