/*
 * Drives the parts list wizard view model without its window and checks the lists it leaves in the
 * parts list manager. One list holds per-position lines, each marking's count multiplied by the
 * position count; the other holds sums over all positions. Each test clears the project root,
 * builds positions from marking names and calls FinishWizard, whose parameter selects which
 * positions are listed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Data;
using SellaVia.Math;
using Xunit;

namespace SOLRITO.PartsList.Tests
{
    public class PartsListTests
    {
        /// <summary>
        /// Builds a position with one HdbZ position per given marking name, all at the origin, so
        /// the same name given twice counts twice.
        /// </summary>
        private static HDBPosition Position(string text, int count, params string[] elements)
        {
            var position = new HDBPosition { Text = text };
            position.Common.Count = count;
            position.CAD.HdbZPositions = elements.Select(e => ProductFactory.CreateHdbZPosition(new Vector2D(0, 0), 0, e)).ToList();
            return position;
        }

        /// <summary>The wizard's view model without its window: the tree ticks the positions, Finish makes the list.</summary>
        private static IPartsLists FinishWizard(object parameter)
        {
            // The manager is shared across tests, so its Positions list is emptied by reflection
            // before each run; otherwise positions from an earlier test would be listed too.
            var service = (IPartsListManager)ApplicationServices.GetInstance().GetService(typeof(IPartsListManager));
            ((List<IPosition>)service.GetType().GetProperty("Positions").GetValue(service)).Clear();
            var wizardType = service.GetType().Assembly.GetType("SOLRITO.PartsList.ViewModel.PartsListWizardViewModel");
            // A null parameter lists every position in the tree; a list of data elements lists
            // only those.
            var wizard = Activator.CreateInstance(wizardType, parameter);
            wizardType.GetMethod("Finish").Invoke(wizard, new object[] { SOLRITO.OrderList.EWizardResult.Print });
            return service.PartsListy;
        }

        [Fact]
        public void TheListOfTwoPositionsSumsEachMarkingTimesThePositionCount()
        {
            var data = (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;
            data.Clear();
            var level = new StructureComponent { Text = "Level 1" };
            level.List.Add(Position("P1", 2, "HDB-Z B", "HDB-Z A", "HDB-Z A"));
            level.List.Add(Position("P2", 3, "HDB-Z A"));
            data.RootComponent.List.Add(level);

            var list = FinishWizard(null);

            // Positions inside a structure component are named with the component's text in front.
            Assert.Equal(new[] { "Level 1 - P1", "Level 1 - P1", "Level 1 - P2" }, list.PartsListSinglePositionsList.Select(l => l.Position));
            Assert.Equal(new[] { "HDB-Z A", "HDB-Z B", "HDB-Z A" }, list.PartsListSinglePositionsList.Select(l => l.Description));
            // P1 has A twice and B once at count 2, giving 2 · 2 = 4 and 1 · 2 = 2; P2 has A once
            // at count 3. P1's lines come in the order A, B although B was given first.
            Assert.Equal(new[] { 4, 2, 3 }, list.PartsListSinglePositionsList.Select(l => l.CombinationsPerPositionTotal));
            Assert.Equal(new[] { "HDB-Z A", "HDB-Z B" }, list.PartsListSumOfPositionsList.Select(l => l.Description));
            // The sums add the A lines across positions, 4 + 3 = 7, and keep B's 2.
            Assert.Equal(new[] { 7, 2 }, list.PartsListSumOfPositionsList.Select(l => l.CombinationsSumTotal));
        }

        [Fact]
        public void OnlyThePositionsCheckedInTheExplorerAreListed()
        {
            var data = (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;
            data.Clear();
            var p1 = Position("P1", 2, "HDB-Z A");
            var p2 = Position("P2", 3, "HDB-Z B");
            data.RootComponent.List.Add(p1);
            data.RootComponent.List.Add(p2);

            var list = FinishWizard(new List<DataElement> { p2 });

            var line = Assert.Single(list.PartsListSinglePositionsList);
            Assert.Equal("P2", line.Position);
            // P1 is left out, so the only sum is P2's single marking times 3.
            Assert.Equal(3, Assert.Single(list.PartsListSumOfPositionsList).CombinationsSumTotal);
        }
    }
}
