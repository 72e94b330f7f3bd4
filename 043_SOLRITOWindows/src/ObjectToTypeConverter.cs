/*
 * Returns the runtime type of the bound object. A null value gives DependencyProperty.UnsetValue,
 * so the binding falls back to its FallbackValue or the property default.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    [ValueConversion(typeof(object), typeof(Type))]
    internal class ObjectToTypeConverter: IValueConverter
    {
        public ObjectToTypeConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if(value != null)
            {
                return value.GetType();
            }
            return DependencyProperty.UnsetValue;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
