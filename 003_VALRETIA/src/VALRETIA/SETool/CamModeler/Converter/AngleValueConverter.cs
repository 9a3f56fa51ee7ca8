#region Using directives

using System;
using VALRETIA.Framework.Text;

#endregion


namespace VALRETIA.SETool.CamModeler.Converter
{
    /// <summary>
    /// Converter of angle values rad<->degree
    /// </summary>
    class AngleValueConverter : ScalarConverter
    {
        /// <summary> Dimension display preferences </summary>
        enum DimAngularUnitConstants
        {
            igDimStyleAngularDegMinSec = 1,     // Degrees, minutes, seconds (0°0'0.00'')
            igDimStyleAngularRadians = 2,       // Radians
            igDimStyleAngularDegrees = 3        // Degrees (0.0000°)
        };

        private bool _showZeros = true;

        /// <summary>
        /// Universal angle converter
        /// </summary>
        /// <param name="angleDimUnit">Drawing angle units (DimAngularUnitConstants)</param>
        public AngleValueConverter(int angleDimUnit)
        {
            _valueFactor = GetFactor(angleDimUnit, out _unitSymbol);
        }


        /// <summary>
        /// Returns a string containing this angle value as a rounded degree value followed by the unit indicator '°'.
        /// </summary>
        /// <param name="decimals">amount of decimal digits</param>
        /// <param name="showUnit"> =true: shows unit ° after round value, =false: no unit is written</param>
        /// <returns></returns>
        public override string ValueToString(double value, int decimals, bool showUnit)
        {
            return FormatValueEx(value, showUnit, decimals, _showZeros);
        }

        /// <summary>
        /// convert unit
        /// </summary>
        /// <param name="AngUnits"> angular dimension unit constants</param>
        /// <param name="UnitName"></param>
        private double GetFactor(int AngUnits, out string UnitName)
        {
            switch ((DimAngularUnitConstants)AngUnits)
            {
                case DimAngularUnitConstants.igDimStyleAngularDegrees: // rad * 1.yy = ° 
                    UnitName = "°";
                    return 57.2957795130823209;
                case DimAngularUnitConstants.igDimStyleAngularRadians: // 
                    UnitName = "rad";
                    return 1.0;
                case DimAngularUnitConstants.igDimStyleAngularDegMinSec:
                    UnitName = "°";
                    return 57.2957795130823209;
                default:
                    UnitName = "°";
                    return 57.2957795130823209;
            }
        }

    }
}
