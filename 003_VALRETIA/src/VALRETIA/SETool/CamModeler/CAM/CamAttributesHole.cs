/*
 * Stores and reads the same five CAM settings as the dimension variant, but on a hole's HoleData,
 * and keeps one attribute set per hole tolerance type. The set name is "PBUCAMAction" followed by
 * the tolerance type's enum name, so one hole can carry several independent sets. Read, Write and
 * Clear reach the same set only when they are given the same tolerance type. A null HoleData makes
 * every method return at once, and Read returns false in that case.
 */
using VALRETIA.SolidEdge.Model;
using SolidEdgePart_VALRETIA;
using ToolOptionValues = VALRETIA.SETool.CamModeler.ToolOptionValues;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class CamAttributesHole
    {
        internal const string ATTR_HAS_NOMINAL = "HasNominalValue";
        internal const string ATTR_NOMINAL_VALUE = "NominalValue";
        internal const string ATTR_DECIMALS = "DecimalsRound";
        internal const string ATTR_CALCULATION = "Calculation";
        internal const string ATTR_ORDER_NUMBER = "OrderNumber";

        public static bool ReadAttributes(
            HoleData seHoleData,
            HoleTolerance.EHoleToleranceType toleranceType,
            ref bool hasNominalValue,
            ref double nominalValue,
            ref int decimalsRound,
            ref int orderNumber,
            out ToolOptionValues.ETypeOfCalculation calculationType)
        {
            int intCalculationType;

            // Assigned first so the out parameter is valid on the null and no-attributes exits.
            calculationType = ToolOptionValues.ETypeOfCalculation.noCalc;

            if (seHoleData == null) return false;
            SEAttributes attributes = new SEAttributes();
            // Appending the enum member name keeps each tolerance type's values separate; removing
            // it would make all tolerance types share and overwrite a single set.
            attributes.AttributeListName = "PBUCAMAction" + toleranceType.ToString();

            // If this tolerance type has no attributes, the ref parameters keep the caller's
            // values. Otherwise any failed TryParse resets its parameter to false or 0.
            if (attributes.get_AttributesCount(seHoleData) > 0)
            {
                bool.TryParse(attributes.GetAttributeByName(seHoleData, ATTR_HAS_NOMINAL), out hasNominalValue);
                nominalValue = attributes.GetDoubleValue(seHoleData, ATTR_NOMINAL_VALUE);

                int.TryParse(attributes.GetAttributeByName(seHoleData, ATTR_DECIMALS), out decimalsRound);
                int.TryParse(attributes.GetAttributeByName(seHoleData, ATTR_CALCULATION), out intCalculationType);
                int.TryParse(attributes.GetAttributeByName(seHoleData, ATTR_ORDER_NUMBER), out orderNumber);

                // A failed parse leaves 0 here, and the cast does not check the enum's range.
                calculationType = (ToolOptionValues.ETypeOfCalculation)intCalculationType;
                return true;
            }

            return false;
        }

        public static void WriteAttributes(
            HoleData seHoleData,
            HoleTolerance.EHoleToleranceType toleranceType,
            bool isNominal,
            double nominalValue,
            int decimalsRound,
            int orderNumber,
            ToolOptionValues.ETypeOfCalculation calculationType)
        {
            if (seHoleData == null) return;
            SEAttributes attributes = new SEAttributes();
            attributes.AttributeListName = "PBUCAMAction" + toleranceType.ToString();

            // Each value except the nominal value is written as text, matching the TryParse calls
            // in ReadAttributes.
            attributes.SetAttributeByName(seHoleData, ATTR_HAS_NOMINAL, isNominal.ToString());
            attributes.SetAttributeByName(seHoleData, ATTR_NOMINAL_VALUE, nominalValue);
            attributes.SetAttributeByName(seHoleData, ATTR_DECIMALS, decimalsRound.ToString());
            attributes.SetAttributeByName(seHoleData, ATTR_ORDER_NUMBER, orderNumber.ToString());
            attributes.SetAttributeByName(seHoleData, ATTR_CALCULATION, ((int)calculationType).ToString());
        }

        public static void ClearAttributes(
            HoleData seHoleData,
            HoleTolerance.EHoleToleranceType toleranceType)
        {
            if (seHoleData == null) return;
            SEAttributes attributes = new SEAttributes();
            // Removes only the set for this tolerance type; sets for other tolerance types on the
            // same hole remain.
            attributes.DeleteAttributeSetByName(seHoleData, "PBUCAMAction" + toleranceType.ToString());
        }
    }
}
