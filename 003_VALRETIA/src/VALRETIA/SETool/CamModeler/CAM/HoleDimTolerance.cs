/*
 * Wraps one Solid Edge hole-diameter dimension as a Tolerance, copying its name, value, units,
 * class and limits from an SEDimToleranceInfo and attaching a HoleDimCamAction. A null dimension
 * leaves the object in an error state with no CAM action. After construction, SetHoleProperties
 * links it to its hole feature and can add an error text found while matching the hole.
 */
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SETool.Common;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class HoleDimTolerance : Tolerance
    {
        private VALRETIA.SolidEdge.Basic.SEDimToleranceInfo _dimToleranceInfo;

        private HoleDimTolerance()
        {
        }

        public HoleDimTolerance(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, bool isHoleUserPattern, ModelOptions modOptions, Messages userMessages)
        {
            _errorMessage = "";
            // Error state: only _dimToleranceInfo and the message are set, and CamAction stays
            // null, so code reading CamAction must not be reached for this object.
            if (SEDim == null)
            {
                _dimToleranceInfo = new VALRETIA.SolidEdge.Basic.SEDimToleranceInfo(null, false);
                _errorMessage = "This is no Dimension";
                _camAction = null;  // no CAM-Action at errorState
                return;
            }
            _dimToleranceInfo = new VALRETIA.SolidEdge.Basic.SEDimToleranceInfo(SEDim, true);
            Name = _dimToleranceInfo.DisplayName;
            SystemName = _dimToleranceInfo.SystemName;
            Value = _dimToleranceInfo.Value;
            MKSValue = _dimToleranceInfo.InternalValue;
            IsAngular = _dimToleranceInfo.IsAngular;
            DimStatus = SEDim.StatusOfDimension;
            UnitType = _dimToleranceInfo.DimUnits;
            // Angular and linear dimensions get different converters, and the converter drives
            // every later conversion from MKS values.
            if (_dimToleranceInfo.IsAngular)
            {
                DimUnit = _dimToleranceInfo.AngularUnitType;
                UnitConverter = new VALRETIA.SETool.CamModeler.Converter.AngleValueConverter(DimUnit);
            }
            else
            {
                DimUnit = _dimToleranceInfo.LinearUnitType;
                UnitConverter = new VALRETIA.SETool.CamModeler.Converter.DistanceValueConverter(DimUnit);
            }
            ToleranceClass = _dimToleranceInfo.HasClass ? _dimToleranceInfo.Class : "";
            // Limits are taken only when a tolerance or class exists; otherwise both are 0.0, so
            // the lower-over-upper check in ValidateDim cannot fire.
            ToleranceUpper = _dimToleranceInfo.HasTolerance || _dimToleranceInfo.HasClass ? _dimToleranceInfo.UpperTol : 0.0;
            ToleranceLower = _dimToleranceInfo.HasTolerance || _dimToleranceInfo.HasClass ? _dimToleranceInfo.LowerTol : 0.0;
            HasClass = _dimToleranceInfo.HasClass;
            HasTolerance = _dimToleranceInfo.HasTolerance;
            IsDriving = _dimToleranceInfo.IsDriving;

            // The action's constructor reads HasClass, HasTolerance and HasError, so those flags
            // are set first. ValidateDim has not run yet at this point.
            _camAction = new HoleDimCamAction(this, SEDim, modOptions, userMessages);

            // Formula defaults to "" in the base class and is not set here. The check applies only
            // in GenerateInPlace mode, and when it trips the status validation is skipped.
            if (Formula != "" && _camAction.IsCamUsable && modOptions.GenerateMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                _hasError = true;
                _errorMessage = modOptions.DimToleranceErrorText2;
                return;
            }
            ValidateDim(_dimToleranceInfo, DimStatus, modOptions);      // has error if status not normal
        }

        public override CamWorker.EToleranceType ElementType
        {
            get { return CamWorker.EToleranceType.HoleDim; }
        }

        /// <summary>
        /// SEDim only acts as a presence check: when null, only the error text can take effect.
        /// </summary>
        internal void SetHoleProperties(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, ModelOptions MOptions, bool isHole, bool isHoleUserPattern, string holeName, string holeSystemName, string errorText)
        {
            if (SEDim != null)
            {
                if (isHoleUserPattern)
                    isHole = true;      // should always be true for userpattern
                (CamAction as HoleDimCamAction).SetHoleInformation(isHole, isHoleUserPattern, holeName, holeSystemName);
                ElementName = holeName;
                ElementSystemName = holeSystemName;
            }
            // A non-empty errorText replaces any earlier error message.
            if (errorText != "")
            {
                _hasError = true;
                _errorMessage = errorText;
            }
        }
    }
}
