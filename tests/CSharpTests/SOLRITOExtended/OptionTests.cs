/*
 * Checks that Option<T> announces a new Value as "Value" and forwards changes inside it as
 * "Value." plus the inner name. Forwarding follows only the current value.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Xunit;

namespace SOLRITO.Extended.Tests
{
    public class OptionTests
    {
        /// <summary>
        /// A notifier that raises PropertyChanged with any name on demand.
        /// </summary>
        private class Pair : INotifyPropertyChanged
        {
            public event PropertyChangedEventHandler PropertyChanged;

            public void Change(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        [Fact]
        public void ChangesInsideTheValueAreReportedAsValueDotNameUntilTheValueIsReplaced()
        {
            var option = new Option<Pair>();
            var events = new List<string>();
            option.PropertyChanged += (s, e) => events.Add(e.PropertyName);
            var first = new Pair();
            var second = new Pair();

            option.Value = first;
            // Assigning the same instance again raises nothing: the list holds one "Value" for
            // both lines.
            option.Value = first;
            first.Change("X");
            option.Value = second;
            // After replacement, the old value's change is no longer forwarded; only the second
            // "Y" arrives.
            first.Change("Y");
            second.Change("Y");

            Assert.Equal(new[] { "Value", "Value.X", "Value", "Value.Y" }, events);
        }
    }
}
