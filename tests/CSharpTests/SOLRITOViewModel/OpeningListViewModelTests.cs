using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    /// <summary>
    /// The openings list of 043's geometry page, worked through the view model its list and buttons
    /// are bound to; the rows show cm, the main length unit.
    /// </summary>
    public class OpeningListViewModelTests
    {
        [Fact]
        public void OpeningsAreAddedAndInsertedBeforeTheSelectedOneThroughTheList()
        {
            var position = new HDBPosition();
            ApplicationServices.getSingletonService<IViewController>().Model = position;
            // The list follows the position's changes through WPF's CommandManager, which Mono
            // lacks: each list here is detached and made anew, as a page shown anew makes it.
            var openings = new OpeningListViewModel();
            openings.detach();
            openings.AddCommand.Execute(null);
            openings = new OpeningListViewModel();
            openings.detach();
            openings.Openings[0].xs = "60";

            // Insert before the first row (it took index -1 and failed).
            openings.InsertCommand.Execute(openings.Openings[0]);

            Assert.Equal(new[] { 500.0, 600.0 }, position.Geometry.OpeningsList.Select(o => o.get_xs(Linear.mm)));
            Assert.True(openings.RemoveCommand.CanExecute(openings.Openings.ToList()));
        }
    }
}
