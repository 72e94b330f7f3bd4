/*
 * Maps a bool to Visible when it equals the bool given as the converter parameter, and to
 * Collapsed otherwise.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Windows.Host.Converter
{
    public class BoolToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The parameter is parsed on every call and must read "True" or "False" in any case.
            // For example, "False" shows the element when the value is false.
            var equalsTo = bool.Parse(parameter as string);
            return (bool)value == equalsTo ? Visibility.Visible : Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
