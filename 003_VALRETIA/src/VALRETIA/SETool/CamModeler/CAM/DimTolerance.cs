/*
 * Builds a tolerance record from one Solid Edge dimension. It copies name, values, units, PMI
 * state, tolerance class and limits from an SEDimToleranceInfo, and chooses an angle or distance
 * unit converter. It classifies the dimension by its system name and dimension type. It then
 * creates its own DimCamAction, so the flags that action reads are filled in first. A dimension
 * with a formula that would be CAM-usable in in-place mode is marked as an error and skips
 * ValidateDim.
 */
using VALRETIA.SETool.CamModeler.CAM;
using VALRETIA.SETool.Common;
using VALRETIA.SolidEdge.Basic;
using VALRETIA.SolidEdge.Constants;
using SolidEdgeFrameworkSupport_VALRETIA;
using DimTypeConstants = VALRETIA.SolidEdge.Constants.DimTypeConstants;

namespace VALRETIA.SETool.CamModeler.CAM
{
	internal class DimTolerance : Tolerance
	{
        /// <summary>
        /// Result of GetFeatureFromSystemName. NoFeature means the system name does not split into
        /// three parts, Feature means a listed feature prefix, and FeatureSkip means any other
        /// prefix.
        /// </summary>
        private enum EDimFeature
		{
			NoFeature,
			Feature,
			FeatureSkip
		}

		readonly SEDimToleranceInfo _dimToleranceInfo;
		readonly DimTolerance.EDimFeature _dimFeature;

		private DimTolerance() :base()
		{
		}

        public DimTolerance(Dimension seDim, ModelOptions modOptions, Messages userMessages)
			: base()
		{
            _errorMessage = "";
            // A null dimension yields empty info, an error message and no CAM action, and the
            // constructor returns before any other property is set.
            if (seDim==null)
            {
                this._dimToleranceInfo = new SEDimToleranceInfo(null, false);
                this._errorMessage = "This is no Dimension";
                this._camAction = null;
                return;
            }
            this._dimToleranceInfo = new SEDimToleranceInfo(seDim, true);
    		this.Name = this._dimToleranceInfo.DisplayName;
            this.SystemName = this._dimToleranceInfo.SystemName;
            this.Value = this._dimToleranceInfo.Value;
            this.MKSValue = this._dimToleranceInfo.InternalValue;
            IsAngular = _dimToleranceInfo.IsAngular;
            this.DimStatus = seDim.StatusOfDimension;

			this.UnitType = this._dimToleranceInfo.DimUnits;
            // Angular dimensions get an angle converter and all others a distance converter, each
            // built from the unit chosen here.
            if (this._dimToleranceInfo.IsAngular)
            {
				this.DimUnit = this._dimToleranceInfo.AngularUnitType;
                UnitConverter = new Converter.AngleValueConverter(this.DimUnit);
			}
			else
			{
				this.DimUnit = this._dimToleranceInfo.LinearUnitType;
                UnitConverter = new Converter.DistanceValueConverter(this.DimUnit);
			}
			this.IsPMI = this._dimToleranceInfo.IsPMI;
			if (this.IsPMI)
			{
				this.IsPMIVisible = !seDim.HidePMI;
			}

            this.ToleranceClass = _dimToleranceInfo.HasClass ? this._dimToleranceInfo.Class : "";
            // Limits are kept only when the dimension has a tolerance or a class; otherwise both
            // are zero.
            this.ToleranceUpper = (this._dimToleranceInfo.HasTolerance || this._dimToleranceInfo.HasClass) ? this._dimToleranceInfo.UpperTol : 0.0;
            this.ToleranceLower = (this._dimToleranceInfo.HasTolerance || this._dimToleranceInfo.HasClass) ? this._dimToleranceInfo.LowerTol : 0.0;

			if (seDim.Formula != null)
			{
				this.Formula = seDim.Formula;
			}

			this.HasClass = this._dimToleranceInfo.HasClass;
			this.HasTolerance = this._dimToleranceInfo.HasTolerance;
            this.IsDriving = this._dimToleranceInfo.IsDriving;

			this._dimFeature = this.GetFeatureFromSystemName(this._dimToleranceInfo.SystemName);

			// HasClass, HasTolerance, IsDriving and IsPMI must be assigned before this line,
			// because the DimCamAction constructor reads them.
			this._camAction = new DimCamAction(this, seDim, modOptions, userMessages);

            // A formula-driven dimension that CAM could change while generating in place is
            // flagged as an error, and ValidateDim is not run.
            if (this.Formula != "" && this._camAction.IsCamUsable  && modOptions.GenerateMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                this._hasError = true;
                this._errorMessage = modOptions.DimToleranceErrorText2;
                return;
            }
            ValidateDim(this._dimToleranceInfo, this.DimStatus, modOptions);
        }

