/*
 * Applies computed CAM values to one named Solid Edge dimension, and reverts it to its nominal
 * value. The constructor reads any CAM attributes already stored on the dimension and uses its
 * DimTolerance parent to decide whether the action is usable. ChangeValue looks the dimension up
 * by name and writes one of two values. It either writes CamRoundedValue and records a comment and
 * attributes, or writes NominalValue and clears them. It then reports the new value to the parent
 * tolerance. _hasNominalValue flips on each write, so a CAM write must be followed by a revert
 * before another CAM write can succeed.
 */
using log4net;
using SolidEdgeConstants_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using System;
using VALRETIA.SETool.CamModeler.Converter;
using VALRETIA.SETool.Common;
using VALRETIA.SETool.CamModeler;
using System.Reflection;

namespace VALRETIA.SETool.CamModeler.CAM
{
	internal class DimCamAction : CamAction
	{
        private ILog _logger;
        /// <summary>
        /// Same object as ParentTolerance, typed as DimTolerance so the constructor can read
        /// IsDriving, IsPMI, HasError and the class and tolerance flags.
        /// </summary>
        DimTolerance _dimTolerance;

        public DimCamAction(DimTolerance tolerance, Dimension SEDim, ModelOptions modelOptions, Messages userMessages)
            : base(tolerance, modelOptions, userMessages)
        {
            _logger = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

            _dimTolerance = this.ParentTolerance as DimTolerance;

            ToolOptionValues.ETypeOfCalculation theType;

            // ReadAttributes fills the nominal value, rounding and order number from attributes
            // stored on the dimension, and returns whether any were found.
            HasCamAttribute = CamAttributes.ReadAttributes(SEDim, ref this._hasNominalValue, ref this._nominalValue, 
                                                            ref this._decimalsRound, ref this._orderNumber, out theType);
            if (HasCamAttribute)
            {
                // Suppose the dimension still carries a stored nominal value but no longer has a
                // class or tolerance. Its attributes are removed from the document, while the
                // values already read into this action's fields are kept.
                if (HasNominalValue && !_dimTolerance.HasClass && !_dimTolerance.HasTolerance)
                    CamAttributes.ClearAttributes(SEDim);
                CalculationType = theType;
            }

            // The later steps override the earlier ones. First, the action is usable if the
            // dimension is driving and has a class or tolerance. In part-copy mode only PMI
            // counts, and an error on the parent always disables it. Example: a PMI dimension that
            // is not driving and has no tolerance is still usable when generating from a part
            // copy.
            IsCamUsable = _dimTolerance.IsDriving && (_dimTolerance.HasTolerance || _dimTolerance.HasClass);
            if (CamGenerateMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                IsCamUsable = _dimTolerance.IsPMI;
            }
            if (_dimTolerance.HasError)
            {
                IsCamUsable = false;
            }
            this._enabled = false;
        }

        public override ToolOptionValues.ETypeOfCalculation CalculationType
        {
            get { return this._calculationType; }
            set
            {
                UpdateCamAction(value, this.ModelOptions);
            }
        }

        public override void UpdateValues(ModelOptions modOptions)
        {
            this.ModelOptions = modOptions;
            UpdateCamAction(this.CalculationType, this.ModelOptions);
        }

