/*
 * Runs the CAM workflow for one Solid Edge part or assembly. WithDocument binds the document and
 * reads its stored CAM-model attributes. The registered tolerance readers then fill one shared
 * dictionary keyed by system name, and ReadTolerances numbers the usable entries. Views built from
 * that dictionary drive selection, and ChangeValues walks the entries in ascending order number to
 * write CAM or nominal values. The file-producing modes need PrepareCAMFile before
 * GenerateCAMModel, because it sets the removal and PMI flags that generation reads, and
 * FinishCAMFile afterwards. In-place work uses SetCamValues and SetNominalValues on the current
 * document instead.
 */
using VALRETIA.Framework.Text;
using VALRETIA.SETool.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace VALRETIA.SETool.CamModeler.CAM
{
    /// <summary>
    /// All functionality for preparing a "CAM" model
    /// </summary>
    /// <remarks>
    /// - Getting all CAM relevant tolerances, see also: <see cref="IToleranceReader"/>
    /// - Generate a viewable list of tolerances and an "active" list of all restorable tolerances
    /// - Modify the tolerance values (visually and effectively)
    /// - Restore all modified tolerance values (visually and effectively)
    /// - Store all parameters to make an update possible (<see cref="SaveCalculateInfos"/>)
    /// - Clear all stored parameters (<see cref="ClearCalculateInfos"/>)
    /// - Generate a real CAM model file ("make a copy")
    /// - Set and delete CAM model information in Custom Properties
    /// </remarks>
    [Guid("898F031B-AE4E-4994-8311-F092569B1BA3")]
    internal class CamWorker
    {
        #region Internal or Private Types

        public enum EToleranceType
        {
            Unknown = -1,
            LinDim = 0,
            DiamDim = 1,
            RadialDim = 2,
            CoordDim = 3,
            FeatureDim = 4,
            AngleDim = 5,
            HoleDim = 6,
            HoleTolerance = 7,
        }

        internal enum EModelGenerateMode
        {
            GenerateUndefined,
            GenerateNewModelFile,
            GenerateInPlace,
            GenerateFromPartCopy
        }

        internal enum ECalcSummaryMethod
        {
            maximum = 0,
            mean,
            minimum,
            mixed
        }

        #endregion


        private readonly log4net.ILog _logger;
        private readonly MyProgramOptions _opts;
        private readonly NLS _toolNls;
        private readonly Messages _userMessages;

        private CamFileHandler _camFileGenerator;
        /// <summary>
        /// Static, so every instance and the static GetDimByName share it; the latest WithDocument
        /// call on any instance decides which document it holds.
        /// </summary>
        private static SolidEdgeFramework_VALRETIA.SolidEdgeDocument _currentDocument;
        private SolidEdgePart_VALRETIA.PartDocument _sePartDoc;
        private SolidEdgeAssembly_VALRETIA.AssemblyDocument _seAssemblyDoc;
        /// <summary>
        /// Readers run in the order they were added, and each receives the dictionary filled by the
        /// ones before it.
        /// </summary>
        private readonly List<IToleranceReader> _tolReaders;
        /// <summary>
        /// Keyed by each tolerance's SystemName and replaced by the value each reader returns.
        /// </summary>
        private Dictionary<string, ITolerance> _allToleranceInfos;
        /// <summary>
        /// These three flags are set by PrepareCAMFile and read by GenerateCAMModel, so they carry
        /// state between those two calls.
        /// </summary>
        private bool _removeTolerances;
        private bool _removeFormulas;
        private bool _forcePMIDriving;
        private DateTime _camModelGenerateUTCDate;
        /// <summary>
        /// Forwards to the file options through CamFileOptions, so it throws a
        /// NullReferenceException while no CamFileHandler exists.
        /// </summary>
        internal ECalcSummaryMethod CalculateSummaryMethod { get => CamFileOptions.CalculationSummary; set => CamFileOptions.CalculationSummary = value; }
        public int UsableTolerancesCount { get; private set; }
        public bool ToleranceErrorsFound { get; private set; }
        public bool IsCAMModel { get; private set; }
        internal DateTime CamModelGenerateUTCDate => _camModelGenerateUTCDate;
        public EModelGenerateMode CAMGenerateMode => _opts.ModelConfig.GenerateMode;

        public CamFileInfo CamFileOptions => _camFileGenerator?.FileInfos;

        /// <summary>
        /// The private constructor runs first through this(), creating the empty collections and
        /// setting the generator to null; only then is the CamFileHandler created here.
        /// </summary>
        public CamWorker(MyProgramOptions opts, NLS toolNls, Messages userMessages)
            : this()
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            _opts = opts;
            _toolNls = toolNls;
            _userMessages = userMessages;
            _camFileGenerator = new CamFileHandler(_opts.ModelConfig, toolNls, _userMessages);
        }

        private CamWorker()
        {
            _allToleranceInfos = new Dictionary<string, ITolerance>();
            _tolReaders = new List<IToleranceReader>();
            _camFileGenerator = null;
        }

        /// <summary>
        /// Indicate the current part document that is dealt as part model
        /// </summary>
        /// <param name="sePartDoc">Current part</param>
        /// <returns><see cref="CamWorker"/> instance to use chained calls</returns>
        internal CamWorker WithDocument(SolidEdgePart_VALRETIA.PartDocument sePartDoc)
        {
            // A null document returns null rather than this, so a chained call after it fails.
            if (sePartDoc is null)
                return null;
            _sePartDoc = sePartDoc;
            _currentDocument = (SolidEdgeFramework_VALRETIA.SolidEdgeDocument)sePartDoc;
            var fullName = sePartDoc.FullName;
            _logger.Info($"CAM Model for {fullName}");
            //------
            _camFileGenerator.FileInfos.SetFileName(fullName);
            // Reads whether the document is already marked as a CAM model and, through the out
            // parameter, when that model was generated.
            IsCAMModel = CamAttributesModel.GetCAMModelAttributes(_sePartDoc, _opts.ModelConfig, out _camModelGenerateUTCDate);
            return this;
        }
        /// <summary>
        /// Indicate the current assembly document that is dealt as part model
        /// </summary>
        /// <param name="seAsmDoc">Current assembly</param>
        /// <returns><see cref="CamWorker"/> instance to use chained calls</returns>
        internal CamWorker WithDocument(SolidEdgeAssembly_VALRETIA.AssemblyDocument seAsmDoc)
        {
            if (seAsmDoc is null)
                return null;
            _seAssemblyDoc = seAsmDoc;
            _currentDocument = (SolidEdgeFramework_VALRETIA.SolidEdgeDocument)seAsmDoc;
            var fullName = seAsmDoc.FullName;
            _logger.Info($"CAM Model for {fullName}");
            //------
            _camFileGenerator.FileInfos.SetFileName(fullName);
            IsCAMModel = CamAttributesModel.GetCAMModelAttributes(_seAssemblyDoc, _opts.ModelConfig, out _camModelGenerateUTCDate);
            return this;
        }

        internal CamWorker AddToleranceReader(IToleranceReader toleranceReader)
        {
            _tolReaders.Add(toleranceReader);
            return this;
        }

        internal void ReadTolerances(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDocument)
        {
            foreach (var tol in _tolReaders)
            {
                // Each reader gets and returns the accumulated dictionary, so later readers can
                // see and replace entries that earlier ones added.
                _allToleranceInfos = tol.ReadTolerances(_allToleranceInfos, seDocument, _userMessages);
                _logger.Info($"{tol.GetType()} found {tol.Tolerances.Count} tolerance dims.");
            }
            //---finish
            int orderNr = 0;
            // New numbers continue after the highest number already present, so stored orders are
            // kept. Example: a stored maximum of 3 and two new usable tolerances without a CAM
            // attribute give those two 4 and 5.
            orderNr = ToleranceQuery.GetMaxOrderNumber(_allToleranceInfos);
            foreach (var dim in _allToleranceInfos.Values)
            {
                // Tolerances that already carry a CAM attribute keep their stored calculation type
                // and order; only the others get the configured default.
                if (dim.CamAction.IsCamUsable && !dim.CamAction.HasCamAttribute)
                {
                    dim.CamAction.CalculationType = _opts.ModelConfig.DefaultCalculationType;
                    orderNr += 1;
                    dim.CamAction.OrderNumber = orderNr;
                }
            }
            // Both results are computed after numbering, over the entries of every reader.
            ToleranceErrorsFound = ToleranceQuery.GetErrorCount(_allToleranceInfos) > 0;
            UsableTolerancesCount = ToleranceQuery.GetCamUsableCount(_allToleranceInfos);
        }

        /// <summary>
        /// Generate a list of view objects from all valid elements
        /// </summary>
        /// <returns>List of viewable tolerance objects</returns>
        internal Dictionary<string, ToleranceView> GenerateToleranceViews()
        {
            // Localization is static for ToleranceView, so it is set before any view is built.
            ToleranceView.InitLocalization(_toolNls);
            var tolViews = new Dictionary<string, ToleranceView>();
            foreach (var tol in _allToleranceInfos.Values)
            {
                ToleranceView tolView = new ToleranceView(tol, CAMGenerateMode, IsCAMModel, _opts.PrivateConfig, _opts.ModelConfig.DimensionSelectOption);
                // A duplicate view key makes Add throw.
                tolViews.Add(tolView.Key, tolView);
            }
            return tolViews;
        }

        internal void EnableAllPossibleTolerances(Dictionary<string, ToleranceView> tolViews)
        {
            foreach (ToleranceView tolView in tolViews.Values)
            {
                // Every view is first reset, so a view that fails the filter or has an error ends
                // up unselected even if it was selected before. Example: A (passes, no error), B
                // (passes, has error) and C (fails) end as A selected and B and C unselected.
                tolView.EvaluateFilter(_opts.ModelConfig.DimensionSelectOption);
                tolView.IsSelected = false;
                if (tolView.PassedTheFilter && !tolView.HasError)
                {
                    tolView.IsSelected = true;
                }
            }
        }

        internal void DisableAllTolerances(Dictionary<string, ToleranceView> tolViews)
        {
            foreach (ToleranceView tolView in tolViews.Values)
            {
                tolView.IsSelected = false;
            }
        }

        /// <summary>
        /// Change the calculate method for all tolerances that are usable 
        /// </summary>
        /// <param name="newCalculationType">New method to use</param>
        internal void ChangeTolerancesCalcType(ToolOptionValues.ETypeOfCalculation newCalculationType)
        {
            foreach (ITolerance allTolerance in _allToleranceInfos.Values)
            {
                // Same rule as in ReadTolerances: tolerances with a stored CAM attribute keep
                // their own calculation type.
                if (allTolerance.CamAction.IsCamUsable && !allTolerance.CamAction.HasCamAttribute)
                {
                    allTolerance.CamAction.CalculationType = newCalculationType;
                }
            }
        }

        internal void UpdateAllCamActions()
        {
            foreach (ITolerance tol in _allToleranceInfos.Values)
            {
                // Recomputes every action from the current model options, whether it is usable or
                // not.
                tol.CamAction.UpdateValues(_opts.ModelConfig);
            }
        }

        internal bool PrepareCAMFile()
        {
            bool result = false;
            // Only the file-producing modes remove tolerances, and formulas are removed only when
            // at least one driving tolerance has a formula; GenerateInPlace leaves both flags as
            // they are.
            if (_opts.ModelConfig.GenerateMode == EModelGenerateMode.GenerateNewModelFile ||
                _opts.ModelConfig.GenerateMode == EModelGenerateMode.GenerateFromPartCopy)
            {
                _removeTolerances = true;
                _removeFormulas = ToleranceQuery.GetDrivingWithFormulaCount(_allToleranceInfos) > 0;
            }
            if (_camFileGenerator == null)
                _camFileGenerator = new CamFileHandler(_opts.ModelConfig, _toolNls, _userMessages);
            // For a part, the out parameter reports whether PMI dimensions must be forced to
            // driving, and GenerateCAMModel passes this on. If both document fields are set, the
            // assembly result overwrites the part result.
            if (_sePartDoc != null)
                result = _camFileGenerator.CreateCAMFile(_sePartDoc, out _forcePMIDriving);
            if (_seAssemblyDoc != null)
                result = _camFileGenerator.CreateCAMFile(_seAssemblyDoc);
            return result;
        }

        internal bool FinishCAMFile()
        {
            // With no generator there is nothing to close, and that counts as success.
            if (_camFileGenerator == null)
                return true;
            // Only the part document is passed, so for an assembly this receives null.
            var result = _camFileGenerator.CloseCAMFile(_sePartDoc);
            if (!result)
                _userMessages.Show("FailedFinishFile", Messages.ESeverity.Error);
            return result;
        }

        internal bool GenerateCAMModel()
        {
            bool result = false;
            _logger.InfoFormat("Set CAM values (mode = {0})", _opts.ModelConfig.GenerateMode);
            if (_sePartDoc != null)
            {
                // Values are changed in the generated CAM document, not in the source, using the
                // flags from PrepareCAMFile; the model attributes are written only if every change
                // succeeded.
                result = ChangeValues(_camFileGenerator.CamDocument, true, _removeFormulas, _removeTolerances, _forcePMIDriving);
                if (result)
                {
                    CamAttributesModel.SetCAMModelAttributes(_camFileGenerator.CamDocument as SolidEdgePart_VALRETIA.PartDocument,
                        true, _opts.ModelConfig);
                }
            }

            // Assemblies are not modelled here: the result is set to false, so the failure message
            // is shown.
            if (_seAssemblyDoc != null)
            {
                result = false;
            }

            if (!result)
                _userMessages.Show("FailedGenerate", Messages.ESeverity.Error);
            return result;
        }

        internal bool SetCamValues()
        {
            _logger.InfoFormat("Set CAM values (mode = {0})", _opts.ModelConfig.GenerateMode);
            // Changes the current document in place without removing formulas or tolerances, and
            // marks it as a CAM model only if every change succeeded.
            bool result = ChangeValues(_currentDocument, true, false, false, false);
            if (result)
            {
                IsCAMModel = true;
                SetCAMModelAttributes(IsCAMModel, _opts.ModelConfig);
            }
            return result;
        }

        internal bool SetNominalValues()
        {
            _logger.InfoFormat("Restore nominal values (mode = {0})", _opts.ModelConfig.GenerateMode);
            // Restores nominal values in place and removes the CAM marking only if every change
            // succeeded.
            bool result = ChangeValues(_currentDocument, false, false, false, false);
            if (result)
            {
                IsCAMModel = false;
                DeleteCAMModelAttributes();
            }
            return result;
        }

        /// <summary>
        /// Stores or clears the per-tolerance CAM infos in the current document so that a later run
        /// can rebuild them. A failure does not stop the loop; it only makes the result false.
        /// </summary>
        internal bool SaveCalculateInfos()
        {
            var result = true;
            foreach (ITolerance tol in _allToleranceInfos.Values)
            {
                // Tolerances that are not usable are left alone, and usable but disabled ones have
                // their stored infos removed.
                if (tol.CamAction.IsCamUsable)
                {
                    if (tol.CamAction.Enabled)
                    {
                        if (!tol.CamAction.SetCamInfos(_currentDocument))
                            result = false;
                    }
                    else
                    {
                        if (!tol.CamAction.ClearCamInfos(_currentDocument))
                            result = false;
                    }
                }
            }
            return result;
        }
        internal bool ClearCalculateInfos()
        {
            var result = true;
            foreach (ITolerance tol in _allToleranceInfos.Values)
            {
                if (tol.CamAction.IsCamUsable)
                {
                    if (!tol.CamAction.ClearCamInfos(_currentDocument))
                        result = false;
                }
            }
            return result;
        }
        private void SetCAMModelAttributes(bool isCAM, ModelOptions modelConfig)
        {
            IsCAMModel = isCAM;
            // Writes to both document fields, so whichever WithDocument overload was used decides
            // which document is marked.
            CamAttributesModel.SetCAMModelAttributes(_sePartDoc, IsCAMModel, modelConfig);
            CamAttributesModel.SetCAMModelAttributes(_seAssemblyDoc, IsCAMModel, modelConfig);
        }
        private void DeleteCAMModelAttributes()
        {
            CamAttributesModel.ClearCAMModelAttributes(_sePartDoc);
            CamAttributesModel.ClearCAMModelAttributes(_seAssemblyDoc);
        }

        /// <summary>
        /// Returns true only for an ordered part whose edgebar holds exactly four features, with
        /// the fourth a CopiedPart in ordered mode. Any exception, including the one raised when
        /// doc is not a part and partDoc is null, is swallowed and yields false.
        /// </summary>
        internal static bool IsPartCopyModel(object doc)
        {
            var result = false;
            try
            {
                SolidEdgePart_VALRETIA.PartDocument partDoc = doc as SolidEdgePart_VALRETIA.PartDocument;
                if (partDoc.ModelingMode == SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeOrdered)
                {
                    if (partDoc.DesignEdgebarFeatures.Count == 4)  // for a part copy there must be 4 features!
                    {
                        // Edgebar items are 1-based, so Item(4) is the last of the four features.
                        SolidEdgePart_VALRETIA.CopiedPart firstFeat = partDoc.DesignEdgebarFeatures.Item(4) as SolidEdgePart_VALRETIA.CopiedPart;
                        if (firstFeat != null)
                        {
                            if (firstFeat.ModelingModeType == SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeOrdered)
                            {
                                result = true;
                            }
                        }
                    }
                }
            }
            catch { }
            return result;
        }

        /// <summary>
        /// Get an ISE dimension object by given dim name (same locale, same as dim.DisplayName)
        /// </summary>
        /// <param name="dimName">name of dim</param>
        /// <returns>dimension object (or null, if dim name was not in current locale)</returns>
        internal static SolidEdgeFrameworkSupport_VALRETIA.Dimension GetDimByName(string dimName)
        {
            SolidEdgeFramework_VALRETIA.Variables seVariables = null;
            SolidEdgeFrameworkSupport_VALRETIA.Dimension seDim = null;
            // Reads the static current document outside the try, so WithDocument must have been
            // called first; a failing translation or a result that is not a Dimension yields null.
            seVariables = (SolidEdgeFramework_VALRETIA.Variables)(_currentDocument.Variables);
            try
            {
                seDim = seVariables.Translate(dimName) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            }
            catch { }
            return seDim;
        }
        /// <summary>
        /// When formulas are to be removed, PrepareCamElement first runs on every tolerance.
        /// Changes are then applied group by group in ascending order number, from 1 up to the
        /// current maximum. A failing group does not stop later groups; it only makes the result
        /// false, and entries with an order number outside that range are not visited.
        /// </summary>
        private bool ChangeValues(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc, bool useCamValue, bool removeFormulas,
                                  bool removeTolerances, bool forcePMIDriving)
        {
            bool result = true;
            _logger.Info("Change values to " + (useCamValue ? "CAM" : "NOMINAL"));
            if (removeFormulas)
            {
                PrepareAllToleranceElements(seDoc);
            }
            var orderNrMax = ToleranceQuery.GetMaxOrderNumber(_allToleranceInfos);
            for (int orderNr = 1; orderNr <= orderNrMax; orderNr++)
            {
                if (!ChangeElementValue(seDoc, orderNr, useCamValue,
                                        removeTolerances, forcePMIDriving))
                    result = false;
            }
            return result;
        }

        private void PrepareAllToleranceElements(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            foreach (ITolerance item in _allToleranceInfos.Values)
            {
                item.CamAction.PrepareCamElement(seDoc);
            }
        }

        private bool ChangeElementValue(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc, int orderNumber, 
            bool useCamValue, bool removeTolerances, bool forcePMIDriving)
        {
            bool result = true;
            foreach (var dim in ToleranceQuery.GetByOrderNumber(_allToleranceInfos, orderNumber))
            {
                // For CAM values, only usable and enabled actions change; for nominal values, only
                // actions whose HasNominalValue is false are changed.
                if ((useCamValue && dim.CamAction.IsCamUsable && dim.CamAction.Enabled) ||
                    (!useCamValue && !dim.CamAction.HasNominalValue))
                {
                    if (!dim.CamAction.ChangeValue(seDoc, useCamValue, removeTolerances, forcePMIDriving))
                        result = false;
                }
            }
            return result;
        }
    }
}
