/*
 * Reads a part document's dimensions into a dictionary keyed by each dimension's system name, with
 * an SEComputedDimTolInfo as each value, and keeps summary counts and flags about them.
 * ReadPartDims must run first. It queries the variable table, adds each dimension, then adds hole
 * dimensions when ProcessHoles is set, and finishes with UpdateDimInfos and CalculateSummary.
 * SetFilter, ChangeToCalcType and FindIfDifferentCalcTypesExist then act on the stored entries,
 * changing selection and calculation type through the ModelOptions object shared with the caller.
 * Progress goes out through two events: InitProgressEvent fires once after ProgressSteps is set,
 * then NextProgressStepEvent fires once per queried variable.
 */
using System.Windows.Forms;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Basic;
using VALRETIA.SolidEdge.VariableTable;
using VALRETIA.ToolsBase;
using SolidEdgeConstants_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using log4net;
using System.Reflection;
using System;

namespace VALRETIA.SETool.CamModeler
{
    using ListSE = System.Collections.Generic.List<SEComputedDimTolInfo>;

    internal class DimDictionay : System.Collections.Generic.Dictionary<string, SEComputedDimTolInfo>
    {
        /// <summary>
        /// Assigned only at the start of ReadPartDims, which is the only member that logs.
        /// </summary>
        private ILog Logger;

        /// <summary>
        /// Handlers get no arguments; a listener reads ProgressSteps from the dictionary to size
        /// its display.
        /// </summary>
        public delegate void ProgressEvent();
        public event ProgressEvent InitProgressEvent;
        public event ProgressEvent NextProgressStepEvent;

        protected virtual void OnRaiseProgressInit()
        {
            // Copying the handler to a local means that if the last subscriber detaches between
            // the null check and the call, the call still has a handler to invoke.
            ProgressEvent handler = InitProgressEvent;
            if (handler != null)
            {
                handler();
            }
        }
        protected virtual void OnRaiseProgressNext()
        {
            ProgressEvent handler = NextProgressStepEvent;
            if (handler != null)
            {
                handler();
            }
        }

        internal ToolPrivateOptions PrivOptions { get; private set; }
        internal ModelOptions ModelOptions { get; private set; }

        /// <summary>
        /// Sums the CAM-enabled entries with a class and the CAM-enabled entries with a tolerance,
        /// so an entry with both counts twice. Example: 5 with class (2 not CAM-enabled) and 4 with
        /// tolerance (1 not CAM-enabled) gives 5-2+4-1 = 6. The setter discards any value.
        /// </summary>
        internal int DimsPossibleCount
        {
            get { return DimsWithClassCount - DimsNotDrivingWithClassCount + DimsWithToleranceCount - DimsNotDrivingWithToleranceCount; }
            private set { }
        }

        internal int DimsWithToleranceCount { get; private set; }
        internal int DimsNotDrivingWithToleranceCount { get; private set; }
        internal int DimsWithClassCount { get; private set; }
        internal int DimsNotDrivingWithClassCount { get; private set; }
        /// <summary>
        /// Counts the hole list from the last ReadPartDims run, or the empty list made in the
        /// constructor if holes were never read.
        /// </summary>
        internal int HoleDimCount
        {
            get
            {
                return HoleDimList.Count;
            }
        }
        internal int DimsDrivingWithFormulaCount { get; private set; }
        internal int DimsCountWithError { get; private set; }

        internal bool IsCAMModel { get; private set; }
        internal bool HasDimensionWithCAMAttributes { get; private set; }
        internal bool DimensionErrorsFound { get; private set; }
        internal bool CamSavedDimensionsFound { get; private set; }
        internal bool CamDimensionsFound { get; private set; }

