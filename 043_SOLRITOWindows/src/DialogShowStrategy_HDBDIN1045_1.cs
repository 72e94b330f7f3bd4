/*
 * Turns calculation requests identified by ID into message boxes and a modal options window, as a
 * dialog strategy over DialogShowStrategyBase. ShowDialog picks a handler per ID and sends
 * unmatched IDs to the base. The Yes/No handlers preselect the default button from the request's
 * current Answer and write the user's choice back into Answer, so the caller reads the outcome
 * from the same request object. The OK-style handlers only inform and set nothing.
 */
using System;
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.ViewModel;
using SOLRITO.Project;
using SOLRITO.Windows.Dialogs;

namespace SOLRITO.Windows
{
    internal class DialogShowStrategy_HDBDIN1045_1 : DialogShowStrategyBase
    {
        public DialogShowStrategy_HDBDIN1045_1(SOLRITO.Project.HDBPosition position)
            : base(position)
        {

        }

        public override void ShowDialog(SOLRITO.Contracts.IRequest request)
        {
            // Each matched case returns directly, so only IDs not listed here reach the base call
            // below the switch.
            switch (request.ID)
            {
                case "RohGreaterEqualMinRoh":
                    RohGreaterEqualMinRoh(request as IParameterRequest<YesNoRequest>);
                    return;
                case "DynamicStructuralReinforcement":
                    DynamicStructuralReinforcement();
                    return;
                case "MinimumThicknessDIN1045_1":
                    MinimumThicknessDIN1045_1();
                    return;
                case "VEdGreaterVRdmaxUseHDBShearrail":
                    VEdGreaterVRdmaxUseSOLRITOShearrail(request as IParameterRequest<YesNoRequest>);
                    return;
                case "CalculationOptionsDIN1045_1":
                    CalculationOptionsDIN1045_1(request as IOptionsRequest);
                    return;

                case "BondProofLatticeGriderDistanceToSmall":
                    BondProofLatticeGriderDistanceToSmall(request as IParameterRequest<OkRequest>);
                    return;
                case "BondProofFailed":
                    BondProofFailed(request as IParameterRequest<OkRequest>);
                    return;
            }

            base.ShowDialog(request);
        }

