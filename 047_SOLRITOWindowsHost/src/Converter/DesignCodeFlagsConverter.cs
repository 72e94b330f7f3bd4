/*
 * Picks a flag image for a design code name by matching the bound value's text against fixed code
 * strings, grouped by country or by code family. Several codes map to the same flag, so the result
 * only says which country a code belongs to. It cannot be turned back into a code, which is why
 * ConvertBack throws. Any string not listed yields null.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using SOLRITO.Contracts;
using SellaVia.Design.Images.Media;

namespace SOLRITO.Windows.Host.Converter
{
    internal class DesignCodeFlagsConverter : IValueConverter
    {
        #region members

        private IDesignCodeService designCodeService;

        #endregion

        #region construction

        /// <summary>
        /// The service is looked up from the application-wide services instance each time the
        /// converter is created, for example when XAML instantiates it, so those services must be
        /// reachable by then. If the returned object does not implement IDesignCodeService, the
        /// cast leaves the field null.
        /// </summary>
        public DesignCodeFlagsConverter()
        {
            designCodeService = Project.ApplicationServices.GetInstance().GetService(typeof(IDesignCodeService)) as IDesignCodeService;
        }

        #endregion

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Comparison is exact and case-sensitive, with no prefix matching. "SIA 262:2013 03"
            // and "SIA 262" both give the Swiss flag, but "SIA 262:2013 02" or "sia 262" return
            // null. A null value throws before any case is tried.
            switch (value.ToString())
            {
                #region ETA -----

                case "ETA":
                    return Flags_32x24.EU;
                case "ETAD":
                    return Flags_32x24.GER;
                case "ETANOR":
                    return Flags_32x24.NOR;
                case "ETAA":
                    return Flags_32x24.A;

                #endregion

                #region SOLRITO + DIN-1045 ------

                // The combined and the plain code name resolve to the same flag, so either
                // spelling coming from the data is shown the same way.
                case "SOLRITO + DIN 1045-1":
                    return Flags_32x24.GER;
                case "DIN 1045-1":
                    return Flags_32x24.GER;

                #endregion

                #region SOLRITO + Standards (Poland)

                // Stacked labels let a national code and its ETA-prefixed label share one return.
                case "PL":
                case "ETAPL":
                    return Flags_32x24.PL;

                #endregion

                #region SOLRITO + Standards (British)

                case "BS":
                    return Flags_32x24.GBR;

                #endregion

                #region SOLRITO + Standards (Switzerland)

                case "SIA 162":
                    return Flags_32x24.Swiss;
                case "SIA 262:2013 03":
                    return Flags_32x24.Swiss;
                case "SIA 262:2013":
                    return Flags_32x24.Swiss;
                case "SIA 262 03":
                    return Flags_32x24.Swiss;
                case "SIA 262":
                    return Flags_32x24.Swiss;

                #endregion

                #region SOLRITO + Standards (Austria)

                case "ÖNorm97":
                    return Flags_32x24.A;

                #endregion

                #region SOLRITO + Standards (Hungary)

                case "HUN":
                    return Flags_32x24.HUN;

                #endregion

                #region SOLRITO + Standards (Sweden)

                case "SWE":
                case "ETASWE":
                    return Flags_32x24.SWE;

                #endregion

                #region SOLRITO + Standards (Czech)

                case "CZ":
                    return Flags_32x24.CSR;

                #endregion

                #region SOLRITO + Standards (Spain)

                case "ESP":
                case "ETAES":
                    return Flags_32x24.SPA;

                #endregion

                #region SOLRITO + Standards (Belgium)

                case "BEL":
                    return Flags_32x24.BE;

                #endregion

                #region SOLRITO + Eurocode 2

                case "EC2FRA":
                case "ETAFR":
                    return Flags_32x24.FRA;
                case "EC2D":
                    return Flags_32x24.GER;
                case "EC2ITA":
                case "ETAIT":
                    return Flags_32x24.ITA;
                case "EC2A":
                    return Flags_32x24.A;
                case "EC2SWE":
                    return Flags_32x24.SWE;

                #endregion

                #region SOLRITO + Standards (Netherlands)

                case "ETANL":
                    return Flags_32x24.NL;

                    #endregion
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
