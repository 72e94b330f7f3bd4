/*
 * Tests the first page of the PARTcommunity export wizard through reflection, reaching the
 * service's Positions list and the internal TreeViewViewModel by name. The tree is built over a
 * project with one level of three positions, with the second preselected. Ticking and unticking
 * nodes adds positions to and removes them from the service's list, and parent nodes show null
 * when partly ticked.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SellaVia.Data;
using SOLRITO.Contracts;
using SOLRITO.Project;
using Xunit;

namespace SOLRITO.PARTcommunity.Tests
{
    public class ExportWizardTests
    {
        /// <summary>
        /// The export service is looked up without a cast, only as an object for reflection.
        /// </summary>
        private static object Service => ApplicationServices.GetInstance().GetService(typeof(IPARTcommunityExportService));

        /// <summary>
        /// Reads the public Positions property, a list shared with the wizard that the tests clear
        /// and inspect.
        /// </summary>
        private static List<IPosition> Positions => (List<IPosition>)Service.GetType().GetProperty("Positions").GetValue(Service);

        /// <summary>
        /// Reads any public property by name.
        /// </summary>
        private static object Get(object item, string name) => item.GetType().GetProperty(name).GetValue(item);

        /// <summary>
        /// Takes the child at index from an Items collection viewed as IList.
        /// </summary>
        private static object Node(object items, int index) => ((IList)items)[index];

        /// <summary>
        /// The first page's tree, as the wizard makes it, on a level with three positions, the
        /// second preselected in the project explorer.
        /// </summary>
        private static (object Tree, HDBPosition[] Positions) Tree()
        {
            // The project root is cleared, so the tree contains only the level built here.
            var data = (HdbData)ApplicationServices.getSingletonService<IDataElementService>().Root;
            data.Clear();
            var level = new StructureComponent { Text = "Level 1" };
            var positions = new[] { "P1", "P2", "P3" }.Select(t => new HDBPosition { Text = t }).ToArray();
            foreach (var position in positions)
                level.List.Add(position);
            data.RootComponent.List.Add(level);
            // Emptied first, so every entry afterwards comes from the tree.
            Positions.Clear();
            // The view model type is found by its full name in the service's assembly.
            var treeType = Service.GetType().Assembly.GetType("SOLRITO.PARTcommunity.TreeViewViewModel");
            // The list passed to the constructor holds the preselected elements, here only P2.
            return (Activator.CreateInstance(treeType, new List<DataElement> { positions[1] }), positions);
        }

        [Fact]
        public void TickingInTheTreeChoosesThePositionsOfTheExport()
        {
            var (tree, positions) = Tree();
            // The tree's single root comes first, and the level is its first child.
            object root = Node(Get(tree, "Items"), 0);
            object level = Node(Get(root, "Items"), 0);
            // Building the tree has already added the preselected P2 to the service's list.
            Assert.Equal(new IPosition[] { positions[1] }, Positions);
            // With one of three positions ticked, the level's IsChecked is null.
            Assert.Null(Get(level, "IsChecked"));

            // Ticking the level ticks its positions; unticking one leaves the level partly ticked.
            level.GetType().GetProperty("IsChecked").SetValue(level, true);
            // The level's third child is P3.
            object p3 = Node(Get(level, "Items"), 2);
            p3.GetType().GetProperty("IsChecked").SetValue(p3, false);

            // P2 stays first, and ticking the level appended P1 and P3; unticking P3 removed it
            // again.
            Assert.Equal(new IPosition[] { positions[1], positions[0] }, Positions);
            // The partly ticked level makes the root null as well.
            Assert.Null(Get(root, "IsChecked"));
        }
    }
}
