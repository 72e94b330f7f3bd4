/*
 * Shows or hides an element depending on whether the bound value equals the converter parameter.
 * Not reverses the result, and Inverted swaps the two directions so that the source side is a
 * Visibility and the target a bool. Example: with Not set and a value equal to the parameter, true
 * XOR true is false, so the element is collapsed.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    [ValueConversion(typeof(object), typeof(Visibility))]
    internal class ExpectedToVisibilityConverter: IValueConverter
    {
        private bool m_inverted;
        private bool m_not;

        public ExpectedToVisibilityConverter()
        {
        }

        public bool Inverted
        {
            get { return m_inverted; }
            set { m_inverted = value; }
        }

        public bool Not
        {
            get { return m_not; }
            set { m_not = value; }
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if(!Inverted)
            {
                return BoolToVisibility(Object.Equals(value, parameter));
            }
            return VisibilityToBool(value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // In the normal direction ConvertBack returns a bool taken from the Visibility, not
            // the parameter; Hidden and Collapsed both count as not visible.
            if(!Inverted)
            {
                return VisibilityToBool(value);
            }
            return BoolToVisibility(Object.Equals(value, parameter));
        }

        /// <summary>
        /// Any input that is not a Visibility gives DependencyProperty.UnsetValue instead of a
        /// bool.
        /// </summary>
        private object VisibilityToBool(object value)
        {
            if(!(value is Visibility))
                return DependencyProperty.UnsetValue;

            return (Visibility)value == Visibility.Visible ^ Not;
        }

        private object BoolToVisibility(object value)
        {
            if(!(value is bool))
                return DependencyProperty.UnsetValue;
            return (bool)value ^ Not ? Visibility.Visible : Visibility.Collapsed;
        }
    }
}
