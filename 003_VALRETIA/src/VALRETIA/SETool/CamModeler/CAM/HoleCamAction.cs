/*
 * Applies CAM or nominal values to one toleranced parameter of a Solid Edge hole feature, chosen
 * by the parent's HoleToleranceType. Each document operation first finds the Hole by
 * ElementSystemName. It looks either among the first model's holes or, for pattern holes, at the
 * first input feature of a user-defined pattern. SetValue and RemoveTolerance then map the
 * tolerance type to the matching Hole or HoleData property, and CAM attributes are written to or
 * cleared from the hole's HoleData. _hasNominalValue flips on each write just as in the dimension
 * action, but ChangeValue has no exception handler, so failures while writing propagate to its
 * caller.
 */
using log4net;
using VALRETIA.SETool.CamModeler.Converter;
using VALRETIA.SETool.Common;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using System;

namespace VALRETIA.SETool.CamModeler.CAM
{
	internal class HoleCamAction : CamAction
	{
        private ILog _logger;
        /// <summary>
        /// Same object as ParentTolerance, typed as HoleTolerance. Its HoleToleranceType selects
        /// which hole parameter every method below reads or writes.
        /// </summary>
        HoleTolerance _holeTolerance;

        public HoleCamAction(HoleTolerance tolerance, HoleData seHoleData, bool isPattern, ModelOptions modelOptions, Messages userMessages)
            : base(tolerance, modelOptions, userMessages)
        {
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            this._holeTolerance = this.ParentTolerance as HoleTolerance;
            // Decides how every lookup finds the Hole: through a user-defined pattern when true,
            // directly among the model's holes otherwise.
            this.IsHoleUserPattern = isPattern;

            ToolOptionValues.ETypeOfCalculation theType;

            // Reads the CAM attributes for this tolerance type from the hole data, and returns
            // whether any were found.
            HasCamAttribute = CamAttributesHole.ReadAttributes(seHoleData, tolerance.HoleToleranceType, ref this._hasNominalValue, ref this._nominalValue,
                                                            ref this._decimalsRound, ref this._orderNumber, out theType);
            if (HasCamAttribute)
            {
                // A stored nominal value on a hole parameter that now has neither class nor
                // tolerance has its attributes removed. The values already read into the fields
                // are kept.
                if (HasNominalValue && !this.ParentTolerance.HasClass && !this.ParentTolerance.HasTolerance)
                    CamAttributesHole.ClearAttributes(seHoleData, tolerance.HoleToleranceType);
                CalculationType = theType;
            }

            // In part-copy mode hole actions are always unusable, and _enabled is not touched.
            // Otherwise, usability is raised only for toleranced or classed holes and then dropped
            // on error, and _enabled is reset.
            if (CamGenerateMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                IsCamUsable = false;
            }
            else
            {
                if (this._holeTolerance.HasTolerance || this._holeTolerance.HasClass)
                    IsCamUsable = true;

                if (this._holeTolerance.HasError)
                    IsCamUsable = false;
                this._enabled = false;
            }
        }

