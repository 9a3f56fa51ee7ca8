/*
 * Holds the per-model CAM Modeler options together with localized texts used when reporting
 * dimension and hole problems. ToXML stores the public read/write properties as XML and FromXML
 * restores them; internal members such as the localized arrays, WorkspaceName, GenerateMode and
 * TeamcenterOn are not serialized and must be set after loading. InitFromGlobal copies the global
 * defaults in, then ValidateValues repairs values that are out of range. InitLocalizedArrays
 * replaces the built-in texts with translations from an NLS instance. Properties marked
 * Browsable(false) are saved but hidden from a property grid.
 */
using System;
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
    public class ModelOptions : IToolOptions<ModelOptions>
    {
        /// <summary>
        /// Filled only by InitLocalizedArrays and null until then. Three statuses map to empty
        /// text; the other three map to translated error messages.
        /// </summary>
        internal Dictionary<SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants, string> DimStatusLocalTexts;
        internal string DimToleranceErrorText1;
        internal string DimToleranceErrorText2;
        internal string DimToleranceErrorText3;
        internal string DimToleranceErrorText4;
        internal string DimHoleErrorText1;
        internal string DimHoleErrorText2;

        private ToolOptionValues.EFileSuffix _suffixMethod;

        internal string WorkspaceName = "";

        /// <summary>
        /// Internal, so XmlSerializer skips it; every new or deserialized instance starts at
        /// GenerateNewModelFile.
        /// </summary>
        [Browsable(false)]
        internal CAM.CamWorker.EModelGenerateMode GenerateMode { get; set; } = CAM.CamWorker.EModelGenerateMode.GenerateNewModelFile;

        /// <summary>
        /// Has no initializer, so it is null until InitFromGlobal copies a non-empty global path or
        /// the XML supplies one.
        /// </summary>
        [Category("CamMod")]
        [DisplayName("TargetPath")]
        public string OutFilePath { get; set; }

        private string _suffixText = string.Empty;

        /// <summary>
        /// The order max, mean, min, mix matches the keys that InitLocalizedArrays writes into
        /// positions 0 to 3. The literal texts remain only if that method is never called.
        /// </summary>
        internal string[] AutoFileSuffixTexts = { "Höchstmaß", "Mittenmaß", "Mindestmaß", "Mix" };

        /// <summary>
        /// Seven entries built from the hole tolerance enum names. InitLocalizedArrays overwrites
        /// positions 0 to 6 with the keys HoleTolerance0 to HoleTolerance6, so the translation keys
        /// follow this order.
        /// </summary>
        internal string[] HoleToleranceNames =
            {
            HoleTolerance.EHoleToleranceType.Diameter.ToString(),
            HoleTolerance.EHoleToleranceType.FiniteDepth.ToString(),
            HoleTolerance.EHoleToleranceType.CounterBoreDiameter.ToString(),
            HoleTolerance.EHoleToleranceType.CounterBoreDepth.ToString(),
            HoleTolerance.EHoleToleranceType.CounterSinkDiameter.ToString(),
            HoleTolerance.EHoleToleranceType.Head_Clearance.ToString(),
            HoleTolerance.EHoleToleranceType.TreadDepth.ToString(),
        };

        /// <summary>
        /// Parallel to FileTypeExtensions: both hold 11 entries, and entry i of one belongs to
        /// entry i of the other, such as Parasolid with .x_t. Adding a type means adding it to both
        /// arrays at the same index.
        /// </summary>
        internal string[] FileTypeNames = { "Part", "Parasolid", "JT", "XGL", "ACIS", "Catia V 4", "Catia V 5", "IGES", "STEP", "STL", "XML" };
        internal string[] FileTypeExtensions = { ".par", ".x_t", ".jt", ".xgl", ".sat", ".model", ".catpart", ".igs", ".stp", ".stl", ".plmxml" };
        private string _comment = string.Empty;

        [Category("CamMod")]
        [DisplayName("SuffixMethod")]
        public ToolOptionValues.EFileSuffix SuffixMethod
        {
            get { return _suffixMethod; }
            set { _suffixMethod = value; }
        }

        [Category("CamMod")]
        [DisplayName("UserSuffixText")]
        public string SuffixText
        {
            get { return _suffixText; }
            set { _suffixText = value; }
        }

        [Category("CamMod")]
        [DisplayName("Comment")]
        public string Comment
        {
            get { return _comment; }
            set { _comment = value; }
        }

        [Browsable(false)]
        internal bool TeamcenterOn { get; set; }

        [Browsable(false)]
        public ToolOptionValues.EDimSelectOption DimensionSelectOption { get; set; }

        [Browsable(false)]
        public bool ProcessSynchDimensions { get; set; }

        [Browsable(false)]
        public ToolOptionValues.ETypeOfCalculation DefaultCalculationType { get; set; }

        [Browsable(false)]
        public int RoundLinToDecimals { get; set; }
        [Browsable(false)]
        public int RoundAngToDecimals { get; set; }

        [Browsable(false)]
        public ToolOptionValues.EFileType OutFileType { get; set; }

        [Browsable(false)]
        public bool UserDefinedPath { get; set; }

        /// <summary>
        /// Used by XmlSerializer and by the empty-string case of FromXML.
        /// </summary>
        public ModelOptions()
        {
        }

        #region IToolOptions<ModelOptions>-Members

        [Browsable(false)]
        public bool IsGlobal
        {
            get { return false; }
        }

        /// <summary>
        /// MemberwiseClone shares the reference fields, so the copy and the original point at the
        /// same arrays and dictionary. Array entries that InitLocalizedArrays writes on either one
        /// change the texts both see.
        /// </summary>
        public ModelOptions ShallowCopy()
        {
            return MemberwiseClone() as ModelOptions;
        }

        /// <summary>
        /// Serializes only public read/write members. Unlike ToolGlobalOptions1, this method does
        /// not catch an exception, so it reaches the caller.
        /// </summary>
        public string ToXML()
        {
            XmlSerializer xSer = new XmlSerializer(typeof(ModelOptions));
            StringWriter strW = new StringWriter();

            xSer.Serialize(strW, this);

            strW.Close();
            return strW.ToString();
        }

        /// <summary>
        /// Does not read from this instance. It returns a new object, default-constructed for an
        /// empty string and deserialized otherwise, and does not run ValidateValues on it.
        /// </summary>
        public ModelOptions FromXML(string serialString)
        {
            XmlSerializer xSer = new XmlSerializer(typeof(ModelOptions));

            ModelOptions retOptions;
            if (serialString == "")
            {
                retOptions = new ModelOptions();
            }
            else
            {
                StringReader strW = new StringReader(serialString);

                retOptions = xSer.Deserialize(strW) as ModelOptions;

                strW.Close();
            }

            return retOptions;
        }

        #endregion // IToolOptions<ModelOptions>-Members

        #region Utility

        /// <summary>
        /// Overwrites the dimension filter, calculation type, path flag, file type, synchronous
        /// flag and both rounding counts from the global block. SuffixMethod, SuffixText and
        /// Comment are left as they are.
        /// </summary>
        internal void InitFromGlobal(ToolGlobalOptions1 GOpt)
        {
            DimensionSelectOption = GOpt.ToleranceFilter;
            DefaultCalculationType = GOpt.DefaultCalculationType;
            // An empty global path keeps whatever OutFilePath already holds instead of clearing
            // it.
            if (!String.IsNullOrEmpty(GOpt.OutFilePath))
            { OutFilePath = GOpt.OutFilePath; }

            UserDefinedPath = GOpt.UserDefinedPath;
            OutFileType = GOpt.OutFileType;
            ProcessSynchDimensions = GOpt.ProcessSynchDimensions;

            RoundLinToDecimals = GOpt.RoundLinearToDecimals;
            RoundAngToDecimals = GOpt.RoundAngularToDecimals;

            // Runs after the copy, so values the global block allows but this class does not are
            // replaced here.
            ValidateValues();
        }

        /// <summary>
        /// Replaces any enum value that names no member with its default. Decimal counts are reset,
        /// not limited: linear counts outside 0 to 8 become 4 and angular counts outside 0 to 4
        /// become 2, so a linear 12 becomes 4, not 8.
        /// </summary>
        private void ValidateValues()
        {
            if (!Enum.IsDefined(typeof(ToolOptionValues.EDimSelectOption), DimensionSelectOption))
            {
                DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
            }

            if (!Enum.IsDefined(typeof(ToolOptionValues.ETypeOfCalculation), DefaultCalculationType))
            {
                DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.meanCalc;
            }

            if (!Enum.IsDefined(typeof(ToolOptionValues.EFileType), OutFileType))
            {
                OutFileType = ToolOptionValues.EFileType.par;
            }

            if (RoundLinToDecimals < 0 || RoundLinToDecimals > 8)
            {
                RoundLinToDecimals = 4;
            }

            if (RoundAngToDecimals < 0 || RoundAngToDecimals > 4)
            {
                RoundAngToDecimals = 2;
            }
        }


        /// <summary>
        /// Must run before the localized members are read. DimStatusLocalTexts is rebuilt on each
        /// call, so repeated calls do not hit duplicate keys, while the arrays are overwritten in
        /// place.
        /// </summary>
        internal void InitLocalizedArrays(NLS toolNls)
        {
            AutoFileSuffixTexts[0] = toolNls.NLTranslate("FileSuffix", "SfxMax");
            AutoFileSuffixTexts[1] = toolNls.NLTranslate("FileSuffix", "SfxMean");
            AutoFileSuffixTexts[2] = toolNls.NLTranslate("FileSuffix", "SfxMin");
            AutoFileSuffixTexts[3] = toolNls.NLTranslate("FileSuffix", "SfxMix");

            DimStatusLocalTexts = new Dictionary<SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants, string>();
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimValidated, "");
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimProposed, "");
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimCorrupt, "");
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimCrossPart, toolNls.NLTranslate("Dialog", "DimError"));
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimDetached, toolNls.NLTranslate("Dialog", "DimErrorDetached"));
            DimStatusLocalTexts.Add(SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimOrphaned, toolNls.NLTranslate("Dialog", "DimErrorOnEndDetached"));

            DimToleranceErrorText1 = toolNls.NLTranslate("Dialog", "DimErrorTolerance");
            DimToleranceErrorText2 = toolNls.NLTranslate("Dialog", "DimErrorFormulaNotSupported");
            DimToleranceErrorText3 = toolNls.NLTranslate("Dialog", "DimErrorToleranceLimits");
            DimToleranceErrorText4 = toolNls.NLTranslate("Dialog", "DimErrorDoubleTolerance");

            DimHoleErrorText1 = toolNls.NLTranslate("Dialog", "DimErrorHole", "{0}");
            DimHoleErrorText2 = toolNls.NLTranslate("Dialog", "DimErrorHoleData", "{0}");

            HoleToleranceNames[0] = toolNls.NLTranslate("Dialog", "HoleTolerance0");
            HoleToleranceNames[1] = toolNls.NLTranslate("Dialog", "HoleTolerance1");
            HoleToleranceNames[2] = toolNls.NLTranslate("Dialog", "HoleTolerance2");
            HoleToleranceNames[3] = toolNls.NLTranslate("Dialog", "HoleTolerance3");
            HoleToleranceNames[4] = toolNls.NLTranslate("Dialog", "HoleTolerance4");
            HoleToleranceNames[5] = toolNls.NLTranslate("Dialog", "HoleTolerance5");
            HoleToleranceNames[6] = toolNls.NLTranslate("Dialog", "HoleTolerance6");
        }

        #endregion
    }
}
