using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// global config either for administration locations or local settings 
    /// (each tool has only one global config, name = toolnamei_##, 0 for version number)
    /// 
    /// </summary>
    [XmlRoot("ToolProperties0")]
    [Category("VALRETIAToolGlobalPreferences")]
    [DisplayName("Preferences GenTol")]
    public class ToolGlobalOptions0 : VersionableOptions,
                                      IToolOptions<ToolGlobalOptions0>
    {
        private static bool _IsGlobal;

        public ToolGlobalOptions0()
        {
            _IsGlobal = true;
            PreferenceVersion = 0;
        }

        public ToolGlobalOptions0(ToolGlobalOptions0 prevOptions) : this()
        {
            PreviousOptionsTemplate = prevOptions;
        }

        #region Implementation of IOptions
        #region Implementation of IOptions

        /// <summary>
        /// Liefert immer true, damit die Klasse nicht speziell für alle Properties (global) markiert werden muss
        /// </summary>
        [Browsable(false)]
        public bool IsGlobal
        {
            get { return _IsGlobal; }
        }

        /// <summary>
        /// Ist eine globale Einstellung?
        /// </summary>
        internal static bool IsGlobalOptions
        {
            get { return _IsGlobal; }
        }

        #endregion

        /// <summary>
        /// Serialisierung nach XML
        /// </summary>
        /// <returns></returns>
        public string ToXML()
        {
            return ToXmlString();
        }

        /// <summary>
        /// Deserialisierung aus XML
        /// </summary>
        /// <param name="SerialString"></param>
        /// <returns></returns>
        public ToolGlobalOptions0 FromXML(string SerialString)
        {
            return FromXmlString(SerialString);
        }

        /// <summary>
        /// erzeuge shallow Copy der Klasse ToolGlobalOptions0, prüfe aber
        /// im clone method, dass keine Referenzen den Scope verlassen
        /// </summary>
        /// <returns>Copy der Klasse ToolGlobalOptions0</returns>
        public ToolGlobalOptions0 ShallowCopy()
        {
            // Aktuelle Version nicht notwendig zuzuweisen
            return MemberwiseClone() as ToolGlobalOptions0;
        }

        # endregion

        #region interne Funktionen

        /// <summary>
        /// Serialisierung der Klasse ToolGlobalOptions0 nach XMLString
        /// </summary>
        private string ToXmlString()
        {
            try
            {
                XmlSerializer ser = new XmlSerializer(typeof(ToolGlobalOptions0));
                StringWriter writer = new StringWriter();
                ser.Serialize(writer, this);
                writer.Close();
                return writer.ToString();
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "Error XML serializer");
                return null;
            }
        }

        /// <summary>
        /// Deserialisierung der Properties aus XMLString
        /// </summary>
        /// <param name="serialString">Properties im XML Format</param>
        /// <returns cref="ToolGlobalOptions0">ToolGlobalOptions0</returns>
        internal static ToolGlobalOptions0 FromXmlString(string serialString)
        {
            XmlSerializer ser = new XmlSerializer(typeof(ToolGlobalOptions0));
            ToolGlobalOptions0 result;
            if (serialString == "")
            {
                result = new ToolGlobalOptions0();
            }
            else
            {
                StringReader reader = new StringReader(serialString);
                result = ser.Deserialize(reader) as ToolGlobalOptions0;
                reader.Close();
            }
            return result;
        }
        #endregion

    }
}
