/*
 * Turns a cell value into a double or int: DBNull gives zero, and any other value has its text
 * parsed by Convert under the current culture.
 */
using System;

namespace SOLRITO.Excel
{
    internal static class ConvertExtensions
    {
        public static double ToDouble(this object value)
        {
            if (value is DBNull)
                return 0.0;

            return Convert.ToDouble(value.ToString());
        }

        public static int ToInt(this object value)
        {
            if (value is DBNull)
                return 0;


            return Convert.ToInt32(value.ToString());
        }
    }
}
