/*
 * Maps a design code key, taken from the bound value's string form, to the pack-relative path of a
 * flag image inside the HDB.Windows assembly, and returns that path as a string for a one-way
 * binding. The constructor fetches a design code service from the application service locator, but
 * the conversion itself is a plain lookup table. Several keys share one image, and keys outside
 * the table produce null.
 */
using SellaVia.Common;
using SellaVia.Measurement;
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    public class DesignCodeFlagsConverter : IValueConverter
    {
        private IDesignCodeService designCodeService;

        /// <summary>
        /// Looks up the service through the application-wide locator each time an instance is
        /// created; the as-cast leaves the field null when the returned object does not implement
        /// IDesignCodeService.
        /// </summary>
        public DesignCodeFlagsConverter()
        {
            designCodeService = SOLRITO.Project.ApplicationServices.GetInstance().GetService(typeof(IDesignCodeService)) as IDesignCodeService;
        }

        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            //加载国家国旗图标

            var designKey = value.ToString();
            // Keys are compared with exact, case-sensitive string equality, so "ec2d" or a key
            // with a trailing space falls to the default; value must be non-null because ToString
            // is called on it first.
            switch(designKey)
            {
                // These first three keys and "ETA" all resolve to the same EU image.
                case "HDB + DIN 1045-1":
                    designKey = @"/HDB.Windows;component/Images/Flags/EU.bmp";
                    break;
                case "DIN 1045-1":
                    designKey = @"/HDB.Windows;component/Images/Flags/EU.bmp";
                    break;
                case "EC2D":
                    designKey = @"/HDB.Windows;component/Images/Flags/EU.bmp";
                    break;
                case "ETAD":
                    designKey = @"/HDB.Windows;component/Images/Flags/Germany.bmp";
                    break;
                // This is the only entry that points at a .png file; every other flag is a .bmp.
                case "ETANOR":
                    designKey = @"/HDB.Windows;component/Images/Flags/NOR.png";
                    break;
                case "ETA":
                    designKey = @"/HDB.Windows;component/Images/Flags/EU.bmp";
                    break;
                case "ETAA":
                    designKey = @"/HDB.Windows;component/Images/Flags/Austria.bmp";
                    break;
                case "NL":
                    designKey = @"/HDB.Windows;component/Images/Flags/Niederlande.bmp";
                    break;
                case "BEL":
                    designKey = @"/HDB.Windows;component/Images/Flags/Belgien.bmp";
                    break;
                case "EC2FRA":
                    designKey = @"/HDB.Windows;component/Images/Flags/FRA.bmp";
                    break;
                case "ESP":
                    designKey = @"/HDB.Windows;component/Images/Flags/Spanien.bmp";
                    break;
                case "HUN":
                    designKey = @"/HDB.Windows;component/Images/Flags/Ungarn.bmp";
                    break;
                case "EC2ITA":
                    designKey = @"/HDB.Windows;component/Images/Flags/ITA.bmp";
                    break;
                // All four SIA 262 variants, with or without the ":2013" and " 03" suffixes, map
                // to the same Swiss image.
                case "SIA 262 03":
                    designKey = @"/HDB.Windows;component/Images/Flags/Swiss.bmp";
                    break;
                case "SIA 262":
                    designKey = @"/HDB.Windows;component/Images/Flags/Swiss.bmp";
                    break;
                case "SIA 262:2013":
                    designKey = @"/HDB.Windows;component/Images/Flags/Swiss.bmp";
                    break;
                case "SIA 262:2013 03":
                    designKey = @"/HDB.Windows;component/Images/Flags/Swiss.bmp";
                    break;
                case "CZ":
                    designKey = @"/HDB.Windows;component/Images/Flags/CSR.bmp";
                    break;
                case "EC2A":
                    designKey = @"/HDB.Windows;component/Images/Flags/Austria.bmp";
                    break;
                case "BS":
                    designKey = @"/HDB.Windows;component/Images/Flags/GBR.bmp";
                    break;
                // SWE, EC2SWE and ETASWE share the Sweden image, just as ETAA and EC2A share the
                // Austria image.
                case "SWE":
                    designKey = @"/HDB.Windows;component/Images/Flags/Sweden.bmp";
                    break;
                case "EC2SWE":
                    designKey = @"/HDB.Windows;component/Images/Flags/Sweden.bmp";
                    break;
                case "ETASWE":
                    designKey = @"/HDB.Windows;component/Images/Flags/Sweden.bmp";
                    break;
                case "PL":
                    designKey = @"/HDB.Windows;component/Images/Flags/Polen.bmp";
                    break;
                // Any key not listed returns null instead of a path, so the bound image gets no
                // source.
                default:
                    designKey = null;
                    break;
            }

            return designKey;
        }



        /// <summary>
        /// Only the forward direction exists: calling ConvertBack throws, so bindings that use this
        /// converter must be one-way.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();

        }

    }

}
