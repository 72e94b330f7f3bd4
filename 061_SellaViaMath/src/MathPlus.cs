using System;

namespace SellaVia.Math
{
    /// <summary>
    /// Rounding to decimal digits (a negative digit count rounds to tens, hundreds, ...) or to a
    /// multiple of a factor. Values within 1e-9 of a step count as that step, so that float noise
    /// does not round a whole result up or down.
    /// </summary>
    public static class MathPlus
    {
        /// <summary>Rounds to the nearest step, halves away from zero.</summary>
        public static T Round<T>(double value, int digits = 0) => To<T>(Step(value, digits, v => System.Math.Round(v, MidpointRounding.AwayFromZero)));

        public static double RoundUp(this double value, int digits = 0) => Step(value, digits, System.Math.Ceiling);

        public static T RoundUp<T>(double value, int digits = 0) => To<T>(RoundUp(value, digits));

        public static double RoundDown(this double value, int digits = 0) => Step(value, digits, System.Math.Floor);

        public static T RoundDown<T>(double value, int digits = 0) => To<T>(RoundDown(value, digits));

        public static double RoundUpCommonFactor(double value, double factor) => Clean(value / factor, System.Math.Ceiling) * factor;

        public static T RoundUpCommonFactor<T>(double value, double factor) => To<T>(RoundUpCommonFactor(value, factor));

        public static double RoundDownCommonFactor(double value, double factor) => Clean(value / factor, System.Math.Floor) * factor;

        public static T RoundDownCommonFactor<T>(double value, double factor) => To<T>(RoundDownCommonFactor(value, factor));

        /// <summary>Linear interpolation (or extrapolation) through (x1, y1) and (x2, y2).</summary>
        public static double Interpolation(double x1, double y1, double x2, double y2, double x) =>
            x2 == x1 ? y1 : y1 + (y2 - y1) * (x - x1) / (x2 - x1);

        private static double Step(double value, int digits, Func<double, double> round)
        {
            if (digits < 0)
            {
                double m = System.Math.Pow(10, -digits);
                return Clean(value / m, round) * m;
            }
            double f = System.Math.Pow(10, digits);
            return Clean(value * f, round) / f;
        }

        private static double Clean(double scaled, Func<double, double> round) => round(System.Math.Round(scaled, 9));

        private static T To<T>(double value) => (T)Convert.ChangeType(value, typeof(T));
    }
}
