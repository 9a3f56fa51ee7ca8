/*
 * Runs one CAM model generation for a single Solid Edge part on an application that is already
 * running. The constructor opens the part, fills the model configuration and builds a CamWorker
 * with three tolerance readers. GenerateCamFile then points the worker at the target file, reads
 * the tolerances, computes and enables the tolerance views, prints statistics, and prepares,
 * generates and saves the model. The worker is the state the two steps share, so if the
 * constructor could not create it, GenerateCamFile does nothing.
 */
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;

using VALRETIA.SETool.Common;
using VALRETIA.Framework.Text;

using VALRETIA.SETool.CamModeler;
using VALRETIA.SETool.CamModeler.CAM;

namespace GenerateCamModel
{
    class CAMGenerator
    {
        MyProgramOptions _programOptions;

        VALRETIA.SETool.Common.Messages _msg;
        CamWorker _camWorker;


        SolidEdgeFramework_VALRETIA.Application _seApplication;
        SolidEdgePart_VALRETIA.PartDocument _partDoc;

        private CAMGenerator() { }

        public CAMGenerator(SolidEdgeFramework_VALRETIA.Application seApplication, string programPath, string programTitle, Arguments args)
        {
            NLS toolNLS = new NLS(programTitle, "EN", programPath);

            // define message output mode
            _msg = new VALRETIA.SETool.Common.Messages(toolNLS);
            _msg.MessageCaption = programTitle;
            _msg.DoMessageConsole = true;
            _msg.VerboseMode = args.Verbose;

            _seApplication = seApplication;

            // With no application, the options and the worker stay null, so a later
            // GenerateCamFile call returns at once.
            if ((_seApplication != null))
            {
                _programOptions = new MyProgramOptions(programPath, programTitle, _msg);

                _msg.Show(string.Format("Open File: {0}", args.PartFile));
                _partDoc = OpenPartFile(_seApplication, args.PartFile);

                // A failed open sets exit code 1 and leaves the worker null, which also stops
                // GenerateCamFile.
                if (_partDoc == null)
                {
                    _msg.Show(string.Format("Cannot open part file: {0}", args.PartFile), Messages.ESeverity.Error);
                    System.Environment.ExitCode = 1;
                    return;
                }

                // Setup general options
                SetupOptions(_programOptions, _partDoc, args.OutputFileType, toolNLS);
                // Options are set before the worker is built because the tolerance readers receive
                // ModelConfig. The generate mode printed here may already have been switched to
                // the part-copy mode.
                _msg.Show(string.Format("Generate mode = {0}", _programOptions.ModelConfig.GenerateMode));

                // Setup model worker
                _camWorker = SetupModelWorker(programTitle, _programOptions, toolNLS, _partDoc, _msg, args.Verbose);
            }
        }

        /// <summary>
        /// Needs the worker built by the constructor and does nothing without it. The target path
        /// and name are set on the worker and copied into ModelConfig before any tolerance work, so
        /// the full file name is known for the message and for the later save. The output type
        /// comes from ModelConfig as SetupOptions set it.
        /// </summary>
        public bool GenerateCamFile(string camFilePath, string camFileName, string outFileType)
        {
            bool stateOk = false;

            if (_camWorker == null)
                return stateOk;

            // Generate Model file
            _msg.Show("Start model generator.");
            _camWorker.CamFileOptions.OutputFileType = _programOptions.ModelConfig.OutFileType;
            _camWorker.CamFileOptions.SetTargetPath(true, camFilePath);
            _camWorker.CamFileOptions.TargetFileName = camFileName; 

            _programOptions.ModelConfig.OutFilePath = _camWorker.CamFileOptions.TargetPath;
            _programOptions.ModelConfig.UserDefinedPath = true;

            _msg.Show("CAM file: "+_camWorker.CamFileOptions.FullTargetFileName);

            _camWorker.ReadTolerances(_partDoc as SolidEdgeDocument);
            // Invalid dimensions stop the run before any CAM file is prepared. The text shown is
            // the translation of the key under the "Messages" chapter.
            if (_camWorker.ToleranceErrorsFound)
            {
                _msg.Show("ErrorInvalidDimensions", Messages.ESeverity.Error, "Messages");
                return stateOk;
            }

            _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.mean;

            // Generate tolerances from tolerance readers and include
            // dimensions- and view-information to generate a CAM model
            System.Collections.Generic.Dictionary<string, ToleranceView> toleranceContainer = _camWorker.GenerateToleranceViews();
            // Switches on every tolerance the worker allows; the summary below is then built from
            // this same container.
            _camWorker.EnableAllPossibleTolerances(toleranceContainer);

            // Print some statistics...
            VALRETIA.SETool.CamModeler.View.ToleranceSummary toleranceSummary = new VALRETIA.SETool.CamModeler.View.ToleranceSummary(_programOptions.ModelConfig, toleranceContainer);

            _msg.Show("Total dimensions          = " + toleranceContainer.Count.ToString());
            _msg.Show("Changing Dimension        = " + toleranceSummary.DimsPossibleCount.ToString());
            _msg.Show("Dimensions with tolerance = " + toleranceSummary.DimsWithToleranceCount.ToString());
            _msg.Show("Dimensions with class     = " + toleranceSummary.DimsWithClassCount.ToString());
            _msg.Show("Dimensions with formula   = " + toleranceSummary.DimsDrivingWithFormulaCount.ToString());

            // Lists the current value and the calculated value for each CAM-usable view, and skips
            // views that are not usable.
            if (_msg.VerboseMode)
            {
                foreach (ToleranceView tv in toleranceContainer.Values)
                {
                    if (tv.IsCamUsable)
                    {
                        _msg.Show("Change " + tv.Name + " from " + tv.Value + " to " + tv.CalculatedValue);
                    }
                }
            }

            //-------------------
            // Set Dimensions selection mode to "UserDefined"
            if ((_camWorker.IsCAMModel) || (toleranceSummary.CamDimensionsFound) || (toleranceSummary.CamSavedDimensionsFound))
            {
                // When the part is already a CAM model, or CAM dimensions were found or saved
                // earlier, dimension selection switches to user-defined before the model is
                // prepared.
                _programOptions.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
            }

            //-------------------
            // Create model
            if (_camWorker.PrepareCAMFile())
            {
                // Do work
                if (!_camWorker.GenerateCAMModel())
                {
                    // Generation runs only after a successful prepare, but FinishCAMFile below is
                    // called in every case.
                    _msg.Show("Create CAM failed.");
                }
            }

            // Save model
            if (!_camWorker.FinishCAMFile())
            {
                _msg.Show("Finish CAM file failed.");
            }

            _msg.Show("End model generator.");

            return stateOk;
        }



