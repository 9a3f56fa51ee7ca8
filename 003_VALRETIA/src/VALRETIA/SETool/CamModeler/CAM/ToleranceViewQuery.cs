/*
 * Answers counting and consistency questions over tolerance views, using only their usability,
 * selection and calculation option.
 */
using System.Collections.Generic;
using System.Linq;

namespace VALRETIA.SETool.CamModeler.CAM
{
    internal class ToleranceViewQuery
    {
        public static int GetCamEnabledCount(Dictionary<string, ToleranceView> toleranceViews)
        {
            return toleranceViews.Values.Where(tv => tv.IsCamUsable).Count();
        }

        /// <summary>
        /// Counts selected views whether or not they are usable for CAM, so the result can exceed
        /// the enabled count.
        /// </summary>
        public static int GetCamSelectedCount(Dictionary<string, ToleranceView> toleranceViews)
        {
            return toleranceViews.Values.Where(tv => tv.IsSelected).Count();
        }

        public static bool FindIfDifferentCalcTypesExist(Dictionary<string, ToleranceView> toleranceViews)
        {
            bool first = false;
            ToolOptionValues.ETypeOfCalculation firstCalc = ToolOptionValues.ETypeOfCalculation.noCalc;

            // Only views that are both usable and selected take part, and the first one sets the
            // reference option, so zero or one such view gives false. Example: options maxCalc,
            // maxCalc, minCalc return true at the third view.
            foreach (ToleranceView tolView in toleranceViews.Values)
            {
                if (tolView.IsCamUsable && tolView.IsSelected)
                {
                    if (!first)
                    {
                        first = true;
                        firstCalc = tolView.CalculationOption;
                    }

                    if (tolView.CalculationOption != firstCalc)
                    {
                        return true;
                    }
                }
            }

            return false;
        }
    }
}
