/*
 * Derives the temp and final CAM file names and folders from the source document name and the
 * model options. The constructor copies the output type, suffix settings and comment, and it maps
 * the default calculation type to the summary method used for automatic suffixes. SetFileName and
 * SetTargetPath both recompute TempFileName. TargetFileName is rebuilt on every read, either from
 * the current name, suffix and extension or from a base name set by the user.
 */
using System;
using System.IO;
using log4net;
using ToolOptionValues = VALRETIA.SETool.CamModeler.ToolOptionValues;
using VALRETIA.SETool.Common;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class CamFileInfo
    {
        private ILog _logger;
        private ModelOptions _modelConfig;
        /// <summary>
        /// Always holds a normalized value, because the FileSuffixOption setter turns unknown
        /// values into NoSuffix.
        /// </summary>
        private ToolOptionValues.EFileSuffix _suffixIdx;
        private ToolOptionValues.EFileType _outputFileType;

        #region Properties

        internal string CurrentFileName { get; private set; } = "";

        internal string TargetPath { get; private set; } = "";

        /// <summary>
        /// When not empty, this base name replaces both the derived "_CAM" name and the suffix;
        /// only the TargetFileName setter assigns it.
        /// </summary>
        private string _userDefinedTargetFileName = "";

        internal string TempFileName { get; private set; } = "";
        #endregion Properties

        public CamFileInfo(ModelOptions modelConfig)
        {
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            // Must be assigned before FileSuffixOption below, because that setter calls
            // Zusatzinfo, whose Auto branch reads _modelConfig.AutoFileSuffixTexts.
            _modelConfig = modelConfig;

            OutputFileType = modelConfig.OutFileType;
            CustSuffix = modelConfig.SuffixText;
            FileSuffixOption = modelConfig.SuffixMethod;
            Comment = modelConfig.Comment;

            // A calculation type without a matching case leaves CalculationSummary at its default
            // enum value.
            switch (modelConfig.DefaultCalculationType)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc:
                    CalculationSummary = CamWorker.ECalcSummaryMethod.maximum;
                    break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc:
                    CalculationSummary = CamWorker.ECalcSummaryMethod.mean;
                    break;
                case ToolOptionValues.ETypeOfCalculation.minCalc:
                    CalculationSummary = CamWorker.ECalcSummaryMethod.minimum;
                    break;
                case ToolOptionValues.ETypeOfCalculation.noCalc:
                    CalculationSummary = CamWorker.ECalcSummaryMethod.mixed;
                    break;
            }


            // This is only the initial folder; SetTargetPath replaces it with the document's
            // folder or with the user path.
            this.TargetPath = modelConfig.OutFilePath;
        }

        /// <summary>
        /// The getter rebuilds the name on every read; the setter stores only a base name, which
        /// the getter then extends with the extension.
        /// </summary>
        internal string TargetFileName
        {
            get
            {
                return BuildOutFileName(this._modelConfig);
            }
            set
            {
                _userDefinedTargetFileName = value;
            }
        }

        internal string FullTargetFileName
        {
            get
            {
                // Returns an empty string when either the folder or the name is empty, and the
                // caller's SaveAs then receives that empty string.
                if (TargetPath == "" || TargetFileName == "") return "";
                else return Path.Combine(TargetPath, TargetFileName);
            }
        }

        internal CamWorker.ECalcSummaryMethod CalculationSummary { get; set; }


        internal ToolOptionValues.EFileSuffix FileSuffixOption
        {
            get { return _suffixIdx; }
            set
            {
                // Zusatzinfo is called here only to normalize the value; its returned suffix text
                // is discarded.
                ToolOptionValues.EFileSuffix sufxIdx = value;
                Zusatzinfo(ref sufxIdx, CustSuffix);
                _suffixIdx = sufxIdx;
            }
        }

        internal ToolOptionValues.EFileType OutputFileType
        {
            get
            {
                return _outputFileType;
            }
            set
            {
                // Any integer that matches no file type falls back to par.
                if (!Enum.IsDefined(typeof(ToolOptionValues.EFileType), value))
                {
                    value = ToolOptionValues.EFileType.par;
                }
                _outputFileType = value;
            }
        }

        internal string CustSuffix
        {
            get;
            set;
        }

        internal string Comment
        {
            get;
            set;
        }

        internal void SetFileName(string fileName)
        {
            this.CurrentFileName = fileName;

            // TargetPath still holds the configured folder from the constructor here, so the temp
            // name is built from it and then rebuilt by SetTargetPath.
            if (TargetPath == "")
            {
                TempFileName = "";
                return;
            }
            TempFileName = BuildTempFileName(CurrentFileName, TargetPath);
        }

        internal void SetTargetPath(bool userDefined, string customPath)
        {
            if (!userDefined)
            {
                TargetPath = Path.GetDirectoryName(CurrentFileName);
            }
            else
            {
                TargetPath = customPath;
            }

            // Without a current file name there is no temp file, even when a target folder is
            // known.
            if (CurrentFileName == "")
            {
                TempFileName = "";
                return;
            }
            TempFileName = BuildTempFileName(CurrentFileName, TargetPath);
        }

        // Fullname
        private string BuildTempFileName(string origFileName, string outputFilePath)
        {
            string path;
            if (string.IsNullOrEmpty(outputFilePath))
            {
                // With no output folder, the temp file goes to VALRETIA\Temp under the roaming
                // application data folder, which is created if it is missing.
                path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VALRETIA\\Temp");
                if (!Directory.Exists(path)) { Directory.CreateDirectory(path); }
            }
            else
            {
                path = outputFilePath;
            }
            // The temp name is fixed and does not depend on the source file, so every run in the
            // same folder reuses CAM_Temp.par.
            return path + "\\CAM_Temp.par";
        }

        private string BuildOutFileName(ModelOptions ModOptions)
        {
            string fileName = "";
            // An empty current file name gives an empty result, and CreateCAMFile treats that as a
            // failure.
            if (ModOptions == null || string.IsNullOrEmpty(CurrentFileName)) return fileName;

            ToolOptionValues.EFileSuffix sufxIdx = FileSuffixOption;
            // A local copy is passed by ref so that building the name does not change the stored
            // suffix option.
            string suffixInfo = Zusatzinfo(ref sufxIdx, CustSuffix);

            string outFileExtension;
            // The extension is looked up by the file type's integer value, so FileTypeExtensions
            // needs an entry for every EFileType member.
            outFileExtension = ModOptions.FileTypeExtensions[(int)this._outputFileType];

            if (_userDefinedTargetFileName == "")
            {
                string fileNameBasic = Path.GetFileName(CurrentFileName);
                // The extension is stripped from the name, then "_CAM", the suffix and the new
                // extension are added. For example, Block.par with the user suffix v2 gives
                // "Block_CAM_v2" followed by the configured extension.
                fileNameBasic = fileNameBasic.Substring(0, fileNameBasic.Length - Path.GetExtension(CurrentFileName).Length);
                fileName = fileNameBasic + "_CAM" + suffixInfo + outFileExtension;
            }
            else
            {
                // A user-defined name gets only the extension, with no "_CAM" and no suffix.
                fileName = _userDefinedTargetFileName + outFileExtension;
            }
            return fileName;
        }

        /// <summary>
        /// Returns the suffix text for the chosen option, including its leading underscore, and
        /// resets any unknown option to NoSuffix through the ref parameter.
        /// </summary>
        private string Zusatzinfo(ref ToolOptionValues.EFileSuffix SufixIdx, string customText)
        {
            switch (SufixIdx)
            {
                case ToolOptionValues.EFileSuffix.Auto:
                    // The automatic suffix text comes from AutoFileSuffixTexts, indexed by the
                    // integer value of CalculationSummary.
                    switch (CalculationSummary)
                    {
                        case CamWorker.ECalcSummaryMethod.maximum:
                            return ("_" + _modelConfig.AutoFileSuffixTexts[(int)CamWorker.ECalcSummaryMethod.maximum]);
                        case CamWorker.ECalcSummaryMethod.mean:
                            return ("_" + _modelConfig.AutoFileSuffixTexts[(int)CamWorker.ECalcSummaryMethod.mean]);
                        case CamWorker.ECalcSummaryMethod.minimum:
                            return ("_" + _modelConfig.AutoFileSuffixTexts[(int)CamWorker.ECalcSummaryMethod.minimum]);
                        case CamWorker.ECalcSummaryMethod.mixed:
                            return ("_" + _modelConfig.AutoFileSuffixTexts[(int)CamWorker.ECalcSummaryMethod.mixed]);
                        default:
                            return "";
                    }
                case ToolOptionValues.EFileSuffix.UserDefined:
                    // The underscore is always added, so an empty custom text still produces "_".
                    return "_" + customText;
                case ToolOptionValues.EFileSuffix.NoSuffix:
                    return "";
                default:
                    // Unknown options are written back as NoSuffix, which keeps the caller's copy
                    // consistent with the empty suffix.
                    SufixIdx = ToolOptionValues.EFileSuffix.NoSuffix;
                    return "";
            }
        }
    }
}
