/*
 * Picks a tooltip image from a Visibility: Visible selects the "Roh X" picture, while Collapsed,
 * Hidden, null or any other value selects the plain "Roh" picture.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace SOLRITO.Windows
{
    public class ToolTipRohXYConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A new ImageSource is created from the pack URI on each call; nothing is cached
            // between calls.
            if (value is Visibility && (Visibility)value == Visibility.Visible)
            {
                return (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                    @"pack://application:,,,/HDB.Windows;component/Images/ToolTips/ToolTip - Roh X.png");
            }
            else
            {
                return (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                    @"pack://application:,,,/HDB.Windows;component/Images/ToolTips/ToolTip - Roh.png");

            }
        }

        /// <summary>
        /// Throws for every input, so the binding must be one-way.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();

        }
    }

}
