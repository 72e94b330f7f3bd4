/*
 * Combines several Visibility values into one and ignores inputs of any other type. With OnAllOnly
 * false the result is Visible when any input is Visible; with OnAllOnly true every Visibility
 * input must be Visible. Example: Visible and Collapsed give Visible by default but Collapsed with
 * OnAllOnly, and no Visibility inputs at all give Collapsed.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    internal class MultiBindVisibilityConverter: IMultiValueConverter
    {
        private bool m_onAllOnly;

        public MultiBindVisibilityConverter()
        {
        }

        public bool OnAllOnly
        {
            get { return m_onAllOnly; }
            set { m_onAllOnly = value; }
        }

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            List<Visibility> visibilities = new List<Visibility>();
            foreach(object value in values)
            {
                if(value is Visibility)
                {
                    visibilities.Add((Visibility)value);
                }
            }
            var hasVisible = visibilities.Contains(Visibility.Visible);
            var hasNotVisible = visibilities.Contains(Visibility.Collapsed) || visibilities.Contains(Visibility.Hidden);

            // && binds tighter than ||, and the whole || expression is the condition of the ?:
            // operator.
            return hasVisible && !hasNotVisible ||
                hasVisible && hasNotVisible && !OnAllOnly ? Visibility.Visible : Visibility.Collapsed;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new InvalidOperationException();
        }
    }
}
