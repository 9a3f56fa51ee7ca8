/*
 * Holds per-user display settings for the CAM Modeler windows: form positions and sizes, list
 * column widths, and how dimensions, units and decimals are shown. ToXML stores the public
 * read/write properties as XML and FromXML reads them back, while the DisplayName and Category
 * attributes label them in a property grid. Get-only properties return fixed values and are never
 * written to XML.
 */
using System.Collections.Generic;
using System.Drawing.Design;
using System.IO;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using System.Xml.Serialization;
using System.ComponentModel;

using VALRETIA.Framework.Log;
using VALRETIA.SETool.Common;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Text;
using VALRETIA.SETool.CamModeler.CAM;

namespace VALRETIA.SETool.CamModeler
{
    public class ToolPrivateOptions : IToolOptions<ToolPrivateOptions>
    {
        /// <summary>
        /// The defaults 200, 350, 700 and 550 apply whenever the XML holds no value for these
        /// properties.
        /// </summary>
        [DisplayName("Top"), Category("CamMod")]
        public int Top { get; set; } = 200;

        [DisplayName("Left"), Category("CamMod")]
        public int Left { get; set; } = 350;

        [DisplayName("Width"), Category("CamMod")]
        public int Width { get; set; } = 700;

        [DisplayName("Height"), Category("CamMod")]
        public int Height { get; set; } = 550;

        /// <summary>
        /// Always false and get-only, so XmlSerializer skips it and no stored file can change it.
        /// </summary>
        [Browsable(false)]
        public bool Form2Floating
        {
            get { return false; }
        }

        [DisplayName("TopInfo"), Category("CamMod")]
        public int Top2 { get; set; } = 200;

        [DisplayName("LeftInfo"), Category("CamMod")]
        public int Left2 { get; set; } = 350;

        /// <summary>
        /// Eight default widths. When the XML supplies a ListColumnWidth array, the list is
        /// replaced rather than merged, so a stored array with fewer entries gives fewer widths.
        /// </summary>
        private List<int> _listColumnWidth = new List<int> { 50, 70, 104, 57, 91, 91, 91, 91 };
        /// <summary>
        /// XmlIgnore keeps XmlSerializer away from the list; the values are saved through
        /// ListColumnWidthXml under the same element name.
        /// </summary>
        [DisplayName("ListColumnWidth"), Category("CamMod")]
        [XmlIgnore]
        public List<int> ListColumnWidth
        {
            get { return _listColumnWidth; }
            set { _listColumnWidth = value; }
        }

        /// <summary>
        /// This array view, hidden from the grid, is what gets written and read. The getter returns
        /// a new array on each call, and the setter copies the incoming array into a new list.
        /// </summary>
        [Browsable(false)]
        [XmlArray("ListColumnWidth")]
        public int[] ListColumnWidthXml
        {
            get { return _listColumnWidth.ToArray(); }
            set { _listColumnWidth = new List<int>(value); }
        }

        [DisplayName("FormFloating"), Category("CamMod")]
        public bool FormFloating { get; set; }

        /// <summary>
        /// Always true and get-only, so it is neither shown nor saved.
        /// </summary>
        [Browsable(false)]
        public bool ShowFormula => true;

        [DisplayName("ShowAllDimensions"), Category("CamMod")]
        public bool ShowAllDimensions
        {
            get { return _showAllDimensions; }
            set { _showAllDimensions = value; }
        }

        [DisplayName("ShowUnits"), Category("CamMod")]
        public bool ShowUnits
        {
            get { return _showUnits; }
            set { _showUnits = value; }
        }

        [DisplayName("LengthDecimalCount"), Category("CamMod")]
        public int LengthDecimalCount
        {
            get { return _lengthDecimals; }
            set { _lengthDecimals = value; }
        }


        [DisplayName("AngleDecimalCount"), Category("CamMod")]
        public int AngleDecimalCount
        {
            get { return _angleDecimals; }
            set { _angleDecimals = value; }
        }


        [DisplayName("LengthToleranceDecimals"), Category("CamMod")]
        public int LengthToleranceDecimalCount
        {
            get { return _lenghtToleranceDecimals; }
            set { _lenghtToleranceDecimals = value; }
        }

        [DisplayName("AngleToleranceDecimals"), Category("CamMod")]
        public int AngleToleranceDecimalCount
        {
            get { return _angleToleranceDecimals; }
            set { _angleToleranceDecimals = value; }
        }

        private bool _showAllDimensions = true;
        private bool _showUnits = true;
        private int _lengthDecimals = 2;
        private int _angleDecimals = 2;
        private int _lenghtToleranceDecimals = 2;
        private int _angleToleranceDecimals = 2;

        public ToolPrivateOptions()
        {
        }

        #region IToolOptions<ModelOptions>-Members

        [Browsable(false)]
        public bool IsGlobal
        {
            get { return false; }
        }

        /// <summary>
        /// MemberwiseClone shares the column width list with the original, so changing an entry
        /// through ListColumnWidth on one object changes both until a setter replaces the list.
        /// </summary>
        public ToolPrivateOptions ShallowCopy()
        {
            return MemberwiseClone() as ToolPrivateOptions;
        }

        public string ToXML()
        {
            XmlSerializer xSer = new XmlSerializer(typeof(ToolPrivateOptions));
            StringWriter strW = new StringWriter();

            xSer.Serialize(strW, this);

            strW.Close();
            return strW.ToString();
        }

        /// <summary>
        /// Returns a new instance. An empty string yields the defaults above; otherwise, values
        /// missing from the XML also keep these defaults, because the serializer starts from the
        /// parameterless constructor.
        /// </summary>
        public ToolPrivateOptions FromXML(string serialString)
        {
            XmlSerializer xSer = new XmlSerializer(typeof(ToolPrivateOptions));

            ToolPrivateOptions retOptions;
            if (serialString == "")
            {
                retOptions = new ToolPrivateOptions();
            }
            else
            {
                StringReader strW = new StringReader(serialString);

                retOptions = xSer.Deserialize(strW) as ToolPrivateOptions;

                strW.Close();
            }

            return retOptions;
        }
        #endregion // IToolOptions<ModelOptions>-Members
    }
}
