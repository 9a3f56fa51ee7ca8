using System;
using System.Globalization;
using Microsoft.VisualBasic;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace VALRETIA.CAD.GeneralTolerances
{
    /// <summary>
    /// Gives a dimension (of a draft, a part, a sheet-metal part or an assembly) a general tolerance: its kind and
    /// nominal value in the tables' units, the ± deviations set as its tolerance, or its tolerance removed.
    /// </summary>
    public class DimensionChanger
    {
        /// <summary>Which table applies: lengths (also diameters), radii, angles; arc lengths and coordinate dimensions have none.</summary>
        public enum EDimensionType
        {
            Unsupported,
            Length,
            Radial,
            Angular
        }

        private readonly Dimension _dimension;

        public DimensionChanger(Dimension dimension)
        {
            _dimension = dimension;
            switch (dimension.DimensionType)
            {
                case DimTypeConstants.igDimTypeLinear:
                case DimTypeConstants.igDimTypeRadialDiameter:
                case DimTypeConstants.igDimTypeSymmetricDiameter:
                case DimTypeConstants.igDimTypeCircularDiameter:
                    DimensionType = EDimensionType.Length;
                    break;
                case DimTypeConstants.igDimTypeRadial:
                    DimensionType = EDimensionType.Radial;
                    break;
                case DimTypeConstants.igDimTypeAngular:
                case DimTypeConstants.igDimTypeArcAngle:
                    DimensionType = EDimensionType.Angular;
                    break;
                default:
                    DimensionType = EDimensionType.Unsupported;
                    break;
            }
        }

        public EDimensionType DimensionType { get; }

        /// <summary>The nominal value in mm, for angles in degrees (Solid Edge keeps metres and radians).</summary>
        public double DimensionValue =>
            DimensionType == EDimensionType.Angular ? _dimension.Value * 180.0 / Math.PI : _dimension.Value * 1000.0;

        /// <summary>Shows the dimension with its tolerance: upper deviation max, lower deviation min (mm, degrees).</summary>
        public void SetDimensionTolerance(double min, double max)
        {
            _dimension.DisplayType = DimDispTypeConstants.igDimDisplayUnilateral;
            _dimension.PrimaryUpperTolerance = Deviation(max);
            _dimension.PrimaryLowerTolerance = Deviation(min);
        }

        /// <summary>Shows the dimension with its nominal value only.</summary>
        public void RemoveDimensionTolerance()
        {
            _dimension.DisplayType = DimDispTypeConstants.igDimDisplayTypeNominal;
        }

        /// <summary>
        /// Shows (or hides) the 3D (PMI) dimensions of the active model, so that they can be picked; true when that
        /// changed their display, so that it can be set back.
        /// </summary>
        public static bool Visibility3DDimensions(SolidEdgeFramework_VALRETIA.Application application, bool show)
        {
            object document = application?.ActiveDocument;
            if (document == null) return false;
            PMI pmi;
            try
            {
                pmi = (PMI)Interaction.CallByName(document, "PMI", CallType.Get);
            }
            catch (Exception)
            {
                return false;
            }
            if (pmi == null || pmi.ShowDimensions == show) return false;
            pmi.ShowDimensions = show;
            return true;
        }

        private static string Deviation(double value)
        {
            return Math.Round(value, 6).ToString("+0.######;-0.######;0", CultureInfo.InvariantCulture);
        }
    }
}