        private int _ProgressSteps;
        internal int ProgressSteps
        {
            get
            {
                return _ProgressSteps;
            }
            private set
            {
                _ProgressSteps = value;
            }
        }
        /// <summary>
        /// Starts from ModelOptions.ProcessSynchDimensions and must be set before ReadPartDims to
        /// change which variable types the query returns.
        /// </summary>
        internal bool ProcessSynchronous { get; set; }
        internal bool ProcessHoles { get; set; }

        private ListSE HoleDimList;

        /// <summary>
        /// Both option objects are kept by reference, so the DimensionSelectOption writes in
        /// SetFilter and CalculateSummary reach the caller's ModelOptions.
        /// </summary>
        public DimDictionay(ToolPrivateOptions privateOptions, ModelOptions modelOptions)
        {
            this.PrivOptions = privateOptions;
            this.ModelOptions = modelOptions;
            this.IsCAMModel = false;
            this.HasDimensionWithCAMAttributes = false;
            this.ProcessSynchronous = this.ModelOptions.ProcessSynchDimensions;
            this.ProcessHoles = true;
            this.HoleDimList = new ListSE();
        }

        /// <summary>
        /// Fills the dictionary from PartDoc and recomputes the summary. Any exception that escapes
        /// the per-dimension handling sets DimensionErrorsFound and skips UpdateDimInfos and
        /// CalculateSummary, but the entries added before the failure stay in the dictionary.
        /// </summary>
        internal void ReadPartDims(PartDocument PartDoc, bool isCam)
        {
            this.Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            Variables PartVars = null;
            VariableList QueryList = null;
            string classesPath = "";
            this.IsCAMModel = isCam;

            try
            {
                // A failure here, including a null parameter value whose ToString throws, is
                // swallowed and classesPath keeps its initial value.
                try
                {   // retrieve classes file (needed to retrieve dimension class name)
                    object value = null;
                    PartDoc.Application.GetGlobalParameter(ApplicationGlobalConstants.seGlobalParameterClassesFile, ref value);
                    classesPath = value.ToString();
                }
                catch
                { }

                // Query the variable table for Dimensions
                PartVars = (Variables)PartDoc.Variables;

                // In synchronous mode the query covers driven dimensions too, not only driving
                // ones.
                if (this.ProcessSynchronous)
                {   // query driving and driven dimensions
                    QueryList = (VariableList)PartVars.Query("*", null, VariableVarType.seVariableTypeDim, false);
                }
                else
                {   // query only driving dimensions
                    QueryList = (VariableList)PartVars.Query("*", null, VariableVarType.seVariableTypeDriving, false);
                }

                // On an empty query no progress events fire and the static SEDimToleranceInfo and
                // SEDimInfo settings are left as they were.
                if (QueryList.Count > 0)
                {
                    this._ProgressSteps = QueryList.Count;
                    OnRaiseProgressInit();

                    // retrieve dimension objects from query, and read their CAM Values
                    SEComputedDimTolInfo newInfo;

                    // initialize default for system dimension names
                    SEDimToleranceInfo.SEClassesFile = classesPath;
                    // These are static settings and apply to every later SEDimToleranceInfo and
                    // SEDimInfo, not only to this dictionary.
                    SEDimToleranceInfo.ProcessUnitTolerances = true;
                    SEDimInfo.ShowTrailingZeros = true;

                    Dimension dim;
                    // The variable list is indexed from 1, so the loop runs from 1 through Count.
                    for (int i = 1; i <= QueryList.Count; i++)
                    {
                        // Each variable has its own try block, so a failing dimension is skipped
                        // and the loop continues. This includes Add throwing on a system name that
                        // is already a key.
                        try
                        {
                            // Raised before the item is examined, so exactly Count steps fire even
                            // when items are skipped or are not dimensions.
                            OnRaiseProgressNext();
                            // The cast with as gives null for a variable that is not a Dimension,
                            // and such items are skipped.
                            dim = QueryList.Item(i) as Dimension;
                            if (dim != null)
                            {
                                newInfo = new SEComputedDimTolInfo(dim, this.ModelOptions);
                                Logger.DebugFormat("Dim {0}, Error={1}, CAM usable={2}", newInfo.DimInfo, newInfo.DimInfo.TolErrorMessage, newInfo.GetUsableForCAM(this.ModelOptions.DimensionSelectOption));
                                this.Add(newInfo.DimInfo.SystemName, newInfo);
                                ToolBaseFunctions.ReleaseCOM(dim);
                            }
                        }
                        catch
                        { }
                    }
                }

                if (this.ProcessHoles)
                {
                    // Hole dimensions are added after the queried ones. Here a duplicate system
                    // name makes Add throw outside any inner catch, so control falls to the outer
                    // handler and the summary is not calculated.
                    this.HoleDimList = PartHoles.GetHoleDimensions(this, PartDoc, this.ModelOptions.DefaultCalculationType, this.ModelOptions);
                    foreach (var holeDimInfo in this.HoleDimList)
                    {
                        this.Add(holeDimInfo.DimInfo.SystemName, holeDimInfo);
                    }
                }

                // update CAM options and calculate summary information
                UpdateDimInfos();

                CalculateSummary();
            }
            catch (Exception)
            {
                this.DimensionErrorsFound = true;
            }

            // Runs whether or not the outer block failed. QueryList and PartVars can still be null
            // if the failure came before they were assigned, and PartDoc is handed to ReleaseCOM
            // as well.
            ToolBaseFunctions.ReleaseCOM(QueryList);
            ToolBaseFunctions.ReleaseCOM(PartVars);
            ToolBaseFunctions.ReleaseCOM(PartDoc);
        }

