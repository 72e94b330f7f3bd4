namespace ASFrame.Extensions
{
    public static class DoubleExtensions
    {
        /// <summary>
        /// Equal when the values differ by less than the tolerance (or are identical).
        /// </summary>
        public static bool EqualsEx(this double value, double other, double tolerance)
        {
            return value == other || global::System.Math.Abs(value - other) < tolerance;
        }

        /// <summary>
        /// Inside the closed interval: both bounds count as inside.
        /// </summary>
        public static bool IsBetweenII(this double value, double min, double max)
        {
            return min <= value && value <= max;
        }

        /// <summary>
        /// The value as shown in an input field: at most two decimals, without trailing zeros.
        /// </summary>
        public static string FormatString(this double value)
        {
            return value.ToString("0.##");
        }
    }
}
