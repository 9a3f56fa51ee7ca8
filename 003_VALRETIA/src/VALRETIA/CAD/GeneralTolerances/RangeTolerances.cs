namespace VALRETIA.CAD.GeneralTolerances
{
    /// <summary>One row of a general tolerance table: the range of nominal values and the deviations of each class.</summary>
    public class RangeTolerances
    {
        internal RangeTolerances(DimensionRange range, string[] toleranceTexts, double[] lower, double[] upper)
        {
            Range = range;
            ToleranceTexts = toleranceTexts;
            Lower = lower;
            Upper = upper;
        }

        public DimensionRange Range { get; }
        /// <summary>The deviations as the table writes them, one per class.</summary>
        internal string[] ToleranceTexts { get; }
        /// <summary>The lower and upper deviation of each class, NaN where it has none.</summary>
        internal double[] Lower { get; }
        internal double[] Upper { get; }
    }

    /// <summary>Nominal values over LowerLimit up to UpperLimit (mm, degrees; no upper limit: infinity).</summary>
    public class DimensionRange
    {
        public DimensionRange(double lowerLimit, double upperLimit)
        {
            LowerLimit = lowerLimit;
            UpperLimit = upperLimit;
        }

        public double LowerLimit { get; }
        public double UpperLimit { get; }

        public string ToString(string format)
        {
            return LowerLimit.ToString(format) + " - " + UpperLimit.ToString(format);
        }

        /// <summary>The value lies over the lower limit (or on it, withLowerLimit) up to the upper one.</summary>
        internal bool Holds(double value, bool withLowerLimit)
        {
            return (withLowerLimit ? value >= LowerLimit : value > LowerLimit) && value <= UpperLimit;
        }
    }
}
