/*
 * Exercises services taken from the process-wide ApplicationServices instance, so state set in one
 * test is seen by the next. The PLUS service stays locked, disabled and at its defaults after a
 * wrong password. SIA 262 option changes are raised on the PLUS service under their path. The
 * variable-name service maps property paths to name and index. The focus service raises GotFocus,
 * and the theme service reads back what is set.
 */
using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.Extended.Tests
{
    public class ServiceTests
    {
        /// <summary>
        /// Looks the service up by type; "as" yields null if none is registered under that type.
        /// </summary>
        private static T Service<T>() where T : class => ApplicationServices.GetInstance().GetService(typeof(T)) as T;

        [Fact]
        public void AWrongPasswordLeavesPlusLockedAndTheOptionsAtTheirDefaults()
        {
            var plus = Service<IPlusService>();
            var events = new List<string>();
            PropertyChangedEventHandler handler = (s, e) => events.Add(e.PropertyName);
            plus.PropertyChanged += handler;

            // WillUnlock reports whether the password would unlock; "PLUS" is rejected here.
            Assert.False(plus.WillUnlock("PLUS"));
            // The PLUS check box of the menu sets Enabled; locked, it stays off.
            plus.Enabled = true;
            // The handler is removed before the checks, so only events raised by the two calls
            // above count.
            plus.PropertyChanged -= handler;

            Assert.False(plus.IsUnlock);
            Assert.False(plus.Enabled);
            Assert.False(plus.IsActive);
            // Not even the attempt to set Enabled raised an event.
            Assert.Empty(events);
            Assert.False(plus.Allow_FDBII);
            // The manual limit keeps its default of 5.5 while PLUS is locked.
            Assert.Equal(5.5, plus.Maxls_n_x_dmManual);
            // SIA 262 case 2 divides the moments by 4 and 8, as the kernel does without PLUS.
            Assert.Equal(4, plus.SIA262Option.MomentPairs[1].Value.X);
            // MomentPairs[1] is case 2, and its X and Y are the divisors 4 and 8.
            Assert.Equal(8, plus.SIA262Option.MomentPairs[1].Value.Y);
        }

        [Fact]
        public void ASia262OptionChangeIsAnnouncedUnderItsPathForTheCalculation()
        {
            var plus = Service<IPlusService>();
            var events = new List<string>();
            PropertyChangedEventHandler handler = (s, e) => events.Add(e.PropertyName);
            plus.PropertyChanged += handler;

            // Setting true and then false raises one event each, both under the prefixed path.
            plus.SIA262Option.CalculationOnHDB974 = true;
            plus.SIA262Option.CalculationOnHDB974 = false;
            plus.PropertyChanged -= handler;

            // The name carries the "SIA262Option." prefix, so listeners on the PLUS service can
            // tell which option changed.
            Assert.Equal(new[] { "SIA262Option.CalculationOnHDB974", "SIA262Option.CalculationOnHDB974" }, events);
        }

        [Fact]
        public void SlabDmIsNamedDWithIndexMAndAnUnknownPathHasNoName()
        {
            var names = Service<IVarNameService>();

            // A path maps to a name and a separate index: "Slab.dm" gives "d" and "m".
            Assert.Equal("d", names["Slab.dm"].Name);
            Assert.Equal("m", names["Slab.dm"].Index);
            // A message shows name and index together.
            Assert.Equal("VEd", names["StaticLoad.VEd"].ToString());
            // An unknown path gives null rather than throwing.
            Assert.Null(names["Slab.unknown"]);
        }

        [Fact]
        public void AFocusSetRaisesGotFocusForTheObjectAndProperty()
        {
            var focus = Service<IFocusService>();
            object sender = "none";
            string propertyName = null;
            PropertyChangedEventHandler handler = (s, e) => { sender = s; propertyName = e.PropertyName; };
            focus.GotFocus += handler;

            // Focus accepts a null object with a property name and returns true.
            Assert.True(focus.Focus(null, "Column.a"));
            focus.GotFocus -= handler;

            // GotFocus passes the focused object as its sender, here null.
            Assert.Null(sender);
            Assert.Equal("Column.a", propertyName);
            // Without a property name, Focus returns false.
            Assert.False(focus.Focus(null, null));
        }

        [Fact]
        public void AThemeSetIsReadBack()
        {
            var themes = Service<IThemesService>();

            // The name set must be among the offered themes, as the last assertion checks.
            themes.Theme = "Black";

            Assert.Equal("Black", themes.Theme);
            // The reading of Theme must be one of Themes.
            Assert.Contains(themes.Theme, themes.Themes);
        }
    }
}
