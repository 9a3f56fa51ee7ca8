/*
 * Builds a CAM variant of an open Solid Edge part. It saves a copy of the active document to a
 * temporary file and opens that copy, hides reference planes, strips tolerances and formulas, and
 * sets each selected dimension to its calculated value. It then tags the model with a
 * "PBUCAMAction" attribute set, saves the copy under a derived name and deletes the temporary
 * file. FillActions must run before CreateCAMModel or ApplyCamDimensions, because SetCamDimensions
 * walks both ModelDimensions and DimActions. The nested CamExportFileHandler owns target path,
 * temp path and output naming. Other entry points restore nominal values or write and clear
 * per-dimension attributes on a given document.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using SolidEdgeConstants_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

using VALRETIA.SolidEdge.Basic;
using VALRETIA.SolidEdge.Model;
using VALRETIA.Common;
using System.Globalization;
using System.Reflection;

namespace VALRETIA.SETool.CamModeler
{
    internal partial class CamModelGenerator
    {
        /// <summary>
        /// Assigned at the start of the entry points (CreateCAMModel, ApplyCamDimensions,
        /// RestoreNominalDimensions and others) because the private helpers they call log through
        /// it; it is null until one of them has run.
        /// </summary>
        private log4net.ILog Logger;
        /// <summary>
        /// Names of the model-level attributes that SetCAMModelAttributes writes and
        /// GetCAMModelAttributes reads back; renaming one means files tagged earlier no longer
        /// yield that value on reading.
        /// </summary>
        internal const string ATTR_IS_CAM_MODEL = "IsCamModel";
        internal const string ATTR_GEN_MODE = "CAMGenerateMode";
        internal const string ATTR_DATE_CAM_MODEL = "CamModelGenerateDate";
        internal const string ATTR_DEF_CALCULATION = "Calculation";
        internal const string ATTR_DIM_FILTER = "DimensionFilter";
        internal const string ATTR_USE_SYNCH = "UseSynchDimensions";

        private Messages Mesg;
        /// <summary>
        /// Set by FillActions. SetCamDimensions iterates every entry here, not only the selected
        /// actions, when it strips tolerances and formulas, so it must be filled first.
        /// </summary>
        private DimDictionay ModelDimensions = null;
        /// <summary>
        /// Filled by FillActions with only the dimensions that are CAM-enabled, selected and marked
        /// for calculation; these are the only ones whose values get changed.
        /// </summary>
        private List<CamDimAction> _DimActions;
        /// <summary>
        /// Recomputed by FillActions: true only when the dictionary reports at least one driving
        /// dimension that has a formula, so formulas are cleared only when that count is above
        /// zero.
        /// </summary>
        private bool RemoveAllFormulas = true;

        /// <summary>
        /// The same instance is handed to CamFileHandler, so GetCAMModelAttributes overwriting its
        /// fields also changes how the handler reads its options.
        /// </summary>
        private ModelOptions ModelConfig;

        /// <summary>
        /// Stored as its integer in the CAMGenerateMode attribute and cast back on reading, so the
        /// numeric values must stay stable for tagged files to round-trip.
        /// </summary>
        internal enum EModelGenerateMode
        {
            GenerateUndefined = 0,
            GenerateNewModelFile = 1,
            GenerateInPlace = 2,
            GenerateFromPartCopy = 3
        }
        /// <summary>
        /// The integer value indexes AutoFileSuffixTexts in Zusatzinfo, so this order must match
        /// the order of that text array.
        /// </summary>
        internal enum ECalcSummaryMethod
        {
            maximum = 0,
            mean = 1,
            minimum = 2,
            mixed = 3
        }

        /// <summary>
        /// The order of handler calls matters: SetPartFile must come before SetTargetPath, because
        /// a non-user-defined target path is taken from the directory of ActivePartFileName.
        /// </summary>
        internal CamModelGenerator(ModelOptions modelConfig, string PartFileName, Messages messages)
        {
            this.Mesg = messages;
            // Replaced before the handler is built, so the handler receives this same non-null
            // instance rather than creating its own.
            if (Mesg == null) { this.Mesg = new Messages(); }
            _DimActions = new List<CamDimAction>();
            this.ModelConfig = modelConfig;
            this.CamFileHandler = new CamExportFileHandler(modelConfig, this.Mesg);
            this.CamFileHandler.SetPartFile(PartFileName);
            this.CamFileHandler.CustSuffix = modelConfig.SuffixText;
            this.CamFileHandler.SetTargetPath(modelConfig.UserDefinedPath, modelConfig.OutFilePath);
            this.CamFileHandler.Comment = modelConfig.Comment;
        }

        /// <summary>
        /// Created once in the constructor. It holds the part file name, target path and naming
        /// options that CreateCAMModel reads.
        /// </summary>
        internal CamExportFileHandler CamFileHandler { get; }
        internal List<CamDimAction> DimActions
        {
            get { return _DimActions; }
        }
        /// <summary>
        /// Set only when GetCAMModelAttributes finds and parses the stored date; otherwise it keeps
        /// its default value.
        /// </summary>
        internal DateTime CamModelGenerateUTCDate { get; private set; }

        // STATICs
        internal static bool IsPartCopyModel(object doc)
        {
            bool res = false;
            try
            {
                PartDocument doc_pardoc = doc as PartDocument;
                if (doc_pardoc.ModelingMode == ModelingModeConstants.seModelingModeOrdered
                    && doc_pardoc.DesignEdgebarFeatures.Count == 4 )
                {
                    CopiedPart doc_copiedpart = doc_pardoc.DesignEdgebarFeatures.Item(4) as CopiedPart;
                    if (doc_copiedpart != null && doc_copiedpart.ModelingModeType == ModelingModeConstants.seModelingModeOrdered)
                    {
                        res = true;
                    }
                }
            }
            catch
            {
            }
            return res;
        }

        // Public OPERATIONS
        internal void ClearActions()
        {
            _DimActions.Clear();
            this.CamFileHandler.SetPartFile("");
        }
        /// <summary>
        /// Example: a dimension that is CAM-enabled and selected but has DoCalculation false is
        /// left out of the actions. It still remains in ModelDimensions, so SetCamDimensions strips
        /// its tolerance without changing its value.
        /// </summary>
        internal void FillActions(DimDictionay DimList)
        {
            this.ModelDimensions = DimList;
            _DimActions.Clear();
            RemoveAllFormulas = DimList.DimsDrivingWithFormulaCount > 0;

            foreach (SEComputedDimTolInfo DimInfo in DimList.Values)
            {
                if (DimInfo.IsCAMEnabled && DimInfo.DimCamAction.DoCalculation && DimInfo.IsSelected)
                {
                    this._DimActions.Add(DimInfo.DimCamAction);
                }
            }
        }

        /// <summary>
        /// Drives the whole export: it checks the target name, copies the active part to a temp
        /// file, applies the CAM actions to the copy, then saves the copy to the target and
        /// reactivates the original. It returns false if there is no target name, the active
        /// document is not a part or is the temp file, the file preparation is declined, or any
        /// later step fails.
        /// </summary>
        internal bool CreateCAMModel(
            SolidEdgeFramework_VALRETIA.Application SEAppl)
        {
                    bool Status = false;
            PartDocument ParDoc = null;
            PartDocument NewParDoc = null;

            // Set here because SaveActiveDocumentAsTempFile, DoActionsInPart and SetCamDimensions
            // all log through this field.
            Logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

            // Empty when no part file name is set or no options are configured; in that case
            // nothing is touched.
            if (CamFileHandler.TargetFileName != String.Empty)
            {
                // An empty output path sends the temp file to the fixed CAM_Temp.par under the
                // application-data folder, so every run reuses the same temp file name.
                string tempFilename = CamFileHandler.BuildTempFileName(CamFileHandler.ActivePartFileName, "");
                try
                {
                    // The cast throws when the active document is not a part, or when there is
                    // none; the empty catch leaves ParDoc null, which leads to the final return
                    // false.
                    ParDoc = (PartDocument)SEAppl.ActiveDocument;
                }
                catch (Exception)
                {
                }
                if (ParDoc != null)
                {
                    // If the open document is the temp file itself, PrepareFiles would try to
                    // delete the file that is currently open, so the user is asked to close it
                    // first.
                    if (ParDoc.FullName == tempFilename)
                    {
                        Mesg.Show("CloseTempFile", Messages.ESeverty.Error, "Messages");
                        return false;
                    }

                    // Deletes a stale temp file and handles overwriting an existing target. If
                    // this returns false, execution falls through to the final return false.
                    if (CamFileHandler.PrepareFiles(tempFilename, true))
                    {
                        // Application alerts are switched off for the automated save, open and
                        // edit; every exit path from this block sets them back on.
                        SEAppl.DisplayAlerts = false;
                        NewParDoc = this.SaveActiveDocumentAsTempFile(SEAppl, ParDoc, tempFilename);

                        Logger.Info("Start generate CAM file.");
                        if (NewParDoc != null)
                        {
                            if (this.DoActionsInPart(NewParDoc))
                            {
                                if (CamFileHandler.SaveCAMPartAndDeleteTmpFile(NewParDoc, tempFilename))
                                {
                                    // Lets the application finish processing the save and close of
                                    // the copy before the original part is activated again.
                                    SEAppl.DoIdle();
                                    NewParDoc = null;
                                    ParDoc.Activate();

                                    ParDoc = null;
                                    SEAppl.DisplayAlerts = true;
                                    Logger.Info("End generate CAM file.");
                                    Status = true;
                                }
                                else
                                {
                                    SEAppl.DoIdle();
                                    Logger.Error("SaveCAMPart failed.");
                                    SEAppl.DisplayAlerts = true;
                                    return false;
                                }
                            }
                            else
                            {
                                Logger.Error("DoActionsInPart failed.");
                                SEAppl.DisplayAlerts = true;
                                return false;
                            }
                        }
                        else
                        {
                            Logger.ErrorFormat("SaveActiveDocumentAsTempFile failed.");
                            SEAppl.DisplayAlerts = true;
                            return false;
                        }
                        // Reached only after the save succeeded, so Status is true here.
                        SEAppl.DisplayAlerts = true;
                        return Status;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Applies the CAM values directly to the given document. Formulas are removed according to
        /// RemoveAllFormulas, tolerances are kept, and dimensions are not forced to driving. It
        /// returns false when there are no actions, even though nothing failed.
        /// </summary>
        internal bool ApplyCamDimensions(PartDocument ParDoc)
        {
            Logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            if (this.DimActions.Count > 0)
            {
                if (this.SetCamDimensions(ParDoc, RemoveAllFormulas, false, true, false))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Writes each attributed dimension back to its nominal value and clears its CAM attribute
        /// and comment, because ClearAttribute is passed as true.
        /// </summary>
        internal bool RestoreNominalDimensions(PartDocument ParDoc, DimDictionay Dims)
        {
            Logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            return this.SetNominalDimensions(ParDoc, Dims, true);
        }

        /// <summary>
        /// Persists the per-dimension selection and calculation choices as dimension attributes,
        /// without changing any values.
        /// </summary>
        internal bool SaveCalculatedDimensionInfos(PartDocument ParDoc, DimDictionay Dims)
        {
            Logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            return (this.SaveDimensionCalculations(ParDoc, Dims));
        }
        /// <summary>
        /// Removes the per-dimension attributes of every dimension that has one; the result of the
        /// helper is not passed on.
        /// </summary>
        internal void ClearCalculatedInfos(PartDocument ParDoc, DimDictionay Dims)
        {
            Logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            this.ClearDimensionCalculations(ParDoc, Dims);
        }
        /// <summary>
        /// Writes six attributes on the first model. Enums are stored as their integers and bools
        /// through ToString ("True" or "False"). The date is written in UTC with the invariant
        /// culture and the "s" pattern (yyyy-MM-ddTHH:mm:ss), so it parses the same way on any
        /// machine.
        /// </summary>
        internal void SetCAMModelAttributes(SolidEdgePart_VALRETIA.PartDocument parDoc, bool isCAM, ModelOptions ModelOptions)
        {
            SEAttributes camattrs = new VALRETIA.SolidEdge.Model.SEAttributes();
            camattrs.AttributeListName = "PBUCAMAction";
            Model docModel = parDoc.Models.Item(1);
            camattrs.SetAttributeByName(docModel, ATTR_IS_CAM_MODEL, isCAM.ToString());
            camattrs.SetAttributeByName(docModel, ATTR_GEN_MODE, ((int)ModelOptions.GenerateMode).ToString());  // Partcopy, ....
            IFormatProvider culture = CultureInfo.InvariantCulture;
            camattrs.SetAttributeByName(docModel, ATTR_DATE_CAM_MODEL, DateTime.UtcNow.ToString("s", culture));
            camattrs.SetAttributeByName(docModel, ATTR_DEF_CALCULATION, ((int)ModelOptions.DefaultCalculationType).ToString());
            camattrs.SetAttributeByName(docModel, ATTR_DIM_FILTER, ((int)ModelOptions.DimensionSelectOption).ToString());
            camattrs.SetAttributeByName(docModel, ATTR_USE_SYNCH, ModelOptions.ProcessSynchDimensions.ToString());
        }

        /// <summary>
        /// Removes the whole attribute set from the first model, not single entries.
        /// </summary>
        internal void DeleteCAMModelAttributes(PartDocument parDoc)
        {
            SEAttributes camattrs = new VALRETIA.SolidEdge.Model.SEAttributes();
            camattrs.AttributeListName = "PBUCAMAction";
            Model docModel = parDoc.Models.Item(1);
            camattrs.DeleteAttributeSetByName(docModel, "PBUCAMAction");
        }

        /// <summary>
        /// Reads the attribute set back into ModelConfig. It returns true only when the set exists
        /// and IsCamModel parses as true. Missing or unreadable values for mode and calculation
        /// leave the current config unchanged, a missing filter falls back to SelectAllDims, and a
        /// missing synch flag falls back to false.
        /// </summary>
        internal bool GetCAMModelAttributes(PartDocument ParDoc)
        {
            SEAttributes camattrs = new VALRETIA.SolidEdge.Model.SEAttributes();
            camattrs.AttributeListName = "PBUCAMAction";
            Model docModel = ParDoc.Models.Item(1);
            if (camattrs.get_AttributesCount(docModel) > 0)
            {
                bool isCAM;
                // A failed parse leaves isCAM false, so an absent or malformed flag counts as not
                // a CAM model.
                bool.TryParse(camattrs.GetAttributeByName(docModel, ATTR_IS_CAM_MODEL), out isCAM);
                if (isCAM == true)
                {
                    int value;
                    bool bValue;
                    if(int.TryParse(camattrs.GetAttributeByName(docModel, ATTR_GEN_MODE), out value))
                    {
                        this.ModelConfig.GenerateMode = (EModelGenerateMode) value;
                    }
                    if (int.TryParse(camattrs.GetAttributeByName(docModel, ATTR_DEF_CALCULATION), out value))
                    {
                        this.ModelConfig.DefaultCalculationType = (ToolOptionValues.ETypeOfCalculation)value;
                    }
                    if (int.TryParse(camattrs.GetAttributeByName(docModel, ATTR_DIM_FILTER), out value))
                    {
                        this.ModelConfig.DimensionSelectOption = (ToolOptionValues.EDimSelectOption)value;
                    }
                    else
                    {
                        this.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectAllDims;
                    }
                    if (bool.TryParse(camattrs.GetAttributeByName(docModel, ATTR_USE_SYNCH), out bValue))
                    {
                        this.ModelConfig.ProcessSynchDimensions = bValue;
                    }
                    else
                    {
                        this.ModelConfig.ProcessSynchDimensions = false;
                    }
                    IFormatProvider culture = CultureInfo.InvariantCulture;
                    DateTime camDate;
                    // CamModelGenerateUTCDate is updated only when the stored text parses;
                    // otherwise it keeps its previous value.
                    if (DateTime.TryParse(camattrs.GetAttributeByName(docModel, ATTR_DATE_CAM_MODEL), out camDate))
                    {
                        this.CamModelGenerateUTCDate = camDate;
                    }
                }
                return isCAM;
            }
            return false;
        }

        // Private OPERATIONS
        private PartDocument SaveActiveDocumentAsTempFile(SolidEdgeFramework_VALRETIA.Application SEApp, PartDocument oDoc, string TempFileName)
        {
            try
            {
                Logger.Info("Use temporary file: " + TempFileName);
                oDoc.SaveCopyAs(TempFileName);
                return (PartDocument)SEApp.Documents.Open(TempFileName);
            }
            catch (Exception ex)
            {
                Mesg.Show("ErrorFileSave", Messages.ESeverty.Error, "Messages", TempFileName, ex.Message);
                return null;
            }
        }
        /// <summary>
        /// Works in this order: prepare the view, set properties, optionally move a part copy to
        /// synchronous, set dimensions with tolerances removed, then tag the model. The first
        /// failing step returns false, and later steps are skipped.
        /// </summary>
        private bool DoActionsInPart(SolidEdgePart_VALRETIA.PartDocument oNewDoc)
        {
            Logger.InfoFormat("Generate CAM with {0}", ModelConfig.GenerateMode);

            if (CamFileHandler.PrepareNewPart(oNewDoc))
            {
                if (this.SetProperties(oNewDoc))
                {
                    bool forceDriving = false;
                    // In part-copy mode the copied body is ordered, so it is moved to synchronous
                    // first, and its dimensions are forced to driving so that setting their values
                    // changes the geometry.
                    if (ModelConfig.GenerateMode == EModelGenerateMode.GenerateFromPartCopy)
                    {
                        MoveModelToSync(oNewDoc);
                        forceDriving = true;
                    }
                    if (this.SetCamDimensions(oNewDoc, this.RemoveAllFormulas, true, true, forceDriving))
                    {
                        this.SetCAMModelAttributes(oNewDoc, true, ModelConfig);
                    }
                    else
                    {
                        Logger.Warn("SetDimensions failed");
                        return false;
                    }
                }
                else
                {
                    Logger.Warn("SetProperties failed");
                    return false;
                }
            }
            else
            {
                Mesg.Show("Prepare of CAM file failed");
                return false;
            }
            return true;
        }
        /// <summary>
        /// Takes the first feature of the first model as a CopiedPart. The direct cast throws if
        /// that feature is another type. The empty relation arrays and the two ignore flags make
        /// the move skip the degrees-of-freedom and reference checks, and status 0 is taken as
        /// success.
        /// </summary>
        private bool MoveModelToSync(PartDocument CamDoc)
        {
            CopiedPart doc_copiedpart = (CopiedPart)CamDoc.Models.Item(1).Features.Item(1);
            if (doc_copiedpart != null && doc_copiedpart.ModelingModeType == ModelingModeConstants.seModelingModeOrdered)
            {
                Double dofLinear = 0.0;
                bool bIgnoreDegreesOfFreedomCheck = true;
                bool bIgnoreReferenceCheck = true;
                System.Array RelationIDs = null;
                System.Array RelationDescs = null;
                RelationIDs = System.Array.CreateInstance(typeof(string), 0);
                RelationDescs = System.Array.CreateInstance(typeof(string), 0);
                int DegreesOfFreedom = 0, status = 0;
                CamDoc.MoveToSynchronous(doc_copiedpart, bIgnoreDegreesOfFreedomCheck, bIgnoreReferenceCheck, ref status, ref RelationIDs, ref DegreesOfFreedom, ref RelationDescs, ref dofLinear);
                return (status == 0);
            }
            return false;
        }
        /// <summary>
        /// Works in two passes. The first walks every dimension in ModelDimensions, optionally
        /// resetting its tolerance display to nominal and clearing its formula. The second walks
        /// DimActions and either sets the calculated value or only writes the attribute. Errors are
        /// collected instead of stopping the loop, so every dimension is tried; the result is false
        /// if any failed.
        /// </summary>
        private bool SetCamDimensions(PartDocument PartDoc,
                    bool RemoveFormulas,
                    bool RemoveTolerances,
                    bool SetCamValues,
                    bool ForceDriving)
        {
            bool hasError = false;

            VariableList VarList = null;
            Variables PartVars = null;
            PartVars = (Variables)PartDoc.Variables;

            if (RemoveTolerances | RemoveFormulas)
            {
                foreach (SEComputedDimTolInfo DimInfo in this.ModelDimensions.Values)
                {
                    // GetDimByName returns null and shows a message for an unknown name. The
                    // following member access then throws inside the try, which marks an error for
                    // that dimension and moves on.
                    Dimension Dim = GetDimByName(PartVars, DimInfo.Name);
                    try
                    {

                        if (RemoveTolerances)
                        {
                            Dim.UseStandardLimitAndFitTolerance = false;
                            Dim.DisplayType = DimDispTypeConstants.seDimDispNominal;
                            Dim.PrimaryLowerTolerance = String.Empty;
                            Dim.PrimaryUpperTolerance = String.Empty;
                            Dim.PrimaryToleranceSymbol = String.Empty;
                            Dim.HoleClassString = String.Empty;
                            Dim.Style.PrimaryTrailingZeros = true;
                        }
                        if (RemoveFormulas && !String.IsNullOrEmpty(Dim.Formula))
                        {
                            Dim.Formula = "";
                        }
                        // Releases the COM reference for each dimension inside the loop, so
                        // references do not pile up over large parts.
                        SolidEdgeHelper.ReleaseCOM(Dim);
                    }
                    catch
                    {
                        hasError = true;
                    }
                }
            }
            foreach (CamDimAction Action in this.DimActions)
            {
                // Actions without calculation or without a nominal value are skipped silently;
                // they do not count as errors.
                if (Action.CalculationOption != ToolOptionValues.ETypeOfCalculation.noCalc
                    && Action.DimensionHasNominalValue)
                {
                    Logger.InfoFormat("Do set CAM: {0}", Action.ToString());
                    if (Action.IsHoleDim)
                    {
                        // Hole dimensions are changed through their hole feature. The true flag
                        // selects the CAM value, while SetNominalDimensions passes false to
                        // restore it.
                        if (PartHoles.SetHoleDimension(Action, PartDoc, true))
                        {
                            // Read again the dimension object (may be new created)
                            Dimension Dim = null;
                            try
                            {
                                Dim = PartVars.Translate(Action.DimName) as Dimension;
                            }
                            catch
                            {
                            }
                            if (Dim != null)
                            {
                                Action.WriteDimensionAttribute(Dim, false);
                            }
                            else
                            {
                                Mesg.Show("DimensionNotFound", Messages.ESeverty.Error, "Messages", Action.DimName);
                                hasError = true;
                            }
                        }
                        else
                        {
                            Mesg.Show("HoleNotFound", Messages.ESeverty.Error, "Messages", Action.DimName);
                            hasError = true;
                        }
                    }
                    else
                    {
                        // Looks the dimension up by name across both variable types and uses the
                        // first match; no match is reported as an error.
                        VarList = (VariableList)PartVars.Query(
                            Action.DimName, null, VariableVarType.seVariableVarTypeBoth, false);

                        if (VarList.Count > 0)
                        {
                            Dimension Dim = (Dimension)VarList.Item(1);
                            // With SetCamValues false, only the attribute is written (flag true)
                            // and the dimension value is left unchanged.
                            if (SetCamValues)
                            {
                                try
                                {
                                    // Setting Constraint before Value makes the dimension driving,
                                    // so the new value drives the geometry rather than being
                                    // rejected or ignored.
                                    if (ForceDriving)
                                    {
                                        Dim.Constraint = true;
                                    }
                                    Dim.Value = Action.CalculatedValue;
                                    // This comment text marks the dimension as changed by the CAM
                                    // run; SetNominalDimensions clears it again.
                                    Dim.SetComment("CAM Modeler: set to " + Action.CalculationOption.ToString());
                                    Action.WriteDimensionAttribute(Dim, false);
                                }
                                catch (Exception)
                                {
                                    // A failure while setting the value, comment or attribute is
                                    // reported with the value that was attempted, for example
                                    // "Length=12.5".
                                    Mesg.Show("DimensionNotChanged", Messages.ESeverty.Error, "Messages", Action.DimName + "=" + Action.CalculatedValue.ToString());
                                    hasError = true;
                                }
                            }
                            else
                            {
                                Action.WriteDimensionAttribute(Dim, true);
                            }
                        }
                        else
                        {
                            Mesg.Show("DimensionNotFound", Messages.ESeverty.Error, "Messages", Action.DimName);
                            hasError = true;
                        }
                    }
                }
            }
            return (!hasError);
        }
        /// <summary>
        /// Undoes the CAM values for dimensions that carry a CAM attribute, restoring
        /// DimNominalValue. Non-hole dimensions are looked up by their SystemName rather than the
        /// action name. ClearAttribute chooses between removing the attribute and rewriting it.
        /// </summary>
        private bool SetNominalDimensions(PartDocument PartDoc, DimDictionay Dims, bool ClearAttribute)
        {
            bool hasError = false;
            Dimension dim;
            VariableList VarList = null;
            Variables PartVars = null;
            PartVars = (Variables)PartDoc.Variables;

            foreach (SEComputedDimTolInfo DimInfo in Dims.Values)
            {
                if (DimInfo.HasCamAttribute)
                {
                    Logger.InfoFormat("Do set NOMINAL: {0}={1} (Hole: {2})", DimInfo.DimCamAction.DimName, DimInfo.DimCamAction.DimNominalValue, DimInfo.DimCamAction.HoleFeatureName);
                    if (DimInfo.DimCamAction.IsHoleDim)
                    {
                        if (PartHoles.SetHoleDimension(DimInfo.DimCamAction, PartDoc, false))
                        {
                            dim = null;
                            try
                            {
                                dim = PartVars.Translate(DimInfo.DimCamAction.DimName) as Dimension;
                            }
                            catch
                            {
                            }
                            if ( dim != null)
                            {
                                if (ClearAttribute)
                                {
                                    DimInfo.DimCamAction.ClearDimensionAttribute(dim, true);
                                }
                                else
                                {
                                    DimInfo.DimCamAction.WriteDimensionAttribute(dim, true);
                                }
                            }
                            else
                            {
                                Mesg.Show("DimensionNotFound", Messages.ESeverty.Error, "Messages", DimInfo.DimCamAction.DimName);
                                hasError = true;
                            }
                        }
                        else
                        {
                            Mesg.Show("HoleNotFound", Messages.ESeverty.Error, "Messages", DimInfo.DimCamAction.DimName);
                            hasError = true;
                        }
                    }
                    else
                    {
                        VarList = (VariableList)PartVars.Query(
                            ((SEDimInfo)DimInfo.DimInfo).SystemName,
                            null, VariableVarType.seVariableVarTypeBoth, false);

                        if (VarList.Count > 0)
                        {
                            dim = (Dimension)VarList.Item(1);
                            dim.Value = DimInfo.DimCamAction.DimNominalValue;

                            if (ClearAttribute)
                            {
                                DimInfo.DimCamAction.ClearDimensionAttribute(dim, true);
                            }
                            else
                            {
                                DimInfo.DimCamAction.WriteDimensionAttribute(dim, true);
                            }
                            // Removes the "CAM Modeler: set to ..." comment that SetCamDimensions
                            // wrote.
                            dim.SetComment("");
                        }
                        else
                        {
                            Mesg.Show("DimensionNotFound", Messages.ESeverty.Error, "Messages", ((SEDimInfo)DimInfo.DimInfo).Name);
                            hasError = true;
                        }
                    }
                }
            }
            return (!hasError);
        }
        /// <summary>
        /// Handles only CAM-enabled dimensions. A deselected dimension that carries an attribute
        /// has it cleared. A selected dimension gets its attribute written, or cleared when its
        /// option is noCalc. For example, a selected dimension switched to noCalc loses its stored
        /// choice, while a CAM-disabled dimension is never touched.
        /// </summary>
        private bool SaveDimensionCalculations(PartDocument PartDoc, DimDictionay Dims)
        {
            bool hasError = false;
            Dimension dim;
            Variables PartVars = null;
            PartVars = (Variables)PartDoc.Variables;

            foreach (SEComputedDimTolInfo DimInfo in Dims.Values)
            {
                if (DimInfo.IsCAMEnabled)
                {
                    if (!DimInfo.IsSelected && DimInfo.HasCamAttribute)
                    {
                        dim = GetDimByName(PartVars, DimInfo.DimCamAction.DimName);
                        if (dim != null)
                        {
                            DimInfo.DimCamAction.ClearDimensionAttribute(dim, true);
                        }
                        else
                        {
                            hasError = true;
                        }
                    }
                    else if(DimInfo.IsSelected)
                    {
                        dim = GetDimByName(PartVars, DimInfo.DimCamAction.DimName);
                        if (dim != null)
                        {
                            if (DimInfo.DimCamAction.CalculationOption == ToolOptionValues.ETypeOfCalculation.noCalc)
                            {
                                DimInfo.DimCamAction.ClearDimensionAttribute(dim, true);
                            }
                            else
                            {
                                DimInfo.DimCamAction.WriteDimensionAttribute(dim, true);
                            }
                        }
                        else
                        {
                            hasError = true;
                        }
                    }
                }
            }
            return (!hasError);
        }
        /// <summary>
        /// Clears the attribute of every dimension that has one, whatever its selection, and counts
        /// each name that cannot be resolved as an error.
        /// </summary>
        private bool ClearDimensionCalculations(PartDocument PartDoc, DimDictionay Dims)
        {
            bool hasError = false;
            Dimension dim;
            Variables PartVars = null;
            PartVars = (Variables)PartDoc.Variables;

            foreach (SEComputedDimTolInfo DimInfo in Dims.Values)
            {
                if (DimInfo.HasCamAttribute)
                {
                    dim = GetDimByName(PartVars, DimInfo.DimCamAction.DimName);
                    if (dim != null)
                    {
                        DimInfo.DimCamAction.ClearDimensionAttribute(dim, true);
                    }
                    else
                    {
                        hasError = true;
                    }
                }
            }
            return (!hasError);
        }
        /// <summary>
        /// Resolves a dimension by name. Translate throwing or returning a non-dimension both give
        /// null, and each null is reported to the user here, so callers only need to record the
        /// error.
        /// </summary>
        private Dimension GetDimByName(Variables vars, string dimName)
        {
            Dimension dim = null;
            try
            {
                dim = vars.Translate(dimName) as Dimension;
            }
            catch
            {
            }
            if (dim == null)
            {
                Mesg.Show("DimensionNotFound", Messages.ESeverty.Error, "Messages", dimName);
            }
            return dim;
        }

        /// <summary>
        /// Holds the naming and file-system side of the export: part name, target directory, suffix
        /// and extension choices, the temp file, and preparing, saving and cleaning up files.
        /// </summary>
        internal class CamExportFileHandler
        {
            private Messages Mesg;
            private ModelOptions _ModelConfig;
            private ToolOptionValues.EFileSuffix _SuffixIdx;
            private ToolOptionValues.EFileType _OutputFileType;
            private string _UserDefinedTargetFileName = "";

            public CamExportFileHandler(ModelOptions modelConfig, Messages messages)
            {
                this.Mesg = messages;
                if (Mesg == null) { this.Mesg = new Messages(); }
                this._ModelConfig = modelConfig;
                // Maps the default calculation to the summary method used for auto suffixes, with
                // noCalc mapped to mixed. Any other value leaves the property at maximum, its
                // default of 0.
                switch (modelConfig.DefaultCalculationType)
                {
                    case ToolOptionValues.ETypeOfCalculation.maxCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.maximum;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.meanCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.mean;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.minCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.minimum;
                        break;
                    case ToolOptionValues.ETypeOfCalculation.noCalc:
                        CalculateSummaryMethod = ECalcSummaryMethod.mixed;
                        break;
                    default:
                        break;
                }
            }

            internal string ActivePartFileName { get; private set; }
            internal string TargetPath { get; private set; }
            /// <summary>
            /// The getter rebuilds the name from the current state on every read. The setter stores
            /// a base name that replaces the part-derived name, and the extension is still
            /// appended.
            /// </summary>
            internal string TargetFileName
            {
                get
                {
                    return BuildOutFileName(_ModelConfig);
                }
                set
                {
                    this._UserDefinedTargetFileName = value;
                }
            }
            internal string FullTargetFileName
            {
                get
                {
                    return Path.Combine(TargetPath, TargetFileName);
                }
            }
            internal ECalcSummaryMethod CalculateSummaryMethod { get; set; }
            /// <summary>
            /// The setter runs the value through Zusatzinfo, which changes an undefined suffix
            /// option to NoSuffix before it is stored.
            /// </summary>
            internal ToolOptionValues.EFileSuffix FileSuffixOption
            {
                get
                {
                    return _SuffixIdx;
                }
                set
                {
                    ToolOptionValues.EFileSuffix suffix = value;
                    Zusatzinfo(ref suffix, this.CustSuffix);
                    _SuffixIdx = suffix;
                }
            }
            /// <summary>
            /// Undefined values fall back to par. The stored value indexes FileTypeExtensions in
            /// BuildOutFileName.
            /// </summary>
            internal ToolOptionValues.EFileType OutputFileType
            {
                get
                {
                    return _OutputFileType;
                }
                set
                {
                    if (!Enum.IsDefined(typeof(ToolOptionValues.EFileType), value))
                    {
                        value = ToolOptionValues.EFileType.par;
                    }
                    _OutputFileType = value;
                }
            }
            internal string CustSuffix { get; set; }
            internal string Comment { get; set; }

            internal void SetPartFile(string PartFileName)
            {
                this.ActivePartFileName = PartFileName;
            }
            /// <summary>
            /// When not user-defined, the target is the directory of the part file, so SetPartFile
            /// must have been called first.
            /// </summary>
            internal void SetTargetPath(bool UserDefined, string CustomPath)
            {
                if (!UserDefined)
                {
                    TargetPath = Path.GetDirectoryName(ActivePartFileName);
                }
                else
                {
                    TargetPath = CustomPath;
                }
            }
            /// <summary>
            /// Deletes any leftover temp file, then handles an existing target. The user is asked
            /// only when AskTargetDelete is set and the message form is on; otherwise answer stays
            /// Yes and the target is deleted without asking. A "No" answer or a failed delete
            /// returns false.
            /// </summary>
            internal bool PrepareFiles(string TempFilename,bool AskTargetDelete)
            {
                string newFilename = Path.Combine(TargetPath, this.TargetFileName);
                DialogResult answer = DialogResult.Yes;

                if (System.IO.File.Exists(TempFilename))
                {
                    try
                    {
                        File.Delete(TempFilename);
                    }
                    catch (Exception ex)
                    {
                        Mesg.Show("ErrorFileDelete", Messages.ESeverty.Error, "Messages", TempFilename, ex.Message);
                        return false;
                    }
                }
                if (File.Exists(newFilename))
                {
                    if (AskTargetDelete)
                    {
                        if (Mesg.DoMessageForm)
                        {
                            answer = Mesg.GetAnswer("AskFileOverwrite", MessageBoxButtons.YesNo, "Messages", newFilename);
                        }
                    }
                    else
                    {
                        answer = DialogResult.Yes;
                    }
                    if (answer == DialogResult.Yes)
                    {
                        try
                        {
                            File.Delete(newFilename);
                        }
                        catch (Exception ex)
                        {
                            Mesg.Show("ErrorFileDelete", Messages.ESeverty.Error, "Messages", TargetFileName, ex.Message);
                            return false;
                        }
                    }
                    else
                    {
                        return false;
                    }
                }
                return true;
            }
            /// <summary>
            /// Example: an empty output path gives
            /// &lt;ApplicationData&gt;\VALRETIA\Temp\CAM_Temp.par, and that folder is created if
            /// missing. A non-empty path gets "\CAM_Temp.par" appended directly.
            /// </summary>
            internal string BuildTempFileName(string OrigFileName, string OutputFilePath)
            {
                string tempPath;
                if (string.IsNullOrEmpty(OutputFilePath))
                {
                    string basepath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    tempPath = Path.Combine(basepath, "VALRETIA\\Temp");
                    if (!Directory.Exists(tempPath))
                    {
                        Directory.CreateDirectory(tempPath);
                    }
                }
                else
                {
                    tempPath = OutputFilePath;
                }
                return tempPath + "\\CAM_Temp.par";
            }
            /// <summary>
            /// SaveAs writes the edited copy to the target. The copy is then closed without saving
            /// again, and the temp file is deleted. Any failure is reported and returns false.
            /// </summary>
            internal bool SaveCAMPartAndDeleteTmpFile(PartDocument oNewDoc, string TempFilename)
            {
                try
                {
                    oNewDoc.SaveAs(Path.Combine(TargetPath, TargetFileName)
                        , System.Type.Missing, System.Type.Missing,
                        System.Type.Missing, System.Type.Missing, System.Type.Missing,
                        System.Type.Missing, System.Type.Missing, System.Type.Missing);
                    oNewDoc.Application.DoIdle();
                    oNewDoc.Close(false, System.Type.Missing, System.Type.Missing);
                    oNewDoc = null;
                    try
                    {
                        File.Delete(TempFilename);
                        return (true);
                    }
                    catch (Exception ex)
                    {
                        Mesg.Show("ErrorFileDelete", Messages.ESeverty.Error, "Messages", TempFilename, ex.Message);
                        return (false);
                    }
                }
                catch (Exception ex)
                {
                    Mesg.Show("ErrorFileDelete", Messages.ESeverty.Error, "Messages", TempFilename, ex.Message);
                    return (false);
                }
            }
            /// <summary>
            /// Hides every reference plane and fits the view of the first window, so the saved
            /// model opens without planes and shows the full part. Any exception returns false.
            /// </summary>
            internal bool PrepareNewPart(PartDocument oNewDoc)
            {
                try
                {
                    foreach (RefPlane rp in oNewDoc.RefPlanes)
                    {
                        rp.Visible = false;
                    }
                    SolidEdgeFramework_VALRETIA.Window win = (SolidEdgeFramework_VALRETIA.Window)oNewDoc.Windows.Item(1);
                    win.View.Fit();
                    return (true);
                }
                catch (Exception)
                {
                    return (false);
                }
            }
            /// <summary>
            /// Example: part "Shaft.par" with a UserDefined suffix "v2" and an extension entry
            /// ".par" gives "Shaft_CAM_v2.par". With a user-defined target name "Out", it gives
            /// "Out.par". The extension entry is appended as it is, so it has to carry its own dot.
            /// </summary>
            private string BuildOutFileName(ModelOptions ModOptions)
            {
                string newName = "";
                if (ModOptions == null || string.IsNullOrEmpty(this.ActivePartFileName))
                {
                    return newName;
                }

                // Works on a local copy so that reading the name does not change the stored suffix
                // option.
                ToolOptionValues.EFileSuffix sufIndex = _SuffixIdx;
                string suffix = Zusatzinfo(ref sufIndex, this.CustSuffix);
                string extension = ModOptions.FileTypeExtensions[(int)_OutputFileType];
                string basefilename;
                if (_UserDefinedTargetFileName == "")
                {
                    basefilename = Path.GetFileName(ActivePartFileName);
                    // Strips the extension by length, for example "Shaft.par" (9) minus ".par" (4)
                    // leaves "Shaft".
                    basefilename = basefilename.Substring(0, (basefilename.Length - Path.GetExtension(ActivePartFileName).Length));
                    newName = basefilename + "_CAM" + suffix + extension;
                }
                else
                {
                    newName = _UserDefinedTargetFileName + extension;
                }
                return newName;
            }
            /// <summary>
            /// Returns the suffix text: Auto gives "_" plus the auto text at the summary-method
            /// index, NoSuffix gives "", and UserDefined gives "_" plus the custom text, just "_"
            /// when that text is empty. An undefined option is rewritten to NoSuffix through the
            /// ref parameter and gives "".
            /// </summary>
            private string Zusatzinfo(ref ToolOptionValues.EFileSuffix SufixIdx, String customText)
            {
                switch (SufixIdx)
                {
                    case ToolOptionValues.EFileSuffix.Auto:
                        switch (this.CalculateSummaryMethod)
                        {
                            case ECalcSummaryMethod.maximum:
                                return ("_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod]);
                            case ECalcSummaryMethod.mean:
                                return ("_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod]);
                            case ECalcSummaryMethod.minimum:
                                return ("_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod]);
                            case ECalcSummaryMethod.mixed:
                                return ("_" + _ModelConfig.AutoFileSuffixTexts[(int)CalculateSummaryMethod]);
                            default:
                                break;
                        }
                        return "";
                    case ToolOptionValues.EFileSuffix.NoSuffix:
                        return "";
                    case ToolOptionValues.EFileSuffix.UserDefined:
                        return ("_" + customText);
                    default:
                        SufixIdx = ToolOptionValues.EFileSuffix.NoSuffix;
                        return "";
                }
            }
        }
    }
}