        public bool IsHoleUserPattern
        {
            get;
            private set;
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
        /// Nothing is prepared for holes; always returns true.
        /// </summary>
        public override bool PrepareCamElement(SolidEdgeDocument seDoc)
        {
            return true;
        }

        public override bool ChangeValue(SolidEdgeDocument seDoc, bool useCamValue, bool removeTolerances, bool forceDriving)
        {
            bool success = false;
            // noCalc counts as success and nothing is written.
            if (this.CalculationType == ToolOptionValues.ETypeOfCalculation.noCalc)
                return true;

            // After a CAM write, _hasNominalValue is false, so a repeated CAM write without a
            // revert in between returns false here.
            if (useCamValue && !HasNominalValue)
                return success;

            Hole thisHole = null;
            // For pattern holes, a missing pattern shows HoleNotFound. A pattern whose first input
            // is not a Hole gives null without any message, and the method then returns false.
            if (this.IsHoleUserPattern)
            {
                UserDefinedPattern thePattern = GetHolePatternByName(seDoc, this.ElementSystemName);
                thisHole = GetHoleFromPattern(thePattern);
            }
            else
                thisHole = GetHoleByName(seDoc, this.ElementSystemName);

            if (thisHole == null)
                return success;

            if (useCamValue)
            {
                _logger.InfoFormat("Do set CAM value: {0}={1} m", Name, CamRoundedValue);

                // Tolerances are switched off before the new value is written. An unmapped
                // tolerance type makes RemoveTolerance or SetValue throw ArgumentException, which
                // is not caught here.
                if (removeTolerances)
                    RemoveTolerance(thisHole, this._holeTolerance.HoleToleranceType);
                SetValue(CamRoundedValue, thisHole, _holeTolerance.HoleToleranceType);
                // Passes false in the flag that SetCamInfos sets to true.
                CamAttributesHole.WriteAttributes((HoleData)thisHole.HoleData, this._holeTolerance.HoleToleranceType, false,
                                                  NominalValue, DecimalsRound, OrderNumber, CalculationType);
                HasCamAttribute = true;

                this.ParentTolerance.UpdateValue(CamRoundedValue);
                // Marks the parameter as holding the CAM value, which blocks the next CAM write
                // until a revert.
                this._hasNominalValue = false;
                success = true;
            }
            else
            {
                _logger.InfoFormat("Do set nominal value: {0}={1} m", Name, NominalValue);
                // The revert writes the nominal value and clears the attributes, but does not
                // restore tolerances removed by an earlier CAM write.
                SetValue(NominalValue, thisHole, _holeTolerance.HoleToleranceType);
                CamAttributesHole.ClearAttributes((HoleData)thisHole.HoleData, this._holeTolerance.HoleToleranceType);
                HasCamAttribute = false;
                this.ParentTolerance.UpdateValue(NominalValue);
                this._hasNominalValue = true;
                success = true;
            }
            return success;
        }

        /// <summary>
        /// Stores CAM attributes on the hole without changing its value. Fails only when the hole
        /// cannot be found.
        /// </summary>
        public override bool SetCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            Hole thisHole = null;
            if (this.IsHoleUserPattern)
            {
                UserDefinedPattern thePattern = GetHolePatternByName(seDoc, ElementSystemName);
                thisHole = GetHoleFromPattern(thePattern);
            }
            else
                thisHole = GetHoleByName(seDoc, ElementSystemName);

            if (thisHole == null)
                return false;

            CamAttributesHole.WriteAttributes((HoleData)thisHole.HoleData, this._holeTolerance.HoleToleranceType, true,
                                                  NominalValue, DecimalsRound, OrderNumber, CalculationType);
            HasCamAttribute = true;
            return true;
        }

        /// <summary>
        /// Drops the CAM attributes for this tolerance type without changing the hole's value.
        /// Fails only when the hole cannot be found.
        /// </summary>
        public override bool ClearCamInfos(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc)
        {
            Hole thisHole = null;
            if (this.IsHoleUserPattern)
            {
                UserDefinedPattern thePattern = GetHolePatternByName(seDoc, ElementSystemName);
                thisHole = GetHoleFromPattern(thePattern);
            }
            else
                thisHole = GetHoleByName(seDoc, ElementSystemName);

            if (thisHole == null)
                return false;

            CamAttributesHole.ClearAttributes((HoleData)thisHole.HoleData, this._holeTolerance.HoleToleranceType);
            HasCamAttribute = false;
            return true;
        }

        /// <summary>
        /// Works only on part documents. Any other document type, or no matching hole, shows
        /// HoleNotFound and returns null.
        /// </summary>
        private Hole GetHoleByName(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc, string holeName)
        {
            Hole theHole = null;
            PartDocument partDoc = seDoc as PartDocument;
            if (partDoc != null)
                theHole = GetHoleByName(partDoc, holeName);
            
            if (theHole == null)
            {
                UserMessages.Show("HoleNotFound", Common.Messages.ESeverity.Error, "Messages", holeName);
            }
            return theHole;
        }

        /// <summary>
        /// Pattern counterpart of the lookup above, with the same message on failure and the same
        /// part-document-only rule.
        /// </summary>
        private UserDefinedPattern GetHolePatternByName(SolidEdgeFramework_VALRETIA.SolidEdgeDocument seDoc, string holeName)
        {
            UserDefinedPattern theHole = null;
            PartDocument partDoc = seDoc as PartDocument;
            if (partDoc != null)
                theHole = GetHolePatternByName(partDoc, holeName);

            if (theHole == null)
            {
                UserMessages.Show("HoleNotFound", Messages.ESeverity.Error, "Messages", holeName);
            }
            return theHole;
        }
        /// <summary>
        /// Searches only the first model of the part, comparing SystemName exactly and
        /// case-sensitively; the first match wins. No models, a null Holes collection or any
        /// exception during the search gives null.
        /// </summary>
        private Hole GetHoleByName(SolidEdgePart_VALRETIA.PartDocument seDoc, string holeName)
        {
            Hole theHole = null;
            try
            {
                Models partModels = seDoc.Models;
                Model theModel = null;
                if (partModels.Count > 0)
                {
                    theModel = partModels.Item(1);

                    if (theModel.Holes == null)
                        return theHole;
                    foreach (Hole thisHole in theModel.Holes)
                    {
                        if (thisHole.SystemName == holeName)
                        {
                            theHole = thisHole;
                            break;
                        }
                    }
                }
            }
            catch
            { }
            return theHole;
        }

