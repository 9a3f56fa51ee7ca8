/*
 * Per-user layout and display settings of the CAM Modeler, serialized to and from XML strings.
 * ToolBehavior_CamForm.InitDialog copies Left, Top, Width, Height and FormFloating into the main
 * dialog, and Left2, Top2 and Form2Floating into the info dialog. SaveDialog writes the current
 * dialog geometry back, except Form2Floating, which has no setter. The remaining values have
 * defaults that apply whenever stored XML lacks them.
 */
using Microsoft.Win32;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Windows.Forms;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// This class implements xml serializable private options, i.e. options not stored in xml file for the CAM Modeler Tool.
    /// </summary>
    public class ToolPrivateOptions : IToolOptions<ToolPrivateOptions>
    {
        #region IToolOptions<ToolPrivateOptions> Members

        [Category("CamMod")]
        [DisplayName("FormFloating")]
        public bool FormFloating
        {
            get;
            set;
        }

        /// <summary>
        /// Always false and get-only, so these options never make the info dialog floating, and the
        /// value is not written to XML.
        /// </summary>
        [Browsable(false)]
        public bool Form2Floating { get { return false; } }

        /// <summary>
        /// The initializers give the first-run placement: the main form at left 350 and top 200,
        /// sized 700 by 550. The info form defaults to the same left and top.
        /// </summary>
        [Category("CamMod")]
        [DisplayName("Top")]
        public int Top { get; set; } = 200;

        [Category("CamMod")]
        [DisplayName("Left")]
        public int Left { get; set; } = 350;

        [Category("CamMod")]
        [DisplayName("Width")]
        public int Width { get; set; } = 700;

        [Category("CamMod")]
        [DisplayName("Height")]
        public int Height { get; set; } = 550;

        [Category("CamMod")]
        [DisplayName("TopInfo")]
        public int Top2 { get; set; } = 200;

        [Category("CamMod")]
        [DisplayName("LeftInfo")]
        public int Left2 { get; set; } = 350;

        [Category("CamMod")]
        [DisplayName("ListColumnWidth")]
        public List<int> ListColumnWidth { 
            get {
                return _listColumnWidth;
            } 
            set {
                _listColumnWidth = value;
            } }

        /// <summary>
        /// Holds eight default column widths. XmlSerializer adds the deserialized items to the list
        /// the getter already returns, so after loading, this list holds these eight followed by
        /// the saved ones; FromXML trims the defaults away.
        /// </summary>
        List<int> _listColumnWidth = new List<int>() { 50, 70, 104, 57, 91, 91, 91, 91 };

        /// <summary>
        /// Get-only and always true, so it is neither shown in the property grid nor serialized.
        /// </summary>
        [Browsable(false)]
        public bool ShowFormula { get; } = true;

        bool _showAllDimensions = true;
        [Category("CamMod")]
        [DisplayName("ShowAllDimensions")]
        public bool ShowAllDimensions
        {
            get
            {
                return _showAllDimensions;
            }
            set
            {
                _showAllDimensions = value;
            }
        }

        bool _showUnits = true;
        [Category("CamMod")]
        [DisplayName("ShowUnits")]
        public bool ShowUnits
        {
            get
            {
                return _showUnits;
            }
            set
            {
                _showUnits = value;
            }
        }

        int _lengthDecimals = 2;
        [Category("CamMod")]
        [DisplayName("LengthDecimalCount")]
        public int LengthDecimalCount
        {
            get
            {
                return _lengthDecimals;
            }
            set
            {
                _lengthDecimals = value;
            }
        }

        int _angleDecimals = 2;
        [Category("CamMod")]
        [DisplayName("AngleDecimalCount")]
        public int AngleDecimalCount
        {
            get
            {
                return _angleDecimals;
            }
            set
            {
                _angleDecimals = value;
            }
        }

        int _lenghtToleranceDecimals = 2;
        [Category("CamMod")]
        [DisplayName("LengthToleranceDecimals")]
        public int LengthToleranceDecimalCount
        {
            get
            {
                return _lenghtToleranceDecimals;
            }
            set
            {
                _lenghtToleranceDecimals = value;
            }
        }

        int _angleToleranceDecimals = 2;
        [Category("CamMod")]
        [DisplayName("AngleToleranceDecimals")]
        public int AngleToleranceDecimalCount
        {
            get
            {
                return _angleToleranceDecimals;
            }
            set
            {
                _angleToleranceDecimals = value;
            }
        }



        [Browsable(false)]
        public bool IsGlobal { get { return false; } }

        /// <summary>
        /// MemberwiseClone copies field values, so the copy and the original share the same
        /// ListColumnWidth list; changing widths through one changes the other.
        /// </summary>
        public ToolPrivateOptions ShallowCopy()
        {
            return (this.MemberwiseClone() as ToolPrivateOptions);
        }

        /// <summary>
        /// There is no error handling here; serializer exceptions reach the caller.
        /// </summary>
        public string ToXML()
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(ToolPrivateOptions));
            StringWriter stringWriter = new StringWriter();
            xmlSerializer.Serialize(stringWriter, this);
            stringWriter.Close();
            return stringWriter.ToString();
        }

        public ToolPrivateOptions FromXML(string serialString)
        {
            ToolPrivateOptions Op;
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(ToolPrivateOptions));
            // An empty string returns a default instance without deserializing.
            if (serialString == "")
            {
                Op = new ToolPrivateOptions();
            }
            else
            {
                StringReader stringReader = new StringReader(serialString);
                Op = xmlSerializer.Deserialize(stringReader) as ToolPrivateOptions;
                stringReader.Close();
                // For example, eight saved widths load after the 8 defaults, giving 16 entries;
                // since 16 > 8, RemoveRange(0, 8) leaves only the saved ones. Three saved widths
                // give 11 entries and keep those 3. With no saved widths the count stays at 8, so
                // the defaults are kept.
                int defaultCount = new ToolPrivateOptions().ListColumnWidth.Count;
                if (Op != null && Op.ListColumnWidth != null && Op.ListColumnWidth.Count > defaultCount)
                    Op.ListColumnWidth.RemoveRange(0, defaultCount);
            }
            return Op;
        }
        #endregion
    }
}