        /// <summary>
        /// Removes any formula from the named dimension so it holds a plain value. Returns false
        /// only when the name does not resolve, in which case GetDimByName has already shown the
        /// message.
        /// </summary>
        public override bool PrepareCamElement(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            Dimension dim = GetDimByName(seDoc, this.Name);
            if (dim == null)
                return false;

            if (!String.IsNullOrEmpty(dim.Formula))
                dim.Formula = "";

            return true;
        }
        public override bool ChangeValue(SolidEdgeFramework_VALRETIA.SolidEdgeDocument partDoc, bool useCAMValue, bool removeTolerances, bool forceDriving)
        {
            bool success = false;
            // noCalc counts as success and nothing is written.
            if (this.CalculationType == ToolOptionValues.ETypeOfCalculation.noCalc)
                return true;

            // After a CAM write, _hasNominalValue is false, so a second CAM write without a revert
            // in between is refused here. The revert branch has no such check.
            if (useCAMValue && !HasNominalValue)
                return false;

            Dimension dim = null;
            // Queries by name over both variables and dimensions. Only the first match, Item(1) of
            // the one-based list, is used.
            VariableList variables = (VariableList)((Variables)partDoc.Variables).Query(this.Name, null, VariableVarType.SeVariableVarTypeBoth, false);
            if (variables.Count > 0)
            {
                dim = (Dimension)variables.Item(1);
                if (useCAMValue)
                {
                    _logger.InfoFormat("Do set value: {0}={1} m", this.Name, this.CamRoundedValue);
                    try
                    {
                        // Forcing the constraint and stripping tolerances both happen before the
                        // value is written.
                        if (forceDriving)
                            dim.Constraint = true;
                        if (removeTolerances)
                            RemoveTolerance(dim);

                        dim.Value = CamRoundedValue;
                        dim.SetComment("CAM Modeler: set to " + this.CalculationType.ToString());

                        // Stores the nominal value and settings where a later constructor run can
                        // read them back. It passes false where SetCamInfos passes true.
                        CamAttributes.WriteAttributes(dim, false, this.NominalValue, this.DecimalsRound, this._orderNumber,
                                                      this.CalculationType);
                        HasCamAttribute = true;
                        this.ParentTolerance.UpdateValue(CamRoundedValue);

                        // Marks the dimension as holding the CAM value, which blocks the next CAM
                        // write until a revert.
                        this._hasNominalValue = false;
                        success = true;
                    }
                    catch (Exception)
                    {
                        _logger.Error("DimensionNotChanged");
                        UserMessages.Show("DimensionNotChanged", Messages.ESeverity.Error, "Messages", this.Name + "=" + CamValue.ToString());
                        success = false;
                    }
                }
                else
                {
                    _logger.InfoFormat("Do set value: {0}={1} m", this.Name, this.NominalValue);
                    try
                    {
                        // Writes the stored nominal value and drops the comment and attributes.
                        // Any tolerances removed or constraint forced by an earlier CAM write stay
                        // as they are.
                        dim.Value = this.NominalValue;
                        dim.SetComment("");
                        CamAttributes.ClearAttributes(dim);
                        HasCamAttribute = false;
                        this.ParentTolerance.UpdateValue(NominalValue);
                        this._hasNominalValue = true;
                        success = true;
                    }
                    catch (Exception)
                    {
                        _logger.Error("DimensionNotChanged");
                        UserMessages.Show("DimensionNotChanged", Messages.ESeverity.Error, "Messages", this.Name + "=" + NominalValue.ToString());
                        success = false;
                    }
                }
            }
            else
            {
                _logger.Error("Dimension not found");
                UserMessages.Show("DimensionNotFound", Messages.ESeverity.Error, "Messages", Name);
                success = false;
            }
            return success;
        }

        public override bool SetCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            Dimension dim = GetDimByName(seDoc, this.Name);
            if (dim == null)
                return false;

            CamAttributes.WriteAttributes(dim, true, this.NominalValue, this.DecimalsRound, this.OrderNumber,
                                          this.CalculationType);
            HasCamAttribute = true;
            return true;
        }

        public override bool ClearCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            Dimension dim = GetDimByName(seDoc, this.Name);
            if (dim == null)
                return false;

            CamAttributes.ClearAttributes(dim);
            HasCamAttribute = false;
            return true;
        }
        /// <summary>
        /// Called only from ChangeValue when removeTolerances is set. It turns off limit-and-fit
        /// and blanks the upper, lower, symbol and hole-class strings. It also sets stacked display
        /// and trailing zeros on the dimension's style.
        /// </summary>
        private void RemoveTolerance(SolidEdgeFrameworkSupport_VALRETIA.Dimension dim)
        {
            dim.UseStandardLimitAndFitTolerance = false;
            dim.DisplayType = DimDispTypeConstants.igStackedTolerance;
            dim.PrimaryLowerTolerance = string.Empty;
            dim.PrimaryUpperTolerance = string.Empty;
            dim.PrimaryToleranceSymbol = string.Empty;
            dim.HoleClassString = string.Empty;
            dim.Style.PrimaryTrailingZeros = true;
        }
        /// <summary>
        /// Same lookup as the document overload, but starting from a Variables collection.
        /// </summary>
        private SolidEdgeFrameworkSupport_VALRETIA.Dimension GetDimByName(Variables vars, string dimName)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension theDim = null;
            try
            {
                theDim = vars.Translate(dimName) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            }
            catch
            { }
            if (theDim == null)
            {
                UserMessages.Show("DimensionNotFound", Messages.ESeverity.Error, "Messages", dimName);
            }
            return theDim;
        }

        /// <summary>
        /// Resolves a dimension by name through the document's variables. A failed Translate, or a
        /// result that is not a Dimension, yields null and shows DimensionNotFound, so callers only
        /// need to return false.
        /// </summary>
        private SolidEdgeFrameworkSupport_VALRETIA.Dimension GetDimByName(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc, string dimName)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension theDim = null;
            try
            {
                theDim = ((Variables)seDoc.Variables).Translate(dimName) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            }
            catch
            { }
            if (theDim == null)
            {
                UserMessages.Show("DimensionNotFound", Messages.ESeverity.Error, "Messages", dimName);
            }
            return theDim;
        }

	}
}
