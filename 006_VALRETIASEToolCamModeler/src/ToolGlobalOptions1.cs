/*
 * Version-1 option set of the CAM Modeler, serialized with XmlSerializer under the root
 * ToolProperties1 and shown in a property grid under the CAMModel category. The constructor that
 * takes a ToolGlobalOptions0 first runs the parameterless constructor, which sets
 * PreferenceVersion to 1, then hands the older set to the base as PreviousOptionsTemplate. ToXML
 * and FromXML round-trip the object through a string, and ShallowCopy duplicates it.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Windows.Forms;

using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// This class implements xml serializable options for the CAM Modeler Tool.
    /// </summary>
    [Category("VALRETIAToolGlobalPreferences")]
    [DisplayName("CAM Modeler")]
    [XmlRoot("ToolProperties1")]
    public class ToolGlobalOptions1 : VersionableOptions, IToolOptions<ToolGlobalOptions1>
    {
        #region private members
        // specific values
        private bool _processSynchDimensions = false;
        private ToolOptionValues.EFileType _fileExtension = ToolOptionValues.EFileType.ByOption;
        private ToolOptionValues.EDimSelectOption _toleranceFilter = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
        private bool _userDefinedPath = false;
        /// <summary>
        /// This field is static, so every instance shares it. Each constructor call sets it to true
        /// and nothing here resets it, so once one instance exists, IsGlobal reports true for all
        /// of them.
        /// </summary>
        private static bool _isGlobal = false;
        internal const string CAT_CAM = "CAMModel";
        #endregion

        /// <summary>
        /// This is a public field rather than a property. Browsable(false) hides it from the
        /// property grid, but XmlSerializer still writes and reads public fields, so it is
        /// persisted with the other values.
        /// </summary>
        [Browsable(false)]
        public ToolOptionValues.ETypeOfCalculation DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.meanCalc;

        #region Initialization
        public ToolGlobalOptions1()
        {
            _isGlobal = true;
            PreferenceVersion = 1;
        }

        public ToolGlobalOptions1(ToolGlobalOptions0 prevOptions)
            : this()
        {
            PreviousOptionsTemplate = prevOptions;
        }
        #endregion

        #region IToolOptions/IVersionableOptions Members

        #region Own options properties
        /// <summary>
        /// With DefaultValue(false) here and on ShowInfoForm, XmlSerializer leaves out the element
        /// while the value is false. On load, the missing element leaves the CLR default, which is
        /// also false.
        /// </summary>
        [Category(CAT_CAM)]
        [Description("Teamcenter Offline Mode (for test only)")]
        [DisplayName("TCOffline")]
        [DefaultValue(false)]
        public bool TCOffline { get; set; }

        [Category(CAT_CAM)]
        [Description("Show info form first.")]
        [DefaultValue(false)]
        public bool ShowInfoForm { get; set; }

        [Category(CAT_CAM)]
        [Description("Default selection of dimensions with tolerances or classes.")]
        [DisplayName("DimFilter")]
        public ToolOptionValues.EDimSelectOption ToleranceFilter
        {
            get { return _toleranceFilter; }
            set { _toleranceFilter = value; }
        }

        [Category(CAT_CAM)]
        [Description("Process also PMI dimensions (only useful if part has synchronous model.")]
        [DisplayName("ProcessSynchronousDimensions")]
        public bool ProcessSynchDimensions
        {
            get { return _processSynchDimensions; }
            set { _processSynchDimensions = value; }
        }

        [Category(CAT_CAM)]
        [Description("Save CAM to this file type.")]
        [DisplayName("FileExtensionType")]
        public ToolOptionValues.EFileType OutFileType
        {
            get { return _fileExtension; }
            set { _fileExtension = value; }
        }

        private string _location = String.Empty;

        [Category(CAT_CAM)]
        [Description("Standard output path for CAM Part. Leave empty to use users last path.")]
        [DisplayName("TargetPath")]
        public string OutFilePath
        {
            get { return _location; }
            set { _location = value; }
        }


        [Category(CAT_CAM)]
        [Description("Use other directory than original path to save CAM part.")]
        [DisplayName("IsUserDefinedTargetPath")]
        public bool UserDefinedPath
        {
            get { return _userDefinedPath; }
            set { _userDefinedPath = value; }
        }

        /// <summary>
        /// Linear and angular rounding both default to 4 decimals. These defaults hold whenever the
        /// stored XML lacks the element, because deserialization starts from a newly constructed
        /// object.
        /// </summary>
        private int _resultLinearDecimals = 4;
        [Category(CAT_CAM)]
        [Description("Round distance values to this number of decimals in CAM part.")]
        [DisplayName("ResultDecimalsRound")]
        public int RoundLinearToDecimals
        {
            get { return _resultLinearDecimals; }
            set { _resultLinearDecimals = value; }
        }

        private int _resultAngularDecimals = 4;
        [Category(CAT_CAM)]
        [Description("Round angle values to this number of decimals in CAM part.")]
        [DisplayName("ResultAngularDecimalsRound")]
        public int RoundAngularToDecimals
        {
            get { return _resultAngularDecimals; }
            set { _resultAngularDecimals = value; }
        }

        /// <summary>
        /// Copies nothing from prevOptions here; it only sets FilePrefsVersion to 1.
        /// </summary>
        public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
            FilePrefsVersion = 1;
        }
        #endregion

        /// <summary>
        /// Get-only, so XmlSerializer does not write it. It reads the static flag that all
        /// instances share.
        /// </summary>
        [Browsable(false)]
        public bool IsGlobal { get { return _isGlobal; } }

        public string ToXML()
        {
            return this.ToXmlString();
        }

        /// <summary>
        /// Exists only to satisfy the interface: it ignores this object and returns a new instance
        /// built by FromXmlString.
        /// </summary>
        public ToolGlobalOptions1 FromXML(string SerialString)
        {
            return ToolGlobalOptions1.FromXmlString(SerialString);
        }

        /// <summary>
        /// MemberwiseClone copies every field. All fields here are value types, enums or strings,
        /// so the copy can be changed without affecting the original.
        /// </summary>
        public ToolGlobalOptions1 ShallowCopy()
        {
            return MemberwiseClone() as ToolGlobalOptions1;
        }
        #endregion

        #region Helper methods
        /// <summary>
        /// Any serializer failure is shown in a message box and becomes a null result, so ToXML
        /// callers must handle null rather than an exception.
        /// </summary>
        private string ToXmlString()
        {
            string XmlString;
            try
            {
                XmlSerializer xmlSerializer = new
                    XmlSerializer(typeof(ToolGlobalOptions1));
                StringWriter stringWriter = new StringWriter();
                xmlSerializer.Serialize(stringWriter, this);
                stringWriter.Close();
                XmlString = stringWriter.ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error xml serializer");
                XmlString = null;
            }
            return XmlString;
        }

        /// <summary>
        /// An empty string yields a new default instance without using the serializer. Otherwise
        /// the text is deserialized, and errors from Deserialize are not caught here, so they reach
        /// the caller.
        /// </summary>
        internal static ToolGlobalOptions1 FromXmlString(string serialString)
        {
            ToolGlobalOptions1 Op;
            XmlSerializer xs = new XmlSerializer(typeof(ToolGlobalOptions1));
            if (serialString == "")
            {
                Op = new ToolGlobalOptions1();
            }
            else
            {
                StringReader stringReader = new StringReader(serialString);
                Op = xs.Deserialize(stringReader) as ToolGlobalOptions1;
                stringReader.Close();
            }
            return Op;
        }
        #endregion
    }
}
