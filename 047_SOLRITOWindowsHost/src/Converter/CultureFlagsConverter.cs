/*
 * Turns a culture value into the matching flag image by comparing the value's text against a fixed
 * list of culture names. Unknown names give null, and the conversion is one-way.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using SellaVia.Design.Images.Media;

namespace SOLRITO.Windows.Host.Converter
{
    internal class CultureFlagsConverter : IValueConverter
    {
        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Matching is exact and case-sensitive on the ToString text, which for a CultureInfo
            // is its name. For example, "de-CH" gives the Swiss flag, while the neutral "de" or an
            // unlisted "es-ES" falls through to null. A null value throws here.
            switch (value.ToString())
            {
                case "de-DE":
                    return Flags_32x24.GER;
                case "de-AT":
                    return Flags_32x24.A;
                case "en-US":
                    return Flags_32x24.USA;
                case "en-GB":
                    return Flags_32x24.GBR;
                case "sv-SE":
                    return Flags_32x24.SWE;
                case "pl-PL":
                    return Flags_32x24.PL;
                case "nl-NL":
                    return Flags_32x24.NL;
                case "nl-BE":
                    return Flags_32x24.BE_NL;
                case "nb-NO":
                    return Flags_32x24.NOR;
                case "fr-BE":
                    return Flags_32x24.BE_FR;
                // Three Swiss cultures share one flag, so the mapping cannot be reversed.
                case "it-CH":
                case "fr-CH":
                case "de-CH":
                    return Flags_32x24.Swiss;
                case "fr-FR":
                    return Flags_32x24.FRA;
                case "it-IT":
                    return Flags_32x24.ITA;
                case "cs-CZ":
                    return Flags_32x24.CSR;
            }
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
