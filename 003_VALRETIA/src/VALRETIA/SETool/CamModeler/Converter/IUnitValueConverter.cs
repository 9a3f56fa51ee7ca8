/*
 * Converts between a unit's values and MKS values, rounds MKS values, and formats values with an
 * optional unit symbol.
 */
namespace VALRETIA.SETool.CamModeler.Converter
{
    internal interface IUnitValueConverter
    {
        string UnitSymbol { get; }
        string ValueToString(double value, int decimals, bool showUnit);

        double ValueFromMKSValue(double mksValue);
        double MKSValueFromValue(double value);
        double ToRoundedMKSValue(double mksValue, int decimals);
    }
}