        /// <summary>
        /// Same search as GetHoleByName but over the first model's UserDefinedPatterns, with the
        /// same null results on no match or exception.
        /// </summary>
        private UserDefinedPattern GetHolePatternByName(SolidEdgePart_VALRETIA.PartDocument seDoc, string holeName)
        {
            UserDefinedPattern theHole = null;
            try
            {
                Models partModels = seDoc.Models;
                Model theModel = null;
                if (partModels.Count > 0)
                {
                    theModel = partModels.Item(1);

                    if (theModel.UserDefinedPatterns == null)
                        return theHole;
                    foreach (UserDefinedPattern thisHole in theModel.UserDefinedPatterns)
                    {
                        if (thisHole.SystemName == holeName)
                        {
                            theHole = thisHole;
                            break;
                        }
                    }
                }
            }
            catch
            { }
            return theHole;
        }

        /// <summary>
        /// GetInputFeatures fills the array passed by reference, and only element 0 is used as the
        /// pattern's hole. An empty array, a first element that is not a Hole, or an exception
        /// gives null.
        /// </summary>
        private Hole GetHoleFromPattern(UserDefinedPattern holePattern)
        {
            Hole theHole = null;
            if (holePattern == null)
                return theHole;
            try
            {
                Array InputFeatures = Array.CreateInstance(typeof(object), 0);
                holePattern.GetInputFeatures(ref InputFeatures);
                if (InputFeatures.Length == 0)
                    return theHole;

                theHole = InputFeatures.GetValue(0) as Hole;

            }
            catch
            { }
            return theHole;
        }

        /// <summary>
        /// Writes newValue to the property for the tolerance type. FiniteDepth goes to the Hole
        /// itself and all other types go to its HoleData. If HoleData is not a HoleData, nothing is
        /// written, not even for FiniteDepth.
        /// </summary>
        private void SetValue(double newValue, Hole thisHole, HoleTolerance.EHoleToleranceType holeToleranceType)
        {
            HoleData theHoleData = thisHole.HoleData as HoleData;
            if (theHoleData == null)
                return;

            switch (holeToleranceType)
            {
                case HoleTolerance.EHoleToleranceType.Diameter:
                    theHoleData.HoleDiameter = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.FiniteDepth:
                    thisHole.Depth = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterBoreDiameter:
                    theHoleData.CounterboreDiameter = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterBoreDepth:
                    theHoleData.CounterboreDepth = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterSinkDiameter:
                    theHoleData.CountersinkDiameter = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.Head_Clearance:
                    theHoleData.HeadClearance = newValue;
                    break;
                case HoleTolerance.EHoleToleranceType.TreadDepth:
                    theHoleData.ThreadDepth = newValue;
                    break;
                default:
                    throw new ArgumentException("Unknown tolerance type.");

            }
        }
        /// <summary>
        /// Sets to 0 the tolerance-applied flag of the same parameter that SetValue writes;
        /// TreadDepth uses the thread taper depth flag. If HoleData is not a HoleData, nothing
        /// changes.
        /// </summary>
        private void RemoveTolerance(Hole thisHole, HoleTolerance.EHoleToleranceType holeToleranceType)
        {
            HoleData theHoleData = thisHole.HoleData as HoleData;
            if (theHoleData == null)
                return;

            switch (holeToleranceType)
            {
                case HoleTolerance.EHoleToleranceType.Diameter:
                    theHoleData.IsHoleDiameterToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.FiniteDepth:
                    theHoleData.IsHoleDepthToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterBoreDiameter:
                    theHoleData.IsCounterBoreDiameterToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterBoreDepth:
                    theHoleData.IsCounterBoreDepthToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.CounterSinkDiameter:
                    theHoleData.IsCounterSinkDiameterToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.Head_Clearance:
                    theHoleData.IsHeadClearanceToleranceApplied = 0;
                    break;
                case HoleTolerance.EHoleToleranceType.TreadDepth:
                    theHoleData.IsThreadTaperDepthToleranceApplied = 0;
                    break;
                default:
                    throw new ArgumentException("Unknown tolerance type.");

            }
        }

    }
}
