using System;
using System.Globalization;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    /// <summary>
    /// True when the bound value equals the converter parameter; Inverted flips the result.
    /// </summary>
    [ValueConversion(typeof(object), typeof(bool))]
    internal class ExpectedToBoolConverter: IValueConverter
    {
        public ExpectedToBoolConverter()
        {
        }

        public bool Inverted { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Inverted ^ Object.Equals(value, parameter);
        }

        /// <summary>
        /// Returns the parameter only for true (false when Inverted), the state Convert gives for
        /// an equal value; otherwise the source is left as it is.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is bool isChecked && (Inverted ^ isChecked) ? parameter : Binding.DoNothing;
        }
    }
}
