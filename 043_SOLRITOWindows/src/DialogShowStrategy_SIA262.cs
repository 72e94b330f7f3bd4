/*
 * Maps SIA 262 calculation requests to message boxes and a ratio options dialog, as a dialog
 * strategy over DialogShowStrategyBase. ShowDialog dispatches by request ID and hands unmatched
 * IDs to the base; DialogShowStrategy_SIA2622013 builds on this class by intercepting further IDs
 * first. Yes/No questions preselect their default button from the request's current Answer and
 * store the user's choice back into it, while OK-type notices only display text. Two handlers
 * override base hooks, replacing the base versions for this strategy.
 */
using System;
using System.Windows;
using SOLRITO.Contracts;
using SOLRITO.ViewModel;
using SOLRITO.Project;
using SOLRITO.Windows.Dialogs;

namespace SOLRITO.Windows
{
    internal class DialogShowStrategy_SIA262 : DialogShowStrategyBase
    {
        public DialogShowStrategy_SIA262(SOLRITO.Project.HDBPosition position)
            : base(position)
        {

        }

        public override void ShowDialog(SOLRITO.Contracts.IRequest request)
        {
            switch (request.ID)
            {
                case "DmCorrespondingDiameter":
                    DmCorrespondingDiameter(request as IParameterRequest<YesNoRequest>);
                    return;
                case "RohGreaterEqualMinRoh":
                    RohGreaterEqualMinRoh(request as IParameterRequest<YesNoRequest>);
                    return;
                case "VEdGreaterVRdmaxIncreaseRoh":
                    VEdGreaterVRdmaxIncreaseRoh(request as IParameterRequest<YesNoRequest>);
                    return;
                case "VEdGreaterVRdmaxUseHDBShearrail":
                    VEdGreaterVRdmaxUseSOLRITOShearrail(request as IParameterRequest<YesNoRequest>);
                    return;
                case "RohGreaterMaxRoh":
                    RohGreaterMaxRoh(request as IParameterRequest<OkRequest>);
                    return;
                case "RissShearRail":
                    RissShearRail(request as IParameterRequest<YesNoRequest>);
                    return;
                case "MaximumAllowableLocalConcretePressure":
                    MaximumAllowableLocalConcretePressure(request as IParameterRequest<OkRequest>);
                    return;
                case "SelectionOfAnEuropilzIsNotPossible":
                    SelectionOfAnEuropilzIsNotPossible(request as IParameterRequest<OkRequest>);
                    return;
            }

            // Reached only when no case above matched, since each case returns.
            base.ShowDialog(request);
        }

