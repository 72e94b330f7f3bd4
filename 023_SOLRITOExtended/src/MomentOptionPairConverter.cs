/*
 * Lets a type converter turn text such as "8;4" into a MomentOptionPair of 8 and 4, parsing both
 * numbers with the given culture; other sources go to the base converter.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace SOLRITO.Extended
{
    /// <summary>
    /// Reads a moment pair from the "X;Y" text that MomentOptionPair.ToString writes.
    /// </summary>
    internal class MomentOptionPairConverter : ExpandableObjectConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is string text) {
                var parts = text.Split(';');
                // Text with any number of parts but two, such as "8" or "8;4;2", is rejected
                // before parsing.
                if (parts.Length != 2) throw new FormatException(text);
                return new MomentOptionPair(double.Parse(parts[0], culture), double.Parse(parts[1], culture));
            }
            return base.ConvertFrom(context, culture, value);
        }
    }
}
