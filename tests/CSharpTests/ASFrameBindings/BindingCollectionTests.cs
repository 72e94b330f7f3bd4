/*
 * Checks that a one-way binding in a BindingCollection copies the source value to the target only
 * when the source raises PropertyChanged for that member or with an empty name, or when
 * ForceTargetUpdate is called, and that Clear removes the binding so later changes copy nothing.
 */
using System.ComponentModel;
using ASFrame.Bindings.Storage;
using Xunit;

namespace ASFrame.Bindings.Tests
{
    public class BindingCollectionTests
    {
        /// <summary>
        /// Setting Color notifies nothing, so each test uses Raise to choose exactly when a change
        /// is announced and under which name.
        /// </summary>
        private class Source : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;

            public int Color { get; set; }

            public void Raise(string name)
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
        }

        private class Target
        {
            public int LineColor { get; set; }
        }

        [Fact]
        public void OneWayBindingCopiesOnChangeOfItsMemberOnly()
        {
            var source = new Source { Color = 5 };
            var target = new Target();
            var bindings = new BindingCollection();
            bindings.AddOneWay(() => source.Color, () => target.LineColor);
            Assert.Equal(0, target.LineColor);

            source.Raise("Other");
            Assert.Equal(0, target.LineColor);

            source.Raise("Color");
            Assert.Equal(5, target.LineColor);

            source.Color = 7;
            // In INotifyPropertyChanged an empty name means that all properties changed, so the
            // binding must copy here as well.
            source.Raise(string.Empty);
            Assert.Equal(7, target.LineColor);
        }

        [Fact]
        public void ForceTargetUpdateCopiesNowAndClearDetaches()
        {
            var source = new Source { Color = 3 };
            var target = new Target();
            var bindings = new BindingCollection();
            bindings.AddOneWay(() => source.Color, () => target.LineColor, null).ForceTargetUpdate();
            Assert.Equal(3, target.LineColor);

            bindings.Clear();
            Assert.Empty(bindings);
            source.Color = 4;
            source.Raise("Color");
            Assert.Equal(3, target.LineColor);
        }
    }
}
