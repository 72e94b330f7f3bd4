/*
 * Shows a validation state as an icon: false gives the error image, true the ok image, and null or
 * any non-boolean input the warning image. The three images are loaded once in the static
 * constructor, and ConvertBack reports true only for the cached ok image.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace SOLRITO.Windows
{
    internal class ErrorImageConverter: IValueConverter
    {
        static ErrorImageConverter()
        {
            // All three images are loaded in one try block; a failure leaves the failing image and
            // any after it null, and the exception is discarded.
            if(ERROR == null || OK == null)
            {
                try
                {
                    ERROR = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/Validation/error.png");
                    OK = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/Validation/ok.png");
                    WARNING = (ImageSource)(new ImageSourceConverter()).ConvertFromString(
                        @"pack://application:,,,/HDB.Windows;component/Images/Validation/Warning.png");
                }
                catch(Exception)
                {
                }
            }
        }

        private static readonly ImageSource ERROR;
        private static readonly ImageSource WARNING;
        private static readonly ImageSource OK;

        public ErrorImageConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A boxed bool matches this test. A null value does not, but it reaches the warning
            // image below, the same result the nullable overload gives for null.
            if(value is bool?)
            {
                return Convert((bool?)value);
            }
            return WARNING;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if(value is ImageSource)
            {
                return Convert((ImageSource)value);
            }
            return null;
        }

        private ImageSource Convert(bool? value)
        {
            if(value.HasValue)
            {
                if(value.Value == false)
                {
                    return ERROR;
                }
                return OK;
            }
            return WARNING;
        }

        /// <summary>
        /// Compares references, so only the exact cached ok image maps to true; the error image,
        /// the warning image or any other ImageSource gives false.
        /// </summary>
        private bool Convert(ImageSource value)
        {
            return value == OK;
        }
    }
}
