namespace VALRETIA.Framework.Math
{
    public static class MathExt
    {
        /// <summary>True when a and b differ by no more than tolerance.</summary>
        public static bool EqualWithTolerance(double a, double b, double tolerance)
        {
            return System.Math.Abs(a - b) <= tolerance;
        }
    }
}
