using System;

namespace SOLRITO.ViewModel.Validation.Attributes
{
    /// <summary>The range of values an input field shows and takes.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class DisplayRangeAttribute : Attribute
    {
        public DisplayRangeAttribute(double minimum, double maximum)
        {
            Minimum = minimum;
            Maximum = maximum;
        }

        public double Minimum { get; }

        public double Maximum { get; }
    }
}
