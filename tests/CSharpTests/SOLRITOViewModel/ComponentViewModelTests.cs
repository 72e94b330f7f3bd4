using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Data;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    public class ComponentViewModelTests
    {
        [Fact]
        public void EditingTheTextsWhileAPositionIsSelectedChangesNothing()
        {
            var controller = (ViewController)ApplicationServices.getSingletonService<IViewController>();
            StructureData data = controller.Root;
            data.Clear();
            controller.Add(new HDBPosition { Text = "1" });
            data.SelectedElement = data.CurrentComponentContains("1");
            var viewModel = new ComponentViewModel();

            // The selection is a position, not a component: the fields show empty texts and an
            // edit has nothing to write to.
            viewModel.Designation = "Level 2";
            viewModel.Description = "Slab over the garage";

            Assert.Equal("", viewModel.Designation);
            Assert.Equal("1", data.SelectedElement.Text);
            viewModel.detach();
        }
    }
}
