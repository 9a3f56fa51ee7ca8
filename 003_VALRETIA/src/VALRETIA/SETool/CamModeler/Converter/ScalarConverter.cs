using System;
using System.Text;

namespace VALRETIA.SETool.CamModeler.Converter
{
    /// <summary>
    /// Base converter for scalar values. 
    /// </summary>
    /// <remarks>Meter is used as SI unit, after SolidEdge MKS.</remarks>
    class ScalarConverter : IUnitValueConverter
    {
        /// <summary>
        /// String that indicates the converter unit.  E.g ' mm'.
        /// </summary>
        public string UnitSymbol { get { return _unitSymbol; } }

        /// <summary>
        /// Returns a mks value from this unit's value. The value returned is based on meters.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public double MKSValueFromValue(double value)
        {
            return value / _valueFactor;
        }

        /// <summary>
        /// Returns this unit's value from a given mks value. The mksValue passed must be based on meters. 
        /// </summary>
        /// <param name="mksValue">Value in m</param>
        /// <returns></returns>
        public double ValueFromMKSValue(double mksValue)
        {
            return mksValue * _valueFactor;
        }

        /// <summary>
        /// Returns the value from a mksValue with the conversion factor applied and rounded by specified decimal digits.
        /// </summary>
        /// <param name="mksValue"></param>
        /// <param name="decimals">digits per power.  e.g. 3 decimals with 0.001 -> 0.001</param>
        /// <returns></returns>
        /// <example>'mksValue' = 1.23456, 'decimals' = 3 leads to value of 1.235 + conversion factor</example>
        public double ToRoundedMKSValue(double mksValue, int decimals)
        {
            return Math.Round(mksValue * _valueFactor, decimals) / _valueFactor;
        }


        /// <summary>
        /// Returns a string containing this value followed by the unit indicator string. 
        /// </summary>
        public virtual string ValueToString(double value, int decimals, bool showunit)
        {
            return FormatValueEx(value, showunit, decimals, true);
        }


        protected string _unitSymbol = "";  // string that indicates the converter unit. (e.g., mm)

        protected double _valueFactor = 1.0d;   // Value conversion factor from meters to this unit.

        public ScalarConverter()
        {
        }

        /// <summary>
        /// Return a string of value with unit indicator symbol
        /// </summary>
        /// <param name="showUnit">false: hide unit symbol</param>
        protected string FormatValueEx(double value, bool showUnit, int decimalPlaces, bool showZeros)
        {
            if (showUnit)
            {
                return FormatValue(value, decimalPlaces, showZeros) + " " + _unitSymbol;
            }
            else
            {
                return FormatValue(value, decimalPlaces, showZeros);
            }
        }

        /// <summary>
        /// Converts this value to a string rounded to the given number of decimal digits.
        /// </summary>
        /// <param name="decimalPlaces">Number of decimal digits</param>
        /// <param name="showZeros">Display zeros at right side e.g. 1 -> 1.000</param>
        /// <returns></returns>
        /// <remarks>Variable decimalPlaces: 0 = no comma is shown at all (round to integer digit)</remarks>
        private string FormatValue(double value, int decimalPlaces, bool showZeros)
        {
            string valueMask;

            var strBuilder = new StringBuilder("");

            if (showZeros)   //size Decimals = 2 for display digit counts "000" OR "###" as placeholder
            {
                strBuilder.Insert(0, "0", decimalPlaces);
                valueMask = "{0:0." + strBuilder.ToString() + "}";
            }
            else
            {
                strBuilder.Insert(0, "#", decimalPlaces);
                valueMask = "{0:0." + strBuilder.ToString() + "}";
            }
            return String.Format(valueMask, value);

        }
    }
}
