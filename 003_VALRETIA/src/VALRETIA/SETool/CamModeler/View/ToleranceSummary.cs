/*
 * Counts the dimension tolerance views once, at construction, into read-only totals for errors,
 * classes, tolerances, formulas and saved CAM data; later changes to the views are not reflected.
 * The model options supply only the default calculation type, which each view's CAM calculation
 * option is compared against.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using VALRETIA.SETool.CamModeler.CAM;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler.View
{
    internal class ToleranceSummary
    {
        private ToolOptionValues.ETypeOfCalculation _defaultCalcType;

        public ToleranceSummary(ModelOptions modOptions, Dictionary<string, ToleranceView> toleranceViews)
        {
            _defaultCalcType = modOptions.DefaultCalculationType;
            CalculateSummary(toleranceViews);
        }

        /// <summary>
        /// A view with an error adds only to the error count and skips the class, tolerance and
        /// formula checks. The CAM attribute check runs for every view, whether it has an error or
        /// not.
        /// </summary>
        private void CalculateSummary(Dictionary<string, ToleranceView> toleranceViews)
        {

            TotalTolerancesCount = toleranceViews.Count;

            foreach (var toleranceView in toleranceViews.Values)
            {
                if (toleranceView.HasError)
                {
                    DimsCountWithError++;
                    DimensionErrorsFound = true;
                }
                else
                {
                    // A view with both a class and a tolerance counts in both groups.
                    if (toleranceView.HasClass)
                    {
                        DimsWithClassCount++;
                        if (!toleranceView.IsCamUsable) { DimsNotDrivingWithClassCount++; }
                    }

                    if (toleranceView.HasTolerance)
                    {
                        DimsWithToleranceCount++;
                        if (!toleranceView.IsCamUsable) { DimsNotDrivingWithToleranceCount++; }
                    }

                    if (toleranceView.IsCamUsable && toleranceView.Formula != "") { DimsDrivingWithFormulaCount++; }
                }

                if (toleranceView.HasCamAttribute)
                {
                    HasSavedOperation = true;
                    // The nominal value decides which of the two flags is set, and one summary can
                    // set both.
                    if (toleranceView.HasNominalValue) { CamSavedDimensionsFound = true; }
                    else { CamDimensionsFound = true; }
                    if (toleranceView.CalculationOption != _defaultCalcType) { OperationOtherThanStandard = true; }
                }
            }
        }

        public int TotalTolerancesCount { get; private set; }

        public bool HasSavedOperation { get; private set; }

        /// <summary>
        /// Usable class dimensions plus usable tolerance dimensions. For example, 2 with a class of
        /// which 1 is unusable, plus 3 with a tolerance that are all usable, give 2 - 1 + 3 - 0 =
        /// 4. A view that has both a class and a tolerance counts twice.
        /// </summary>
        public int DimsPossibleCount
        {
            get
            {
                return DimsWithClassCount - DimsNotDrivingWithClassCount + DimsWithToleranceCount - DimsNotDrivingWithToleranceCount;
            }
        }

        public bool DimensionErrorsFound { get; private set; }

        public int DimsCountWithError { get; private set; }

        public int DimsWithClassCount { get; private set; }

        public int DimsNotDrivingWithClassCount { get; private set; }

        public int DimsDrivingWithFormulaCount { get; private set; }

        public int DimsWithToleranceCount { get; private set; }

        public int DimsNotDrivingWithToleranceCount { get; private set; }

        public bool CamSavedDimensionsFound { get; private set; }

        public bool CamDimensionsFound { get; private set; }

        public bool OperationOtherThanStandard { get; private set; }

    }
}