        /// <summary>
        /// Applies one calculation type to every selected, CAM-enabled entry and noCalc to all
        /// other entries. This overwrites per-entry choices, then refreshes each entry's display
        /// values.
        /// </summary>
        internal void ChangeToCalcType(ToolOptionValues.ETypeOfCalculation calcType)
        {
            ToolOptionValues.ETypeOfCalculation defCalcType;
            foreach (var dictItem in this.Values)
            {
                defCalcType = ToolOptionValues.ETypeOfCalculation.noCalc;
                if (dictItem.IsCAMEnabled && dictItem.IsSelected)
                {
                    defCalcType = calcType;
                }
                dictItem.UpdateCamAction(defCalcType, this.ModelOptions);
                dictItem.UpdateDisplayValues(this.PrivOptions, this.IsCAMModel);
            }
        }

        /// <summary>
        /// Takes the calculation option of the first selected, CAM-enabled entry and returns true
        /// at the first such entry that differs from it. Example: options A, A, B give true at the
        /// third entry. With no qualifying entries, or all equal, it returns false.
        /// </summary>
        internal bool FindIfDifferentCalcTypesExist()
        {
            bool firstItemFound = false;
            ToolOptionValues.ETypeOfCalculation calcType = ToolOptionValues.ETypeOfCalculation.noCalc;

            foreach (var dictItem in this.Values)
            {
                if (dictItem.IsCAMEnabled && dictItem.IsSelected)
                {
                    if (!firstItemFound)
                    {
                        firstItemFound = true;
                        calcType = dictItem.DimCamAction.CalculationOption;
                    }
                    if (dictItem.DimCamAction.CalculationOption != calcType)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Stores the option in the shared ModelOptions, then reselects each entry.
        /// </summary>
        internal void SetFilter(ToolOptionValues.EDimSelectOption dimToleranceSelectOption)
        {
            this.ModelOptions.DimensionSelectOption = dimToleranceSelectOption;
            // set filter and update list of selected dimensions
            foreach (var dictItem in this.Values)
            {
                if (dimToleranceSelectOption != ToolOptionValues.EDimSelectOption.UserDefined)
                {
                    // For the predefined filters, selection is whatever the entry reports as
                    // usable for that option.
                    dictItem.IsSelected = dictItem.GetUsableForCAM(dimToleranceSelectOption);
                }
                else
                {
                    // for user defined filter always include all items with CAM attributes
                    dictItem.IsSelected = dictItem.HasCamAttribute;
                }

                // if True, then dimension is classified as usable with respect to filter
                if (dictItem.IsSelected)
                {
                    // A selected entry that already has a calculation type keeps it; only one at
                    // noCalc receives the model's default type.
                    if (dictItem.DimCamAction.CalculationOption == ToolOptionValues.ETypeOfCalculation.noCalc)
                    {
                        dictItem.UpdateCamAction(this.ModelOptions.DefaultCalculationType, this.ModelOptions);
                    }
                }
                else
                {
                    // Deselected entries are forced to noCalc, so a later ChangeToCalcType or
                    // summary treats them as inactive.
                    dictItem.UpdateCamAction(ToolOptionValues.ETypeOfCalculation.noCalc, this.ModelOptions);
                }
            }
        }

        /// <summary>
        /// Re-applies each entry's own current calculation option so that its CAM action and
        /// display values match the current options.
        /// </summary>
        internal void UpdateDimInfos()
        {
            foreach (var dictItem in this.Values)
            {
                if (dictItem.HasCamAttribute)
                {
                    // This flag is only ever set to true, never reset, so it stays set across
                    // repeated calls.
                    HasDimensionWithCAMAttributes = true;
                }
                dictItem.UpdateCamAction(dictItem.DimCamAction.CalculationOption, this.ModelOptions);
                dictItem.UpdateDisplayValues(this.PrivOptions, this.IsCAMModel);
            }
        }

        /// <summary>
        /// Clears all counters and flags, then recounts from the stored entries.
        /// </summary>
        private void CalculateSummary()
        {
            DimensionErrorsFound = false;
            DimsCountWithError = 0;
            DimsWithClassCount = 0;
            DimsNotDrivingWithClassCount = 0;
            DimsDrivingWithFormulaCount = 0;
            DimsWithToleranceCount = 0;
            DimsNotDrivingWithToleranceCount = 0;
            CamSavedDimensionsFound = false;
            CamDimensionsFound = false;

            foreach (var dictItem in this.Values)
            {   // count dimensions that are usable
                // An entry with any error counts only toward the error total and is left out of
                // the class, tolerance and formula counts.
                if (dictItem.DimInfo.TolError || dictItem.DimInfo.DimError || dictItem.HasError)
                {
                    DimsCountWithError++;
                    DimensionErrorsFound = true;
                }
                else
                {
                    if (dictItem.DimInfo.HasClass)
                    {
                        DimsWithClassCount++;
                        if (!dictItem.IsCAMEnabled)
                        {
                            DimsNotDrivingWithClassCount++;
                        }
                    }
                    if (dictItem.DimInfo.HasTolerance)
                    {
                        DimsWithToleranceCount++;
                        if (!dictItem.IsCAMEnabled)
                        {
                            DimsNotDrivingWithToleranceCount++;
                        }
                    }
                    if (dictItem.DimInfo.IsDriving && dictItem.HasFormula)
                    {
                        DimsDrivingWithFormulaCount++;
                    }
                }
                // CAM attributes are checked for every entry, errors included. A stored nominal
                // value marks a CAM-saved dimension; without one the entry counts as a plain CAM
                // dimension.
                if (dictItem.HasCamAttribute)
                {
                    if (dictItem.DimCamAction.DimensionHasNominalValue)
                    {
                        CamSavedDimensionsFound = true;
                    }
                    else
                    {
                        CamDimensionsFound = true;
                    }
                }
            }

            // A CAM model, or any entry carrying CAM attributes, switches the shared filter option
            // to UserDefined.
            if (this.IsCAMModel || this.CamDimensionsFound || this.CamSavedDimensionsFound)
            {
                this.ModelOptions.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
            }
        }

    }

}
