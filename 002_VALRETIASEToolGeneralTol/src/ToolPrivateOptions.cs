using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.GeneralTol
{
    /// <summary>
    /// all Options which are used to transport data over VALRETIA_Framework must be
    /// marked as serializable
    /// and these options must be the top object for the this Options
    /// Dictionarys, arrays and other stuff only inside this one Options object
    /// </summary>

    public class ToolPrivateOptions : IToolOptions<ToolPrivateOptions>

    {
        #region *** Properties ***

        [Category("GenTol")]
        [Description("Form floating or bound")]
        [DisplayName("FormFloating")]
        public bool FormTolerancesFloating { get; set; }

        [Category("GenTol")]
        [Description("Form top position")]
        [DisplayName("FormTop")]
        public int FormTolerancesTop { get; set; }

        [Category("GenTol")]
        [Description("Form left position")]
        [DisplayName("FormLeft")]
        public int FormTolerancesLeft { get; set; }

        [Category("GenTol")]
        [Description("Form Width")]
        [DisplayName("FormWidth")]
        public int FormTolerancesWidth { get; set; }

        [Category("GenTol")]
        [Description("Form height")]
        [DisplayName("FormHeight")]
        public int FormTolerancesHeight { get; set; }

        [Category("GenTol")]
        [Description("Last Tolerance Table")]
        public string LastTableName { get; set; }

        [Category("GenTol")]
        [Description("Last Dimension Type")]
        public GeneralToleranceData.EDimType LastDimensionType { get; set; }

        [Category("GenTol")]
        [Description("Last Class Index")]
        public int LastClassIndex { get; set; }

        #endregion

        #region Constructor
        public ToolPrivateOptions()
        {
        }

        #endregion

        #region Implementation of IOptions

        /// <summary>
        /// true wenn die aktuelle Instance die Global Options verwendet
        /// </summary>
        [Browsable(false)]
        public bool IsGlobal
        {
            get { return GlobalOptions; }
        }

        /// <summary>
        /// true wenn die aktuelle Instance die Global Options verwendet
        /// </summary>
        private static bool GlobalOptions
        {
            get { return false; }
        }

        /// <summary>
        /// erzeuge shallow Copy der Klasse ToolPrivateOptions, prüfe aber
        /// im clone method, dass keine Referenzen den Scope verlassen
        /// </summary>
        /// <returns>Copy der Klasse ToolPrivateOptions</returns>
        public ToolPrivateOptions ShallowCopy()
        {
            // Aktuelle Version nicht notwendig zuzuweisen
            return this.MemberwiseClone() as ToolPrivateOptions;
        }

        /// <summary>
        /// Serialisierung nach XML
        /// </summary>
        /// <returns>string in XML-Format</returns>
        public string ToXML()
        {
            XmlSerializer ser = new XmlSerializer(typeof(ToolPrivateOptions));
            StringWriter writer = new StringWriter();
            ser.Serialize(writer, this);
            writer.Close();
            return writer.ToString();
        }

        /// <summary>
        /// Deserialisierung aus XML
        /// </summary>
        /// <param name="serialString">Properties im XML-Format als string</param>
        /// <returns cref="ToolPrivateOptions">ToolPrivateOptions - Objekt</returns>
        public ToolPrivateOptions FromXML(string serialString)
        {
            XmlSerializer ser = new XmlSerializer(typeof(ToolPrivateOptions));
            ToolPrivateOptions result;

            if (serialString == "")
            {
                result = new ToolPrivateOptions();
            }
            else
            {
                StringReader reader = new StringReader(serialString);
                result = ser.Deserialize(reader) as ToolPrivateOptions;
                reader.Close();
            }

            return result;
        }

        #endregion

    }
}