        public override CamWorker.EToleranceType ElementType
        {
            get
            {
                return GetDimType();
            }
        }
        public bool IsPMIVisible
		{
			get;
			private set;
		}


		/// <summary>
		/// A feature classification takes precedence over the dimension type, and FeatureSkip maps
		/// to Unknown. Otherwise the type constant is mapped: coordinate and ordinate both become
		/// CoordDim, and any unlisted type falls back to LinDim.
		/// </summary>
		private CamWorker.EToleranceType GetDimType()
		{
			if (this._dimFeature == DimTolerance.EDimFeature.Feature)
				return CamWorker.EToleranceType.FeatureDim;

			if (this._dimFeature == DimTolerance.EDimFeature.FeatureSkip)
				return CamWorker.EToleranceType.Unknown;

			CamWorker.EToleranceType type = CamWorker.EToleranceType.LinDim;
			switch (this._dimToleranceInfo.DimType)
			{
				case DimTypeConstants.igCoordinateDim:
					type = CamWorker.EToleranceType.CoordDim;
					break;
				case DimTypeConstants.igLinearDim:
					type = CamWorker.EToleranceType.LinDim;
					break;
				case DimTypeConstants.igDiameterDim:
				case DimTypeConstants.igFixedDiameterDim:
					type = CamWorker.EToleranceType.DiamDim;
					break;
				case DimTypeConstants.igRadialDim:
					type = CamWorker.EToleranceType.RadialDim;
					break;
				case DimTypeConstants.igOrdinateDim:
					type = CamWorker.EToleranceType.CoordDim;
					break;
				case DimTypeConstants.igAngularDim:
					type = CamWorker.EToleranceType.AngleDim;
					break;
				default:
					break;
			}
            return type;
		}

		/// <summary>
		/// Splits the name on underscores and needs exactly three parts. For example, "Hole_12_Dim"
		/// gives the prefix "hole", so both element names become "Hole_12" and the result is
		/// Feature. "Loft_12_Dim" gives FeatureSkip, and a name with two or four parts gives
		/// NoFeature with both element names empty.
		/// </summary>
		private DimTolerance.EDimFeature GetFeatureFromSystemName(string DimSystemName)
		{
			this.ElementName = "";
			this.ElementSystemName = "";
			//'Loft_114201_Dim_1
			string[] temps = DimSystemName.Split('_');
			if (temps.Length != 3)
			{
				return EDimFeature.NoFeature;
			}

			string tempElement = temps[0].ToLower();

			switch (tempElement)
			{
				case "face":
				case "hole":
				case "round":
				case "chamfer":
				case "extrudedcutout":
				case "extrudedprotrusion":
				case "thinwall":
				case "thicken":
				case "webnetwork":
				case "lip":
				case "rib":
				case "refplane":
				case "mountingboss":
					this.ElementSystemName = temps[0] + "_" + temps[1];
					this.ElementName = this.ElementSystemName;
					return EDimFeature.Feature;
			}
            return EDimFeature.FeatureSkip;
		}
	}
}
