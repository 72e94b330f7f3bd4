/*
 * Drives the two dialog view models without any UI, through the shared singleton controller.
 * SelectChangedPositionAndAnswer builds a two-position project and changes the load of the
 * selected one. It hooks a handler that answers PositionChangeDialogRequested through a new
 * PositionChangeRequestDialogViewModel, then selects the other position, which raises that
 * request. The Rho test hands an OptionsRequest to its view model and answers it by choosing an
 * option.
 */
using System;
using System.Linq;
using HdbZ.Contracts.Request;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Data;
using SellaVia.Measurement;
using Xunit;

namespace SOLRITO.ViewModel.Tests
{
    /// <summary>
    /// The questions of 043's dialogs, answered through their view models as the dialogs do: the
    /// changed position before another is selected (ControlService), the reinforcement ratio
    /// options of the calculation (DialogShowStrategyBase).
    /// </summary>
    public class RequestDialogViewModelTests
    {
        /// <summary>
        /// The callback decides the answer, Apply or Cancel. The return value is looked up again in
        /// the project rather than taken from controller.Model, so the assertions see only what the
        /// answer wrote back.
        /// </summary>
        private static HDBPosition SelectChangedPositionAndAnswer(Action<PositionChangeRequestDialogViewModel> answer)
        {
            var controller = (ViewController)ApplicationServices.getSingletonService<IViewController>();
            StructureData data = controller.Root;
            // The controller is a process-wide singleton, so earlier tests may have left positions
            // in it; the text lookups below assume exactly "1" and "2".
            data.Clear();
            controller.Add(new HDBPosition { Text = "1" });
            controller.Add(new HDBPosition { Text = "2" });
            StructureElement first = data.CurrentComponentContains("1");
            // Selecting "1" makes it the controller's model, which the next line casts and edits
            // to a static VEd of 620 kN that the project does not hold yet.
            data.SelectedElement = first;
            ((HDBPosition)controller.Model).Loads.StaticLoad.set_VEd(Pointload.kN, 620);
            // Built only when the request fires: Arguments carry the pending selection change,
            // StructurePosition the edited model, and DataElementService the controller that
            // carries the answer out.
            EventHandler<PositionChangeEventArgs> dialog = (sender, e) => answer(new PositionChangeRequestDialogViewModel
            {
                Arguments = e,
                StructurePosition = controller.Model as StructurePosition,
                DataElementService = controller
            });
            // Hooked only around this one selection change, so later tests on the shared
            // controller do not reach this handler.
            controller.PositionChangeDialogRequested += dialog;
            // Selecting "2" while "1" holds unsaved changes raises the request; the answer decides
            // whether the switch happens.
            data.SelectedElement = data.CurrentComponentContains("2");
            controller.PositionChangeDialogRequested -= dialog;
            return (HDBPosition)data.CurrentComponentContains("1");
        }

        [Fact]
        public void AppliedChangesLandInTheProjectAndTheOtherPositionIsSelected()
        {
            HDBPosition first = SelectChangedPositionAndAnswer(viewModel => viewModel.Apply());

            // 6 is the precision in decimal places: the 620 kN set on the edited model must have
            // reached the project's position.
            Assert.Equal(620, first.Loads.StaticLoad.get_VEd(Pointload.kN), 6);
            Assert.Equal("2", ApplicationServices.getSingletonService<IDataElementService>().Root.SelectedElement.Text);
        }

        [Fact]
        public void CancelKeepsTheChangedPositionShownAndTheProjectUnchanged()
        {
            HDBPosition first = SelectChangedPositionAndAnswer(viewModel => viewModel.Cancel());

            // After Cancel the project's position still has no static VEd, and the selection stays
            // on "1".
            Assert.Equal(0, first.Loads.StaticLoad.get_VEd(Pointload.kN), 6);
            Assert.Equal("1", ApplicationServices.getSingletonService<IDataElementService>().Root.SelectedElement.Text);
        }

        [Fact]
        public void OnlyEnabledRhoOptionsAreOfferedAndTheChoiceAnswersTheRequest()
        {
            var viewModel = new RhoOptionsRequestDialogViewModel();
            bool told = false;
            viewModel.PropertyChanged += (sender, e) => told = true;
            // Three options, one of them disabled: only enabled ones may reach the view model's
            // list.
            var request = new OptionsRequest("RhoOptions", null);
            request.Options.Add(new RequestOption("IncreaseRho", true));
            request.Options.Add(new RequestOption("HDBShearrail", false));
            request.Options.Add(new RequestOption("Cancel", true));

            // At least one of these two assignments must raise PropertyChanged for told to turn
            // true.
            viewModel.OptionsRequest = request;
            // Options holds only IncreaseRho and Cancel, so Last() is Cancel; choosing it writes
            // the request's Answer.
            viewModel.SelectedOption = viewModel.Options.Last();

            Assert.True(told);
            Assert.Equal(new[] { "IncreaseRho", "Cancel" }, viewModel.Options.Select(option => option.ID));
            Assert.Equal("Cancel", request.Answer.ID);
        }
    }
}
