/*
 * Checks the dependency rules that the program's production container composes, by changing the
 * view controller's position and reading back both the adjusted values and the messages the
 * service holds. xUnit makes a new instance of the class for each test, so each test gets a fresh
 * container and a fresh position with the design code "ETA". Under that code, a slab-type or
 * arrangement change makes the rules overwrite heights and covers and post warnings. The service
 * itself enumerates those messages, and it empties again once the trigger is undone or the user
 * types the value. Under any other design code, the rules do nothing.
 */
using System;
using System.Linq;
using ASFrame.Extensions;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.DependencyRules.Tests
{
    public class DependencyRuleTests
    {
        /// <summary>
        /// Enumerates the current validation messages, each with an ID, Type, Text and
        /// PropertyName, and raises Changed. The tests query it with Single, Empty and Select.
        /// </summary>
        private readonly IDependencyService service;
        private readonly HDBPosition position;

        // The dependency service as the program registers it, composing the rules it finds in the
        // program folder, and the position of the view controller it attaches them to.
        public DependencyRuleTests()
        {
            var services = new ApplicationServices(ApplicationRuntime.Production);
            services.LoadServices(new[] { typeof(ApplicationServices).Assembly, typeof(DependencyService).Assembly });
            service = ((IServiceProvider)services).GetService<IDependencyService>();
            position = (HDBPosition)((IServiceProvider)services).GetService<IViewController>().Model;
            // The rules act only under this design code: the test with "DIN 1045-1" shows the same
            // changes leaving the position untouched.
            position.Common.DesignCode = "ETA";
        }

        [Fact]
        public void AGroundSlabSetsHeightStaticHeightAndLowerCoverThroughTheRulesTheServiceFound()
        {
            // Exactly five rules must be composed from the two loaded assemblies, so adding or
            // removing a rule changes this count.
            Assert.Equal(5, service.Rules.Cast<IDependencyRule>().Count());
            // A height set before the type change is what the rule must give back when the slab
            // returns to cast-in-situ.
            position.Geometry.Slab.h[Linear.mm] = 320;

            // The bottom plate forces three values at once: h to 500 mm, dm to 455 mm and the
            // lower cover Cu from 30 to 35 mm.
            position.Geometry.Slab.SlabType = SlabTyp.BottomPlate;
            Assert.Equal(500, position.Geometry.Slab.h[Linear.mm], 6);
            Assert.Equal(455, position.Geometry.Slab.dm[Linear.mm], 6);
            Assert.Equal(35, position.Geometry.Slab.Cu[Linear.mm], 6);
            // Single throws unless exactly one message has ID 1002, the height notice.
            var message = service.Single(m => m.ID == 1002);
            Assert.Equal(EValidationType.Warning, message.Type);
            Assert.Equal("The slab height was set to 500 mm for this slab type.", message.Text);
            // The property name is matched with a lowercase "cu", exactly as the rule posts it.
            Assert.Equal("The lower concrete cover was increased to 35 mm for this slab type.", service.Single(m => m.PropertyName == "Slab.cu").Text);

            // Back to a cast-in-situ slab: the remembered values return and the messages go.
            position.Geometry.Slab.SlabType = SlabTyp.CastInSituSlab;
            Assert.Equal(320, position.Geometry.Slab.h[Linear.mm], 6);
            Assert.Equal(30, position.Geometry.Slab.Cu[Linear.mm], 6);
            // Once the trigger is undone, every message of this rule has to be withdrawn, not only
            // the values restored.
            Assert.Empty(service);
        }

        [Fact]
        public void AnHdbZArrangementChangeRaisesTheUpperCoverToItsMinimumWithItsMessage()
        {
            // Counts Changed events to check that one arrangement change is announced once.
            var changes = 0;
            service.Changed += (s, e) => changes++;

            position.Arrangement.Art = HDBArt.HDBZ;
            Assert.Equal(35, position.Geometry.Slab.Co[Linear.mm], 6);
            var message = service.Single();
            Assert.Equal(1001, message.ID);
            Assert.Equal("Slab.co", message.PropertyName);
            Assert.Equal("The upper concrete cover was increased to 35 mm for the HDB-Z arrangement.", message.Text);
            // One event, although the rule both changed Co and posted its message.
            Assert.Equal(1, changes);

            // A cover typed by hand is kept: the notice goes and leaving HDB-Z restores nothing.
            position.Geometry.Slab.Co[Linear.mm] = 40;
            // Setting Co by hand withdraws the message.
            Assert.Empty(service);
            position.Arrangement.Art = HDBArt.HDB;
            Assert.Equal(40, position.Geometry.Slab.Co[Linear.mm], 6);
        }

        [Fact]
        public void RulesLeaveThePositionAloneUnderOtherDesignCodes()
        {
            // The design code is set first, so none of the following changes meets a rule that
            // applies.
            position.Common.DesignCode = "DIN 1045-1";
            position.Arrangement.Art = HDBArt.HDBZ;
            position.Geometry.Slab.SlabType = SlabTyp.BottomPlate;
            // Both covers keep their 30 mm default under this code, despite HDB-Z and the bottom
            // plate.
            Assert.Equal(30, position.Geometry.Slab.Co[Linear.mm], 6);
            Assert.Equal(30, position.Geometry.Slab.Cu[Linear.mm], 6);
            // No message is posted either.
            Assert.Empty(service);
        }

        [Fact]
        public void StaticHeightsFollowTheSlabTypeOnlyInXUnderEta()
        {
            // A single foundation posts message 1003 and sets dm to 455 mm, but only in x.
            position.Geometry.Slab.SlabType = SlabTyp.SingleFoundation;
            Assert.Equal(455, position.Geometry.Slab.dm[Linear.mm], 6);
            // DmY keeps its 250 mm and gets no message, as the next assertion checks.
            Assert.Equal(250, position.Geometry.Slab.DmY[Linear.mm], 6);
            Assert.Contains(1003, service.Select(m => m.ID));
            Assert.DoesNotContain(service, m => m.PropertyName == "Slab.DmY");
        }
    }
}