        /// <summary>
        /// ModelConfig is first copied from the global options, then given localized arrays and
        /// new-file mode. The output type defaults to par and takes the command-line value only if
        /// the case-sensitive Enum.TryParse accepts it, so an unknown name keeps par. A part that
        /// is a part-copy model switches to generating from the copy and turns on synchronous
        /// dimension processing.
        /// </summary>
        private void SetupOptions(MyProgramOptions pOptions, PartDocument partDoc, string outType, NLS toolNLS)
        {
            // Global options needed for Output Model Type
            pOptions.ModelConfig.InitFromGlobal(pOptions.GlobalConfig);

            pOptions.ModelConfig.InitLocalizedArrays(toolNLS);
            pOptions.ModelConfig.GenerateMode = CamWorker.EModelGenerateMode.GenerateNewModelFile;

            //--------------------------------
            // Set File type - from Command line Args
            pOptions.ModelConfig.OutFileType = ToolOptionValues.EFileType.par;
            ToolOptionValues.EFileType uiFileType;
            if(System.Enum.TryParse(outType,out uiFileType))
                pOptions.ModelConfig.OutFileType = uiFileType;

            // Process Synchronous Dimensions controlled in futher steps
            if (CamWorker.IsPartCopyModel(partDoc))
            {
                pOptions.ModelConfig.GenerateMode = CamWorker.EModelGenerateMode.GenerateFromPartCopy;  // Geometric copy file

                pOptions.ModelConfig.ProcessSynchDimensions = true;
            }

        }

        /// <summary>
        /// Builds the worker fluently on the open part and adds the three tolerance readers in this
        /// order, all sharing the same ModelConfig.
        /// </summary>
        internal CamWorker SetupModelWorker(string programName, MyProgramOptions pOptions, VALRETIA.Framework.Text.NLS toolNLS, SolidEdgePart_VALRETIA.PartDocument partDoc, VALRETIA.SETool.Common.Messages _msg, bool verbose)
        {
            _msg.Show("Setup model generator.");

            // setup CamWorker tolerance readers
            return new CamWorker(pOptions, toolNLS, _msg)
                                .WithDocument(partDoc)
                                .AddToleranceReader(new PartDimToleranceReader(pOptions.ModelConfig))
                                .AddToleranceReader(new PartHoleDimToleranceReader(pOptions.ModelConfig))
                                .AddToleranceReader(new PartHoleToleranceReader(pOptions.ModelConfig));
        }


        /// <summary>
        /// Returns null if opening throws or if the opened document is not a part document. The
        /// exception is discarded, and the constructor reports the failure.
        /// </summary>
        private SolidEdgePart_VALRETIA.PartDocument OpenPartFile(SolidEdgeFramework_VALRETIA.Application seApp, string fileName)
        {
            PartDocument partDoc = null;
            try
            {
                partDoc = seApp.Documents.Open(fileName) as SolidEdgePart_VALRETIA.PartDocument;
            }
            catch
            { }

            return partDoc;
        }

    }
}
