/*
 * Represents one measurable property of a hole feature, such as its diameter or one of its depths,
 * as a Tolerance built straight from HoleData values rather than from a dimension. Values arrive
 * in MKS and are converted for display with a distance converter chosen from the hole's unit
 * system. Each instance creates a HoleCamAction for the hole and validates only the ordering of
 * its limits.
 */
using System;
using SolidEdgePart_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SETool.Common;
using VALRETIA.SolidEdge.Basic;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class HoleTolerance : Tolerance
    {
        internal EHoleToleranceType HoleToleranceType { get; private set; }

        private ModelOptions _modelOptions;

        /// <summary>
        /// Together with the hole's system name, this value forms the SystemName key, so each hole
        /// can have at most one tolerance per member.
        /// </summary>
        internal enum EHoleToleranceType
        {
            Diameter,
            FiniteDepth,
            CounterBoreDiameter,
            CounterBoreDepth,
            CounterSinkDiameter,
            Head_Clearance,
            TreadDepth,
        };

        private HoleTolerance()
        {
        }

        // Constructor for HoleTolerance
        // holeSystemName + toleranceType = key in toleranceList -> unique
        public HoleTolerance(SolidEdgePart_VALRETIA.HoleData seHoleData, string holeName, string holeSystemName, EHoleToleranceType toleranceType, string toleranceName, bool isPattern, double value,
            string holeToleranceClass, double holeToleranceUpper, double holesToleranceLower, ModelOptions modOptions, Messages userMessages)
        {
            // Example: holeName "H1", toleranceName "Depth" and type FiniteDepth with
            // holeSystemName "Hole_2" give Name "H1:Depth" and SystemName "Hole_2:FiniteDepth".
            _modelOptions = modOptions;
            Name = holeName + ":" + toleranceName;
            SystemName = holeSystemName + ":" + toleranceType.ToString();
            ElementName = holeName;
            ElementSystemName = holeSystemName;
            HoleToleranceType = toleranceType;
            MKSValue = value;
            IsAngular = false;
            DimStatus = SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimNormal;      // Not available here
            IsDriving = true;
            UnitType = 1;   // linear
            // Only metric and English units set DimUnit; any other unit leaves it at 0 for the
            // converter.
            if (seHoleData.Units == SolidEdgePart_VALRETIA.HoleDataUnitsConstants.igHoleDataUnitsMetric)
                DimUnit = 3;    // mm
            if (seHoleData.Units == SolidEdgePart_VALRETIA.HoleDataUnitsConstants.igHoleDataUnitsEnglish)
                DimUnit = 5;    // in
            UnitConverter = new VALRETIA.SETool.CamModeler.Converter.DistanceValueConverter(DimUnit);
            // The value and both limits come in as MKS and are stored converted. The raw value is
            // also kept in MKSValue.
            Value = UnitConverter.ValueFromMKSValue(MKSValue);
            ToleranceClass = holeToleranceClass;
            ToleranceUpper = UnitConverter.ValueFromMKSValue(holeToleranceUpper);
            ToleranceLower = UnitConverter.ValueFromMKSValue(holesToleranceLower);
            // Exactly one of the two flags is set: an empty class means the limits are plain
            // tolerances, otherwise the class is used.
            if (ToleranceClass == "")
                HasTolerance = true;
            else
                HasClass = true;

            _camAction = new HoleCamAction(this, seHoleData, isPattern, modOptions, userMessages);

            // This overload hides the base ValidateDim's status checks; the status passed is
            // always igDimNormal here and is not read.
            ValidateDim(DimStatus, modOptions);      // has error if status not normal
        }

        public override CamWorker.EToleranceType ElementType
        {
            get { return CamWorker.EToleranceType.HoleTolerance; }
        }

        protected void ValidateDim(DimStatusConstants dimStatus, ModelOptions modOptions)
        {
            // Example: upper 0.01 and lower 0.03 raise error text 3. Equal limits pass.
            if (ToleranceLower > ToleranceUpper)
            {
                _hasError = true;
                _errorMessage = modOptions.DimToleranceErrorText3;
            }
        }

        /// <summary>
        /// Same shape as HoleDimTolerance.SetHoleProperties, but it also appends the hole name to
        /// the display name.
        /// </summary>
        internal void SetHoleProperties(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, ModelOptions MOptions, bool isHole, bool isHoleUserPattern, string holeName, string holeSystemName, string errorText)
        {
            if (SEDim != null)
            {
                if (isHoleUserPattern)
                    isHole = true;      // should always be true for userpattern
                HoleDimCamAction thisAction = (HoleDimCamAction)CamAction;
                thisAction.SetHoleInformation(isHole, isHoleUserPattern, holeName, holeSystemName);
                // Example: "H1:Depth" with HoleName "H1" becomes "H1:Depth (H1)"; each call
                // appends again.
                Name = Name + " (" + thisAction.HoleName + ")";
            }
            if (errorText != "")
            {
                _hasError = true;
                _errorMessage = errorText;
            }
        }
    }
}
