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
        /// Returns the parameter whatever the value, so any write-back sets the source to it.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return parameter;
        }
    }
}
