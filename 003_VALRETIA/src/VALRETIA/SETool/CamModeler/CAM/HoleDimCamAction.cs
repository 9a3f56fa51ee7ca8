/*
 * Keeps a hole-diameter dimension and its hole feature in step, switching the part between the
 * nominal diameter and the computed CAM diameter. The constructor reads any CAM attributes already
 * stored on the Solid Edge dimension and decides from the parent HoleDimTolerance whether the
 * entry can be used at all. ChangeValue first writes the diameter into the hole feature, either a
 * plain hole or the first input hole of a user-defined pattern. It then finds the dimension by
 * Name and writes or clears the CAM attributes there. SetHoleInformation must run before
 * ChangeValue, because hole lookup matches on HoleSystemName and IsHoleUserPattern picks the
 * search path.
 */
using System;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SETool.Common;
using log4net;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class HoleDimCamAction : CamAction
    {
        private ILog _logger;
        private HoleDimTolerance _dimTolerance;

        public HoleDimCamAction(HoleDimTolerance tolerance, SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, ModelOptions modelOptions, Messages userMessages)
            : base(tolerance, modelOptions, userMessages)
        {
            // The logger is keyed on the declaring type, so all instances share one log4net logger
            // name.
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            // The base constructor stores the tolerance passed in, so this cast yields that same
            // HoleDimTolerance; its class and tolerance flags are read below.
            _dimTolerance = ParentTolerance as HoleDimTolerance;
            ToolOptionValues.ETypeOfCalculation calcType;
            // The ref arguments are base-class fields, so stored attributes fill the nominal
            // value, rounding decimals and order number directly; the calculation type comes back
            // separately.
            HasCamAttribute = CamAttributes.ReadAttributes(SEDim, ref _hasNominalValue, ref _nominalValue, ref _decimalsRound, ref _orderNumber, out calcType);
            if (HasCamAttribute)
            {
                // A dimension that carries a stored nominal value but now has neither class nor
                // tolerance loses its attributes, so no CAM data stays on a dimension with nothing
                // to compute from.
                if (HasNominalValue && !_dimTolerance.HasClass && !_dimTolerance.HasTolerance)
                    CamAttributes.ClearAttributes(SEDim);
                // This goes through the overridden setter, so the stored type is applied via
                // UpdateCamAction with the current ModelOptions rather than just assigned.
                CalculationType = calcType;
            }
            // The early return also skips clearing _enabled below.
            if (CamGenerateMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                IsCamUsable = false;
                return;
            }
            // Usability needs a class or a tolerance, and an error in the parent tolerance
            // overrides it. Otherwise IsCamUsable keeps whatever the base set.
            if ((_dimTolerance.HasTolerance) || (_dimTolerance.HasClass))
                IsCamUsable = true;
            if (_dimTolerance.HasError)
                IsCamUsable = false;
            _enabled = false;
        }

        public string HoleName { get; private set; }
        public string HoleSystemName { get; private set; }
        public bool IsHole { get; private set; }
        public bool IsHoleUserPattern { get; private set; }

        public override ToolOptionValues.ETypeOfCalculation CalculationType
        {
            get { return _calculationType; }
            set { UpdateCamAction(value, ModelOptions); }
        }

        #region ICamAction Members

        public override void UpdateValues(ModelOptions modOptions)
        {
            ModelOptions = modOptions;
            UpdateCamAction(CalculationType, ModelOptions);
        }

        public override bool PrepareCamElement(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            return true;       // done at element creation
        }

        public override bool ChangeValue(SolidEdgeFramework_VALRETIA.SolidEdgeDocument partDoc, bool useCAMValue, bool removeTolerances, bool forceDriving)
        {
            bool result = false;

            // With no calculation chosen there is nothing to write; this counts as success, not
            // failure.
            if (CalculationType == ToolOptionValues.ETypeOfCalculation.noCalc)
                return true;

            // HasNominalValue is true while the model shows the nominal value, so applying CAM
            // values twice in a row is refused.
            if (useCAMValue && !HasNominalValue)
                return false;

            SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim = null;

            // The hole feature is changed first; the dimension lookup and attribute update follow
            // only if that succeeds.
            if (SetHoleDimension(partDoc as SolidEdgePart_VALRETIA.PartDocument, useCAMValue))
            {
                _logger.InfoFormat("Do set value: {0}={1} m", Name, CamRoundedValue);
                try
                {
                    // Translate resolves the variable by its display name; any exception is
                    // swallowed and leaves SEDim null, which reports DimensionNotFound.
                    SEDim = (partDoc.Variables as SolidEdgeFramework_VALRETIA.Variables).Translate(Name) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
                }
                catch { }
                if (SEDim != null)
                {
                    if (useCAMValue)
                    {
                        // Optional step: the tolerance display is stripped before the nominal
                        // value is saved as an attribute, so the dimension then shows only the CAM
                        // value.
                        if (removeTolerances)
                            RemoveTolerance(SEDim);
                        CamAttributes.WriteAttributes(SEDim, false, NominalValue, DecimalsRound, OrderNumber, CalculationType);
                        HasCamAttribute = true;
                        // UpdateValue converts from MKS, so the rounded value is in base units
                        // (the log line prints metres). The flag flip records that the model now
                        // holds the CAM value.
                        ParentTolerance.UpdateValue(CamRoundedValue);
                        _hasNominalValue = false;
                    }
                    else
                    {
                        // Reverting drops the attributes and restores the nominal value, so
                        // HasNominalValue is true again and a later CAM change is allowed.
                        CamAttributes.ClearAttributes(SEDim);
                        HasCamAttribute = false;
                        ParentTolerance.UpdateValue(NominalValue);
                        _hasNominalValue = true;
                    }
                    result = true;
                }
                else
                {
                    UserMessages.Show("DimensionNotFound", Messages.ESeverity.Error, "Messages", Name);
                    result = false;
                }
            }
            else
            {
                UserMessages.Show("HoleNotFound", Messages.ESeverity.Error, "Messages", HoleName);
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Unlike ChangeValue, Translate is not wrapped here, so a failing lookup throws to the
        /// caller; a lookup that yields no Dimension returns false.
        /// </summary>
        public override bool SetCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim = null;

            SEDim = (seDoc.Variables as SolidEdgeFramework_VALRETIA.Variables).Translate(Name) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            if (SEDim == null)
                return false;

            // The second argument is true here but false in ChangeValue; otherwise the same
            // nominal, rounding, order and calculation values are stored.
            CamAttributes.WriteAttributes(SEDim, true, NominalValue, DecimalsRound, OrderNumber, CalculationType);
            HasCamAttribute = true;
            return true;
        }

        public override bool ClearCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim = null;

            SEDim = (seDoc.Variables as SolidEdgeFramework_VALRETIA.Variables).Translate(Name) as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            if (SEDim == null)
                return false;

            CamAttributes.ClearAttributes(SEDim);
            HasCamAttribute = false;
            return true;
        }

        #endregion

        /// <summary>
        /// Called from HoleDimTolerance.SetHoleProperties once the owning hole is known; until then
        /// HoleSystemName is null and no hole lookup can match.
        /// </summary>
        internal void SetHoleInformation(bool isHole, bool isHoleUserPattern, string holeName, string holeSystemName)
        {
            HoleName = holeName;
            HoleSystemName = holeSystemName;
            IsHole = isHole;
            IsHoleUserPattern = isHoleUserPattern;
        }

        /// <summary>
        /// Turns the dimension into a plain nominal display by dropping the fit standard, the limit
        /// strings, the tolerance symbol and the hole class text.
        /// </summary>
        private void RemoveTolerance(SolidEdgeFrameworkSupport_VALRETIA.Dimension dim)
        {
            dim.UseStandardLimitAndFitTolerance = false;
            dim.DisplayType = DimDispTypeConstants.igDimDisplayTypeNominal;
            dim.PrimaryLowerTolerance = System.String.Empty;
            dim.PrimaryUpperTolerance = System.String.Empty;
            dim.PrimaryToleranceSymbol = System.String.Empty;
            dim.HoleClassString = System.String.Empty;
            // Forces trailing zeros in the dimension style, so the rounded value shows all its
            // decimal places.
            dim.Style.PrimaryTrailingZeros = true;
        }

        /// <summary>
        /// Returns false when the part has no models, when the named hole or pattern is missing, or
        /// when no hole data can be read.
        /// </summary>
        internal bool SetHoleDimension(SolidEdgePart_VALRETIA.PartDocument partDoc, bool toCAM)
        {
            bool result = false;

            SolidEdgePart_VALRETIA.Models partModels = partDoc.Models;
            SolidEdgePart_VALRETIA.Model curModel = null;

            // Only item 1 is used; collections here are 1-based.
            if (partModels.Count > 0)
            {
                curModel = partModels.Item(1);  // first and only model
                if (IsHoleUserPattern)
                    result = SetUserPatternHoleDimension(curModel, toCAM);
                else
                    result = SetSimpleHoleDimension(curModel, toCAM);
            }
            return result;
        }

        private bool SetSimpleHoleDimension(SolidEdgePart_VALRETIA.Model model, bool toCAM)
        {
            SolidEdgePart_VALRETIA.HoleData curHoleData = null;

            // Scans the model's holes for the first whose SystemName equals HoleSystemName. If
            // none matches, or the collection is empty or null, the result is false.
            if (model.Holes != null && model.Holes.Count > 0)
            {
                foreach (SolidEdgePart_VALRETIA.Hole curHole in model.Holes)
                {
                    if (curHole.SystemName == HoleSystemName)
                    {
                        curHoleData = curHole.HoleData as SolidEdgePart_VALRETIA.HoleData;
                        break;
                    }
                }

                if (curHoleData != null)
                {
                    // no rounding needed, inside mindmax-limits
                    if (toCAM)
                        curHoleData.HoleDiameter = CamRoundedValue;
                    else
                        curHoleData.HoleDiameter = NominalValue;
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// For a user-defined pattern only the first input feature is edited, so the pattern copies
        /// pick up the new diameter through their source hole.
        /// </summary>
        private bool SetUserPatternHoleDimension(SolidEdgePart_VALRETIA.Model model, bool toCAM)
        {
            SolidEdgePart_VALRETIA.UserDefinedPattern curPattern = null;
            // An empty object array is created because GetInputFeatures fills it through a ref
            // parameter.
            System.Array patternHoles = System.Array.CreateInstance(typeof(System.Object), 0);
            SolidEdgePart_VALRETIA.Hole curHole = null;
            SolidEdgePart_VALRETIA.HoleData curHoleData = null;

            if (model.UserDefinedPatterns != null && model.UserDefinedPatterns.Count > 0)
            {
                foreach (SolidEdgePart_VALRETIA.UserDefinedPattern pattern in model.UserDefinedPatterns)
                {
                    if (pattern.SystemName == HoleSystemName)
                    {
                        curPattern = pattern;
                        break;
                    }
                }

                if (curPattern != null)
                {
                    curPattern.GetInputFeatures(ref patternHoles);
                    if (patternHoles.Length > 0)
                    {
                        // If the first input feature is not a Hole, the cast yields null and the
                        // method returns false without trying later features.
                        curHole = patternHoles.GetValue(0) as SolidEdgePart_VALRETIA.Hole;
                        if (curHole != null)
                            curHoleData = curHole.HoleData as SolidEdgePart_VALRETIA.HoleData;
                        if (curHoleData != null)
                        {
                            // no rounding needed, inside mindmax-limits
                            if (toCAM)
                                curHoleData.HoleDiameter = CamRoundedValue;
                            else
                                curHoleData.HoleDiameter = NominalValue;
                            return true;
                        }
                    }
                }
            }
            return false;
        }
    }
}
