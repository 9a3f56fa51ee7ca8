/*
 * Provides stateless counts and filters over a tolerance dictionary, all based only on its values.
 * Each member except the filtering ones assumes every tolerance has a non-null CamAction.
 */
using System.Collections.Generic;
using System.Linq;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class ToleranceQuery
    {
        public static int GetErrorCount(Dictionary<string, ITolerance> tolerances)
        {
            return tolerances.Values.Where(ti => ti.HasError).Count();
        }

        public static int GetCamUsableCount(Dictionary<string, ITolerance> tolerances)
        {
            return tolerances.Values.Where(ti => ti.CamAction.IsCamUsable).Count();
        }

        public static int GetDrivingWithFormulaCount(Dictionary<string, ITolerance> tolerances)
        {
            return tolerances.Values.Where(ti => ti.Formula != "" && ti.IsDriving).Count();
        }

        public static int GetWithAttributeCount(Dictionary<string, ITolerance> tolerances)
        {
            return tolerances.Values.Where(ti => ti.CamAction.HasCamAttribute).Count();
        }

        public static bool HasAnyWithAttribute(Dictionary<string, ITolerance> tolerances)
        {
            return tolerances.Values.Where(ti => ti.CamAction.HasCamAttribute).Any();
        }

        public static int GetMaxOrderNumber(Dictionary<string, ITolerance> tolerances)
        {
            // Only usable tolerances count; with none, DefaultIfEmpty makes the result 0 instead
            // of Max throwing.
            return tolerances.Values.Where(ti => ti.CamAction.IsCamUsable).Select(ti => ti.CamAction.OrderNumber).DefaultIfEmpty(0).Max();
        }

        /// <summary>
        /// Matches on ElementSystemName, not ElementName. The result is lazy, so it reflects the
        /// dictionary at the time it is enumerated.
        /// </summary>
        public static IEnumerable<ITolerance> GetByElementName(Dictionary<string, ITolerance> tolerances, string elementName)
        {
            return tolerances.Values.Where(ti => ti.ElementSystemName == elementName);
        }

        public static IEnumerable<ITolerance> GetByOrderNumber(Dictionary<string, ITolerance> tolerances, int orderNumber)
        {
            return tolerances.Values.Where(ti => ti.CamAction.OrderNumber == orderNumber);
        }
    }
}