        /// <summary>
        /// Unlike the DIN 1045-1 variant, the minimum x and y ratios go into the opening sentence
        /// and the question is whether to adjust the ratio rather than continue. If either minimum
        /// exceeds max_roh_M, only an error is shown and Answer is forced to No; for example,
        /// minima 0.6 and 0.4 with a maximum of 0.5 take that path.
        /// </summary>
        private void RohGreaterEqualMinRoh(IParameterRequest<YesNoRequest> request)
        {
            var min_roh_dX = request.Params["min_roh_Mx"];
            var min_roh_dY = request.Params["min_roh_My"];

            var max_roh_dK_plain = request.Params["max_roh_M"];

            string text1 = String.Format(Properties.Resources.TheGivenReinforcingRatioDoesNotEnsureTheMinimumBendingMomentsMinPX0MinPY1, min_roh_dX, min_roh_dY);

            if (min_roh_dX > max_roh_dK_plain || min_roh_dY > max_roh_dK_plain)
            {
                text1 += String.Format(Properties.Resources.TheMaximumAllowableReinforcementRationOf0000IsExceededAdjustTheGeometryOrTheImpact, max_roh_dK_plain);
                MessageBox.Show(text1, Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
                request.Answer = YesNoRequest.No;
            }
            else
            {
                text1 += Properties.Resources.ShouldTheReinforcingRationBeAdjusted;

                // The default button follows the stored Answer, so confirming with Enter keeps the
                // earlier choice.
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
        /// Asks whether to raise the reinforcement ratio to erf_roh_x and erf_roh_y, under an "N
        /// &gt; N,max" header built from the localized StaticLoad.VEd name; the choice goes into
        /// Answer.
        /// </summary>
        private void VEdGreaterVRdmaxIncreaseRoh(IParameterRequest<YesNoRequest> request)
        {
            var erf_roh_x = request.Params["erf_roh_x"];
            var erf_roh_y = request.Params["erf_roh_y"];

            if (System.Windows.MessageBox.Show(
                       string.Format("{0} > {0},max", locVarNameService["StaticLoad.VEd"]) + "\n" +
                       String.Format(Properties.Resources.WouldYouLikeToIncreaseTheReinforcementRatioUpToPx0000Py1000, erf_roh_x, erf_roh_y),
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
        /// Same question as in the DIN 1045-1 strategy, but with a blank line between the header
        /// and the question.
        /// </summary>
        private void VEdGreaterVRdmaxUseSOLRITOShearrail(IParameterRequest<YesNoRequest> request)
        {
            if (System.Windows.MessageBox.Show(
                       string.Format("{0} > {0},max", locVarNameService["StaticLoad.VEd"]) + "\n\n" +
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
        /// The limit in the message is the fixed value 0.5 passed as the format argument; the
        /// request's parameters are not read and no answer is set.
        /// </summary>
        private void RohGreaterMaxRoh(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(String.Format(Properties.Resources.TheNonDimensionalHeightOfCompressionAreaIsGreaterThan000, 0.5),
            Properties.Resources.Error,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
        }

        private void RissShearRail(IParameterRequest<YesNoRequest> request)
        {
            // Same VEd header as the SOLRITO shear-rail question. Only the product offered
            // differs.
            if (System.Windows.MessageBox.Show(
                       string.Format("{0} > {0},max", locVarNameService["StaticLoad.VEd"]) + "\n\n" +
                       Properties.Resources.DoYouWantToUseTheRISSShearRail,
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
        /// Notice only; the request's parameters and answer are not touched.
        /// </summary>
        private void MaximumAllowableLocalConcretePressure(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(Properties.Resources.TheMaximumAllowableLocalConcretePressureHasBeenExceeded,
            Properties.Resources.Error,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
        }

        /// <summary>
        /// Notice only, like the one above; the message text is fixed and the request is not read.
        /// </summary>
        private void SelectionOfAnEuropilzIsNotPossible(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(Properties.Resources.SelectionOfAnEuropilzIsNotPossible,
            Properties.Resources.Error,
            MessageBoxButton.OK,
            MessageBoxImage.Error);
        }

        /// <summary>
        /// Builds the effective-depth warning from whichever parameters are present, checking each
        /// key before reading it. An ideal-diameter line for x appears only when approximateX,
        /// tolerance and dmx all exist, and likewise for y with approximateY and dmy; the apply
        /// lines need only the approximate value. Example: with only approximateX, tolerance and
        /// dmx present, the message gets one ideal line and one "dm,x" apply line, and the y parts
        /// are skipped.
        /// </summary>
        protected override void DmCorrespondingDiameter(IParameterRequest<YesNoRequest> request)
        {
            string text1 = Properties.Resources.TheEffectiveDepthDoesNotCorrespondToBarDiameter;
            text1 += Environment.NewLine + Environment.NewLine;

            if (request.Params.ContainsKey("approximateX") && request.Params.ContainsKey("tolerance") && request.Params.ContainsKey("dmx"))
            {
                // IdealDm12345 receives five arguments: the approximate value, the tolerance, the
                // dmx value, the unit "mm" and the direction label.
                text1 += String.Format(Properties.Resources.IdealDm12345,
                    request.Params["approximateX"],
                    request.Params["tolerance"],
                    request.Params["dmx"],
                    "mm",
                    "dm,x");
            }

            if (request.Params.ContainsKey("approximateY") && request.Params.ContainsKey("tolerance") && request.Params.ContainsKey("dmy"))
            {
                text1 += Environment.NewLine;
                text1 += String.Format(Properties.Resources.IdealDm12345,
                    request.Params["approximateY"],
                    request.Params["tolerance"],
                    request.Params["dmy"],
                    "mm",
                    "dm,y");
            }

            text1 += Environment.NewLine + Environment.NewLine;

            if (request.Params.ContainsKey("approximateX"))
            {
                text1 += String.Format(Properties.Resources.ApplyPropertyToValue_Format,
                    "dm,x",
                    request.Params["approximateX"],
                    "mm");
                text1 += Environment.NewLine;
            }

            if (request.Params.ContainsKey("approximateY"))
            {
                text1 += String.Format(Properties.Resources.ApplyPropertyToValue_Format,
                    "dm,y",
                    request.Params["approximateY"],
                    "mm");
            }

            // The answer to the question is stored in Answer; the default button follows its
            // previous value.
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

        /// <summary>
        /// Replaces the base hook with the ratio options dialog. The request is handed to the view
        /// model taken from the dialog's DataContext before the dialog is shown modally, so the
        /// view model works on the same request object. That view model must already be the
        /// DataContext, because the `as` cast would otherwise yield null.
        /// </summary>
        protected override void RhoOptionsRequestMinRoh(IOptionsRequest request)
        {
            RhoOptionsRequestDialog dialog = new RhoOptionsRequestDialog();
            (dialog.DataContext as RhoOptionsRequestDialogViewModel).OptionsRequest = request;
            dialog.ShowDialog();
        }
    }
}
