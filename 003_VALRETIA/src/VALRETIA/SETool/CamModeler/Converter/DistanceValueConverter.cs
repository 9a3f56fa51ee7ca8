#region Using directives

using System;
using VALRETIA.Framework.Text;

#endregion


namespace VALRETIA.SETool.CamModeler.Converter
{
    /// <summary>
    /// Converter of length mm<->inch
    /// </summary>
    /// <remarks>
    /// ! no Nls as the class is not expected to be created once in a Solid Edge session. Create a new converter if NLS is about to change.
    /// </remarks>
    class DistanceValueConverter : ScalarConverter
    {
        /// <summary> Dimension display preferences </summary>
        enum DimLinearUnitConstants
        {
            igDimStyleLinearFtIn = 1,           // Feet-inches (ft'-in")     
            igDimStyleLinearMeters = 2,         // Meters  
            igDimStyleLinearMM = 3,             // Millimeters (mm)
            igDimStyleLinearCM = 4,             // Centimeters   
            igDimStyleLinearInches = 5,         // Inches (in)  
            igDimStyleLinearFeet = 6            // Feet (ft)    
        };

        private bool _showZeros = true;

        /// <summary>
        /// Universal length converter
        /// </summary>
        /// <param name="distanceDimUnit">Drawing length units (DimLinearUnitConstants)</param>
        public DistanceValueConverter(int distanceDimUnit)
        {
            _valueFactor = GetFactor(distanceDimUnit, out _unitSymbol);
        }

        public override string ValueToString(double value, int decimals, bool showUnit)
        {
            return FormatValueEx(value, showUnit, decimals, _showZeros);
        }

        /// <summary>
        /// convert unit
        /// </summary>
        /// <param name="linearUnits"> linear dimension unit constants</param>
        /// <param name="unitName"></param>
        private double GetFactor(int linearUnits, out string unitName)
        {
            unitName = "";
            switch ((DimLinearUnitConstants)linearUnits)
            {
                case DimLinearUnitConstants.igDimStyleLinearMM: // standard mm
                    unitName = "mm";
                    return 1000.0d;

                case DimLinearUnitConstants.igDimStyleLinearInches:
                    unitName = "in";
                    return 39.3700787401574803;

                case DimLinearUnitConstants.igDimStyleLinearCM:
                    unitName = "cm";
                    return 100.0;
                case DimLinearUnitConstants.igDimStyleLinearMeters:
                    unitName = "m";
                    return 1.0;

                case DimLinearUnitConstants.igDimStyleLinearFeet: // 
                    unitName = "ft";
                    return 3.2808399;

                case DimLinearUnitConstants.igDimStyleLinearFtIn:
                    unitName = "ft";
                    return 3.2808399;

                default:
                    unitName = "mm";
                    return 1000.0d;
            }
        }
    }
}
