/*
 * Stores and reads a fixed set of CAM settings for one Solid Edge dimension as named attributes in
 * an attribute set called "PBUCAMAction": nominal flag, nominal value, rounding decimals,
 * calculation type and order number. Each method first casts the passed object to a Dimension and
 * does nothing, or returns false, when that cast fails. WriteAttributes stores every value except
 * the nominal value as a string, and ReadAttributes parses those strings back. The two methods
 * must therefore keep the same keys and formats. ClearAttributes removes the whole set in one
 * call.
 */
using VALRETIA.SolidEdge.Model;
using ToolOptionValues = VALRETIA.SETool.CamModeler.ToolOptionValues;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class CamAttributes
    {
        /// <summary>
        /// Attribute keys shared by reading and writing; renaming one makes values already stored
        /// on dimensions unreadable under the new key.
        /// </summary>
        internal const string ATTR_HAS_NOMINAL = "HasNominalValue";
        internal const string ATTR_NOMINAL_VALUE = "NominalValue";
        internal const string ATTR_DECIMALS = "DecimalsRound";
        internal const string ATTR_CALCULATION = "Calculation";
        internal const string ATTR_ORDER_NUMBER = "OrderNumber";

        /// <summary>
        /// Reads the attributes for the given object (dimension).
        /// </summary>
        /// <param name="seElement">Solid Edge object or null if not found.</param>
        public static bool ReadAttributes(
            object seElement,
            ref bool hasNominalValue,
            ref double nominalValue,
            ref int decimalsRound,
            ref int orderNumber,
            out ToolOptionValues.ETypeOfCalculation calculationType)
        {
            int intCalculationType;

            // Set before any early return so the out parameter is always assigned; callers get
            // noCalc when nothing was read.
            calculationType = ToolOptionValues.ETypeOfCalculation.noCalc;

            // The as-cast yields null both for a null argument and for any object that is not a
            // Dimension, so both cases return false.
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dimension = seElement as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            if (dimension == null) return false;

            SEAttributes attributes = new SEAttributes();
            attributes.AttributeListName = "PBUCAMAction";

            // With no attributes in the set, the ref parameters keep the caller's values; once the
            // set exists, a missing or unparsable entry makes TryParse overwrite the matching
            // parameter with false or 0.
            if (attributes.get_AttributesCount(dimension) > 0)
            {
                bool.TryParse(attributes.GetAttributeByName(dimension, ATTR_HAS_NOMINAL), out hasNominalValue);
                nominalValue = attributes.GetDoubleValue(dimension, ATTR_NOMINAL_VALUE);

                int.TryParse(attributes.GetAttributeByName(dimension, ATTR_DECIMALS), out decimalsRound);
                int.TryParse(attributes.GetAttributeByName(dimension, ATTR_CALCULATION), out intCalculationType);
                int.TryParse(attributes.GetAttributeByName(dimension, ATTR_ORDER_NUMBER), out orderNumber);

                // The integer is cast without a range check, and a failed parse gives 0, which
                // becomes whichever member has the value 0.
                calculationType = (ToolOptionValues.ETypeOfCalculation)intCalculationType;
                return true;
            }

            return false;
        }

        public static void WriteAttributes(
            object seElement,
            bool isNominal,
            double nominalValue,
            int decimalsRound,
            int orderNumber,
            ToolOptionValues.ETypeOfCalculation calculationType)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dimension = seElement as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            if (dimension == null) return;
            SEAttributes attributes = new SEAttributes();
            attributes.AttributeListName = "PBUCAMAction";

            // bool.ToString writes "True" or "False", which bool.TryParse accepts when reading
            // back.
            attributes.SetAttributeByName(dimension, ATTR_HAS_NOMINAL, isNominal.ToString());
            attributes.SetAttributeByName(dimension, ATTR_NOMINAL_VALUE, nominalValue);
            attributes.SetAttributeByName(dimension, ATTR_DECIMALS, decimalsRound.ToString());
            attributes.SetAttributeByName(dimension, ATTR_ORDER_NUMBER, orderNumber.ToString());
            // The enum is stored as its integer value so that ReadAttributes can cast it back
            // directly.
            attributes.SetAttributeByName(dimension, ATTR_CALCULATION, ((int)calculationType).ToString());
        }

        public static void ClearAttributes(object seElement)
        {
            SolidEdgeFrameworkSupport_VALRETIA.Dimension dimension = seElement as SolidEdgeFrameworkSupport_VALRETIA.Dimension;
            if (dimension != null)
            {
                SEAttributes attributes = new SEAttributes();
                // Deletes the whole named set rather than the five keys one by one.
                attributes.DeleteAttributeSetByName(dimension, "PBUCAMAction");
            }
        }
    }
}
