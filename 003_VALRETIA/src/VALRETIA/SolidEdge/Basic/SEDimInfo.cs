/*
 * Reads a Solid Edge dimension once, in the constructor, into plain values: its names, its value
 * in database units and, through a converter chosen by its kind, in display units, plus its
 * style's unit codes, its PMI and driving flags and a coarse kind. Read is virtual, so
 * SEDimToleranceInfo reads more after base.Read. A failure in Read is logged and sets DimError,
 * keeping whatever was read before it.
 */
using System;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SETool.CamModeler.Converter;
using DimTypeConstants = VALRETIA.SolidEdge.Constants.DimTypeConstants;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>What a Solid Edge dimension holds: names, value in database and display units, units, kind,
    /// driving or driven, PMI.</summary>
    public class SEDimInfo
    {
        private static readonly log4net.ILog _logger = log4net.LogManager.GetLogger(typeof(SEDimInfo));

        public static bool ShowTrailingZeros { get; set; }

        /// <summary>Reads the dimension when readNow is set; without a dimension all stays empty.</summary>
        public SEDimInfo(Dimension dim, bool readNow)
        {
            // Without a dimension, or with readNow false, every property keeps its default: empty
            // names, zero values and no error.
            if (dim == null || !readNow) return;
            try
            {
                Read(dim);
            }
            catch (Exception ex)
            {
                // DisplayName is whatever Read set before the failure, and "" when reading the
                // name itself failed.
                _logger.Error("Cannot read dimension " + DisplayName, ex);
                DimError = true;
            }
        }

        public string DisplayName { get; private set; } = "";
        public string SystemName { get; private set; } = "";
        /// <summary>In display units (mm, in, degrees ...).</summary>
        public double Value { get; private set; }
        /// <summary>In database units (metres, radians).</summary>
        public double InternalValue { get; private set; }
        public bool IsAngular { get; private set; }
        /// <summary>1 linear, 2 angular.</summary>
        public int DimUnits { get; private set; }
        /// <summary>Dimension style unit codes: linear 1 ft-in, 2 m, 3 mm, 4 cm, 5 in, 6 ft; angular 1 deg-min-sec, 2 rad, 3 deg.</summary>
        public int LinearUnitType { get; private set; }
        public int AngularUnitType { get; private set; }
        public bool IsPMI { get; private set; }
        public bool IsDriving { get; private set; }
        public DimTypeConstants DimType { get; private set; }
        /// <summary>The dimension could not be read.</summary>
        public bool DimError { get; private set; }

        /// <summary>Display units from and to database units.</summary>
        internal IUnitValueConverter Converter { get; private set; }

        /// <summary>
        /// Called from the base constructor, so an override runs before the subclass constructor
        /// body and must not rely on anything that body sets.
        /// </summary>
        protected virtual void Read(Dimension dim)
        {
            DisplayName = dim.Name;
            SystemName = dim.SystemName;
            InternalValue = dim.Value;
            var type = dim.DimensionType;
            // Only angular and arc-angle dimensions count as angles; radial and diameter types are
            // converted as distances.
            IsAngular = type == SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular
                     || type == SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeArcAngle;
            DimUnits = IsAngular ? 2 : 1;
            LinearUnitType = dim.Style.LinearUnits;
            AngularUnitType = dim.Style.AngularUnits;
            // Angles are converted by the style's angular unit code and distances by its linear
            // one. The converter is kept in Converter so that SEDimToleranceInfo can put class
            // deviations into the same display units.
            Converter = IsAngular ? (IUnitValueConverter)new AngleValueConverter(AngularUnitType) : new DistanceValueConverter(LinearUnitType);
            Value = Converter.ValueFromMKSValue(InternalValue);
            IsPMI = dim.IsPMI;
            IsDriving = dim.Constraint;
            DimType = KindOf(type);
        }

        /// <summary>
        /// Folds the Solid Edge types into five kinds: radial; diameter (radial, circular and
        /// symmetric diameter); coordinate; angular (angular and arc angle); and linear for every
        /// other type. For example, igDimTypeSymmetricDiameter gives igDiameterDim.
        /// </summary>
        private static DimTypeConstants KindOf(SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants type)
        {
            switch (type)
            {
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial: return DimTypeConstants.igRadialDim;
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter:
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter:
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeSymmetricDiameter: return DimTypeConstants.igDiameterDim;
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCoordinate: return DimTypeConstants.igCoordinateDim;
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular:
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeArcAngle: return DimTypeConstants.igAngularDim;
                default: return DimTypeConstants.igLinearDim;
            }
        }
    }
}
