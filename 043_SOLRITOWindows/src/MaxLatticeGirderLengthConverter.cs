/*
 * Shows a lattice girder length stored in millimetres in the user's main linear unit, rounded to a
 * whole number, and converts typed text back to whole millimetres. Example: 2400 with a main unit
 * of cm shows "240"; typing "3" with a main unit of m stores 3000.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Globalization;
using System.Windows.Data;

namespace SOLRITO.Windows
{
    internal class MaxLatticeGirderLengthConverter: IValueConverter
    {
        public MaxLatticeGirderLengthConverter()
        {
        }

        private IMeasurementService MeasurementService;

        /// <summary>
        /// Looks up the measurement service lazily and caches it once found; while none is
        /// available it returns centimetres and retries the lookup on the next read.
        /// </summary>
        protected MeasurementUnit<Linear> MainLinearUnit
        {
            get
            {
                if(MeasurementService != null)
                {
                    return MeasurementService.MainLinearUnit;
                }
                MeasurementService = ApplicationServices.GetInstance().GetService<IMeasurementService>();
                if(MeasurementService != null)
                {
                    return MeasurementService.MainLinearUnit;
                }
                return Linear.cm;
            }
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double maxLatticeGirderLength;
            // Parsing goes through value.ToString() with the current culture, so value must be
            // non-null; unparsable input shows an empty string.
            if(double.TryParse(value.ToString(), out maxLatticeGirderLength))
            {
                maxLatticeGirderLength = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(
                      maxLatticeGirderLength, Linear.mm, MainLinearUnit);
                // The "0" format rounds to a whole number, so with metres as the unit 2400 mm
                // shows as "2".
                return maxLatticeGirderLength.ToString("0");
            }
            return string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double maxLatticeGirderLength;
            if(double.TryParse(value.ToString(), out maxLatticeGirderLength))
            {
                maxLatticeGirderLength = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(
                      maxLatticeGirderLength, MainLinearUnit, Linear.mm);
                return (int)Math.Round(maxLatticeGirderLength, 0);
            }
            // Unparsable text leaves the source value unchanged.
            return Binding.DoNothing;
        }
    }
}
