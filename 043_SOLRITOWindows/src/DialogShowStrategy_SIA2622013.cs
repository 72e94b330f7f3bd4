/*
 * Extends the SIA 262 dialog strategy with messages for the securing-against-total-collapse checks
 * and its own dynamic structural reinforcement notice. ShowDialog handles those three IDs first
 * and passes every other ID to DialogShowStrategy_SIA262, which in turn falls back to its base.
 */
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.ViewModel;
using SOLRITO.Project;

namespace SOLRITO.Windows
{
    internal class DialogShowStrategy_SIA2622013 : DialogShowStrategy_SIA262
    {
        public DialogShowStrategy_SIA2622013(SOLRITO.Project.HDBPosition position)
            : base(position)
        {

        }

        public override void ShowDialog(SOLRITO.Contracts.IRequest request)
        {
            // Handling DynamicStructuralReinforcement here means this class's notice is shown for
            // that ID instead of any handling further down the chain.
            switch (request.ID)
            {
                case "SecuringAgainstTotalCollapse_kbetaIsNull":
                    SecuringAgainstTotalCollapse_kbetaIsNull(request as IParameterRequest<OkRequest>);
                    return;
                case "SecuringAgainstTotalCollapse_VdresGreaterMaxVRdres":
                    SecuringAgainstTotalCollapse_VdresGreaterMaxVRdres(request as IParameterRequest<OkRequest>);
                    return;                
                case "DynamicStructuralReinforcement":
                    DynamicStructuralReinforcement();
                    return;
            }

            base.ShowDialog(request);
        }

        /// <summary>
        /// Both collapse notices are informational errors: they ignore the request's parameters and
        /// leave its answer untouched.
        /// </summary>
        private void SecuringAgainstTotalCollapse_kbetaIsNull(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(Properties.Resources.TotalCollapse_TheFactorKCouldNotBeDetermined,
            Properties.Resources.Error,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
        }

        private void SecuringAgainstTotalCollapse_VdresGreaterMaxVRdres(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(Properties.Resources.TheCollapseReinforcementIsNotSpreadWideEnough,
            Properties.Resources.Error,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
        }

        /// <summary>
        /// Same layout as the other strategies' notices, with the SIA-specific first line.
        /// </summary>
        private void DynamicStructuralReinforcement()
        {
            MessageBox.Show(
                Properties.Resources.AccordingToSIA2622013NoPunchingShearReinfo + "\n" +
                Properties.Resources.NTheReinforcementIsAStructuralReinforcement,
                Properties.Resources.Information,
                MessageBoxButton.OK,
                MessageBoxImage.Information);
        }
    }
}
