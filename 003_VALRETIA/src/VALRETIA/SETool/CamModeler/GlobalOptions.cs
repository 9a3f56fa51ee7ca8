/*
 * Defines the tool-wide CAM Modeler preferences as version 1 of a versioned options chain, with
 * version 0 as an empty predecessor. PropertyGrid attributes label the properties for display, and
 * XmlSerializer writes them to and reads them from XML, so only public read/write members reach
 * the stored text. A version 1 object built from a version 0 object keeps the older one as its
 * previous template; upgrading takes no values from it and only marks the file version.
 * ModelOptions.InitFromGlobal later copies most of these values into each model's options.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;
using System.ComponentModel;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// Category and DisplayName label the whole block when it is shown in a property grid. XmlRoot
    /// fixes the element name ToolProperties1, which FromXmlString expects when it reads the text
    /// back.
    /// </summary>
    [Category("VALRETIAToolGlobalPreferences")]
    [DisplayName("CAM Modeler")]
    [XmlRoot("ToolProperties1")]
    public class ToolGlobalOptions1 : VersionableOptions, IToolOptions<ToolGlobalOptions1>
    {
        internal const string CAT_CAM = "CAMModel";

        /// <summary>
        /// DefaultValue(false) also tells XmlSerializer to leave the element out while the value is
        /// false, so a stored file holds it only once it has been switched on.
        /// </summary>
        [Category(CAT_CAM), Description("Teamcenter Offline Mode (for test only)"), DisplayName("TCOffline"), DefaultValue(false)]
        public bool TCOffline { get; set; }

        [Category(CAT_CAM), Description("Show info form first."), DefaultValue(false)]
        public bool ShowInfoForm { get; set; }

        [Category(CAT_CAM), Description("Default selection of dimensions with tolerances or classes."), DisplayName("DimFilter")]
        public ToolOptionValues.EDimSelectOption ToleranceFilter
        {
            get { return _toleranceFilter; }
            set { _toleranceFilter = value; }
        }

        private bool _processSynchDimensions = false;
        [Category(CAT_CAM), Description("Process also PMI dimensions (only useful if part has synchronous model."), DisplayName("ProcessSynchronousDimensions")]
        public bool ProcessSynchDimensions
        {
            get { return _processSynchDimensions; }
            set { _processSynchDimensions = value; }
        }


        [Category(CAT_CAM), Description("Save CAM to this file type."), DisplayName("FileExtensionType")]
        public ToolOptionValues.EFileType OutFileType
        {
            get { return _fileExtension; }
            set { _fileExtension = value; }
        }

        /// <summary>
        /// Empty by default. ModelOptions.InitFromGlobal copies it only when it is not empty, so an
        /// empty value leaves the model's own path in place.
        /// </summary>
        [Category(CAT_CAM), Description("Standard output path for CAM Part. Leave empty to use users last path."), DisplayName("TargetPath")]
        public string OutFilePath
        {
            get { return _location; }
            set { _location = value; }
        }

        [Category(CAT_CAM), Description("Use other directory than original path to save CAM part."), DisplayName("IsUserDefinedTargetPath")]
        public bool UserDefinedPath
        {
            get { return _userDefinedPath; }
            set { _userDefinedPath = value; }
        }

        /// <summary>
        /// This is a public field, not a property, so XmlSerializer still stores it while
        /// Browsable(false) keeps it out of the grid. It defaults to mean calculation.
        /// </summary>
        [Browsable(false)]
        public ToolOptionValues.ETypeOfCalculation DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.meanCalc;

        /// <summary>
        /// Defaults to 4 through _resultLinearDecimals. ModelOptions.ValidateValues resets a copied
        /// value outside 0 to 8 to 4.
        /// </summary>
        [Category(CAT_CAM), Description("Round distance values to this number of decimals in CAM part."), DisplayName("ResultDecimalsRound")]
        public int RoundLinearToDecimals
        {
            get { return _resultLinearDecimals; }
            set { _resultLinearDecimals = value; }
        }

        /// <summary>
        /// Defaults to 4. ModelOptions.ValidateValues accepts only 0 to 4 and turns anything else
        /// into 2, so 6 becomes 2.
        /// </summary>
        [Category(CAT_CAM), Description("Round angle values to this number of decimals in CAM part."), DisplayName("ResultAngularDecimalsRound")]
        public int RoundAngularToDecimals
        {
            get { return _resultAngularDecimals; }
            set { _resultAngularDecimals = value; }
        }


        /// <summary>
        /// XmlSerializer builds objects through this parameterless constructor. It marks the
        /// options as global and sets preference version 1.
        /// </summary>
        public ToolGlobalOptions1()
        {
            // _isGlobal is static, so this assignment sets the flag for every instance, and
            // IsGlobal reads true once any instance has been built.
            _isGlobal = true;
            PreferenceVersion = 1;
        }

        public ToolGlobalOptions1(ToolGlobalOptions0 prevOptions)
            : this()
        {
            PreviousOptionsTemplate = prevOptions;
        }



        #region VersionableOptions-Members

        /// <summary>
        /// Nothing is taken from prevOptions; only the file preference version is set to 1.
        /// </summary>
        public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
            FilePrefsVersion = 1;
        }

        #endregion // VersionableOptions - Members


        #region IToolOptions<ToolGlobalOptions1>-Members

        [Browsable(false)]
        public bool IsGlobal
        {
            get { return _isGlobal; }
        }


        public string ToXML()
        {
            return ToXmlString();
        }

        /// <summary>
        /// Ignores this instance and returns a new object from the static reader.
        /// </summary>
        public ToolGlobalOptions1 FromXML(string SerialString)
        {
            return FromXmlString(SerialString);
        }

        /// <summary>
        /// MemberwiseClone copies the field values, and every field here is an enum, bool, int or
        /// string, so setting a property on the copy leaves the original unchanged.
        /// </summary>
        public ToolGlobalOptions1 ShallowCopy()
        {
            return MemberwiseClone() as ToolGlobalOptions1;
        }
        #endregion // IToolOptions<ToolGlobalOptions1>-Members

        #region Fields

        private ToolOptionValues.EDimSelectOption _toleranceFilter = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
        private ToolOptionValues.EFileType _fileExtension = ToolOptionValues.EFileType.par;
        private bool _userDefinedPath = false;
        private static bool _isGlobal;
        #endregion // Fields


        /// <summary>
        /// Default Output for CAM Parts
        /// </summary>
        private string _location = string.Empty;
        private int _resultLinearDecimals = 4;
        private int _resultAngularDecimals = 4;

        #region Utility-Methods

        private string ToXmlString()
        {
            try
            {
                // Any failure while serializing is caught below, shown in a message box and turned
                // into a null result, so callers of ToXML must handle null.
                XmlSerializer reqSer = new XmlSerializer(typeof(ToolGlobalOptions1));

                StringWriter strW = new StringWriter();

                reqSer.Serialize(strW, this);

                strW.Close();
                return strW.ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error xml serializer");
                return null;
            }
        }

        internal static ToolGlobalOptions1 FromXmlString(string serialString)
        {
            XmlSerializer reqSer = new XmlSerializer(typeof(ToolGlobalOptions1));

            ToolGlobalOptions1 reqOptions;
            // An empty string yields a fresh default object instead of a parse. Any other text
            // must be a complete ToolProperties1 XML document.
            if (serialString == "")
            {
                reqOptions = new ToolGlobalOptions1();
            }
            else
            {
                StringReader strW = new StringReader(serialString);

                reqOptions = reqSer.Deserialize(strW) as ToolGlobalOptions1;

                strW.Close();
            }

            return reqOptions;
        }

        #endregion // Utility-Methods
    }

    /// <summary>
    /// Version 0 of the preferences holds no settings of its own. It serves as the predecessor that
    /// ToolGlobalOptions1 can take as its template.
    /// </summary>
    [XmlRoot("ToolProperties0")]
    public class ToolGlobalOptions0 : VersionableOptions
    {
        public ToolGlobalOptions0()
        {
            PreferenceVersion = 0;
        }

        public ToolGlobalOptions0(ToolGlobalOptions0 prevOptions)
            : this()
        {
            PreviousOptionsTemplate = prevOptions;
        }

        #region VersionableOptions-Members

        /// <summary>
        /// Empty, because version 0 has nothing earlier to take values from.
        /// </summary>
        public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
        }

        #endregion // VersionableOptions - Members
    }
}