        /// <summary>
        /// Reports that the given reinforcement ratio misses the minimum bending resistance. If
        /// either directional minimum exceeds the allowed maximum, no choice is offered: an error
        /// is shown and Answer becomes No. Example: min_roh_Mx 0.9, min_roh_My 0.5 and max_roh_M
        /// 0.8 take the error path; with max_roh_M 1.0 the user is instead asked whether to
        /// continue with min_roh_M.
        /// </summary>
        private void RohGreaterEqualMinRoh(IParameterRequest<YesNoRequest> request)
        {
            var min_roh_dX = request.Params["min_roh_Mx"];
            var min_roh_dY = request.Params["min_roh_My"];
            var min_roh_d = request.Params["min_roh_M"];

            var max_roh_dK_plain = request.Params["max_roh_M"];

            string text1 = string.Format(Properties.Resources.TheGivenReinforcingRatioDoesNotEnsureTheMinimumBendingResistance);
            text1 += string.Format(Properties.Resources.AccordingToTheExpertReportThereIsNoMinimumReiforcingRatioNecessary);

            if (min_roh_dX > max_roh_dK_plain || min_roh_dY > max_roh_dK_plain)
            {
                text1 += "\n\n";
                text1 += String.Format(Properties.Resources.MinPX0MinPY1TheMaximumAllowableReinforcementRationOf2IsExceededAdjustTheGeometryOrTheImpact, min_roh_dX, min_roh_dY, max_roh_dK_plain);
                MessageBox.Show(text1, Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
                request.Answer = YesNoRequest.No;
            }
            else
            {
                text1 += "\n";
                text1 += String.Format(Properties.Resources.MinPX0MinPY1ShouldTheCalculationBeContinuedWithP2,
                    min_roh_dX, min_roh_dY, min_roh_d);

                // The button preselected as default mirrors the Answer already stored, so pressing
                // Enter keeps the previous choice.
                if (MessageBox.Show(text1, Properties.Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Exclamation,
                        (request.Answer == YesNoRequest.Yes) ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
                {
                    request.Answer = YesNoRequest.Yes;
                }
                else
                {
                    request.Answer = YesNoRequest.No;
                }

            }


        }

        /// <summary>
        /// Informational notice built from two resource lines; it takes no request and records no
        /// answer.
        /// </summary>
        private void DynamicStructuralReinforcement()
        {
            MessageBox.Show(
                Properties.Resources.AccordingToDIN10451IsNoPunchingShearReinforcementNecessary + "\n" +
                Properties.Resources.NTheReinforcementIsAStructuralReinforcement,
                Properties.Resources.Information,
                MessageBoxButton.OK,
                MessageBoxImage.Information);
        }

        /// <summary>
        /// Shows the DIN 1045-1 minimum-thickness error; it takes no request and records no answer.
        /// </summary>
        private void MinimumThicknessDIN1045_1()
        {
            MessageBox.Show(
                Properties.Resources.InCaseSlabsNeedPunchingShearReinforcmentFollowingDIN104511331 + "\n" +
                Properties.Resources.TheyMustHaveAMinimumThicknessOf20Cm,
                Properties.Resources.Error,
                MessageBoxButton.OK,
                MessageBoxImage.Error);
        }

        /// <summary>
        /// The header repeats the localized name of StaticLoad.VEd on both sides, so a name N reads
        /// "N &gt; N,max"; the user's Yes or No on using the shear rail is stored in Answer.
        /// </summary>
        private void VEdGreaterVRdmaxUseSOLRITOShearrail(IParameterRequest<YesNoRequest> request)
        {
            if (System.Windows.MessageBox.Show(
                       string.Format("{0} > {0},max", locVarNameService["StaticLoad.VEd"]) + "\n" +
                       Properties.Resources.DoYouWantToUseTheHDBShearRail,
                       Properties.Resources.Error,
                       System.Windows.MessageBoxButton.YesNo,
                       System.Windows.MessageBoxImage.Error,
                       (request.Answer == YesNoRequest.Yes) ? System.Windows.MessageBoxResult.Yes : System.Windows.MessageBoxResult.No)
                       == System.Windows.MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }

        }

        /// <summary>
        /// Opens the calculation options window for the request and blocks until it closes; nothing
        /// is read back here.
        /// </summary>
        private void CalculationOptionsDIN1045_1(IOptionsRequest request)
        {
            var win = new CalculationOptionsDIN1045_1Window(request);
            win.ShowDialog();
        }

        private void BondProofLatticeGriderDistanceToSmall(IParameterRequest<OkRequest> request)
        {
            // The flag arrives as a number and counts as set only within 0.0001 of 1, so 1.00005
            // adds the extra hint line and 0 does not.
            bool showSOLRITOInformation = Math.Abs((double)request.Params["showSOLRITOInfo"] - 1) < 0.0001;
            string text1 = Properties.Resources.TheRequiredAdditionalTrussCanNotBeRelocated;
            text1 += "\n";
            text1 += Properties.Resources.TheBondCanNotBeGuaranteed;
            if (showSOLRITOInformation)
            {
                text1 += "\n";
                text1 += Properties.Resources.PleaseUseTheProofHDBOptionalLatticeGriders;
            }

            MessageBox.Show(text1,
                            Properties.Resources.Error,
                            MessageBoxButton.OK,
                            MessageBoxImage.Error);

        }

        /// <summary>
        /// Shows the bond failure message only; the request's parameters and answer are not
        /// touched.
        /// </summary>
        private void BondProofFailed(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(Properties.Resources.TheBondCanNotBeGuaranteed,
                            Properties.Resources.Error,
                            MessageBoxButton.OK,
                            MessageBoxImage.Error);
        }
    }
}
