/*
 * Displays messages and option dialogs for calculation requests by request ID, layered on
 * DialogShowStrategy_EC2: it intercepts the dynamic structural reinforcement notice and four
 * minimum-ratio option requests, and passes every other ID to the base strategy unchanged.
 */
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.ViewModel;
using SOLRITO.Project;

namespace SOLRITO.Windows
{
    internal class DialogShowStrategy_ETA : DialogShowStrategy_EC2
    {
        public DialogShowStrategy_ETA(SOLRITO.Project.HDBPosition position)
            : base(position)
        {

        }

        public override void ShowDialog(SOLRITO.Contracts.IRequest request)
        {
            switch (request.ID)
            {
                case "DynamicStructuralReinforcement":
                    DynamicStructuralReinforcement();
                    return;
                // All four ratio request IDs share one handler; the `as` cast yields null when the
                // request does not implement IOptionsRequest, and that null is passed on as is.
                case "RhoXYOptionsRequestMinRoh_NA9_3_1_1":
                case "RhoAsxAsyOptionsRequestMinRoh_NA9_3_1_1":
                case "RhoNxNyOptionsRequestMinRoh_NA9_3_1_1":
                case "RhoDxDyOptionsRequestMinRoh_NA9_3_1_1":
                    RhoOptionsRequestMinRoh(request as IOptionsRequest);
                    return;
                default:
                    base.ShowDialog(request);
                    return;
            }
        }

        private void DynamicStructuralReinforcement()
        {
            MessageBox.Show(
                Properties.Resources.AccordingToDINEN199211Para686IsAfterFatige + "\n" +
                Properties.Resources.NTheReinforcementIsAStructuralReinforcement,
                Properties.Resources.Information,
                MessageBoxButton.OK,
                MessageBoxImage.Information);
        }
    }
}
