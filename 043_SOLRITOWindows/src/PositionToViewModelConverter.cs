/*
 * Wraps the bound position in a new tooltip view model on every conversion; a value that is not an
 * HDBPosition is passed on as null. ConvertBack throws, so bindings must be one-way.
 */
using SOLRITO.Project;
using SOLRITO.ViewModel;
using System;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    public class PositionToViewModelConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return new PositionToolTipViewModel(value as HDBPosition);
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
