/*
 * Shows the message boxes for a set of EC2 calculation requests and writes the user's choice back
 * into the request where one is asked for. ShowDialog dispatches on the request ID to one private
 * handler per known ID and hands every other ID to the base strategy. The handlers read numeric
 * values from the request's Params by key, build the text from localized resource strings and show
 * a modal MessageBox. Only the reinforcing ratio handler sets an Answer; the others just inform.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Properties;
using System;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Anzeige der Nachricht EC2 - Meldungen
    /// </summary>
    internal class DialogShowStrategy_EC2 :DialogShowStrategyBase
    {
        public DialogShowStrategy_EC2(HDBPosition position) : base(position) {}

        /// <summary>
        /// Each known ID is cast with as to the parameter request type its handler expects; a
        /// request with a matching ID but a different type arrives as null and fails when the
        /// handler reads Params.
        /// </summary>
        public override void ShowDialog(IRequest request)
        {
            switch (request.ID)
            {
                case "RohGreaterEqualMinRoh":
                    RohGreaterEqualMinRoh(request as IParameterRequest<YesNoRequest>);
                    break;
                case "BondProofLatticeGriderDistanceToSmall":
                    BondProofLatticeGriderDistanceToSmall(request as IParameterRequest<OkRequest>);
                    break;
                case "BondProofLatticeGriderVEdGreaterVRdmax":
                    BondProofLatticeGriderVEdGreaterVRdmax(request as IParameterRequest<OkRequest>);
                    break;
                case "BondProofFailed":
                    BondProofFailed(request as IParameterRequest<OkRequest>);
                    break;
                default:
                    base.ShowDialog(request);
                    break;
            }
        }

        /// <summary>
        /// Asks whether to continue with the minimum ratio when both directional minima fit under
        /// the maximum; otherwise it reports an error and forces No. The keys min_roh_Mx,
        /// min_roh_My, min_roh_M and max_roh_M must all be present.
        /// </summary>
        private void RohGreaterEqualMinRoh(IParameterRequest<YesNoRequest> request)
        {
            double min_roh_MxMax = request.Params["min_roh_Mx"];
            double min_roh_MyMax = request.Params["min_roh_My"];
            double min_roh_MMax = request.Params["min_roh_M"];
            double max_roh = request.Params["max_roh_M"];

            string message = String.Format(Properties.Resources.TheGivenReinforcingRatioDoesNotEnsureTheMinimumBendingResistance);
            message += String.Format(Properties.Resources.AccordingToTheExpertReportThereIsNoMinimumReiforcingRatioNecessaryEC2);
            // Both directions must be within the maximum. Example: min_roh_Mx 0.20, min_roh_My
            // 0.30 and max_roh_M 0.25 fail on My and take the error branch.
            if (min_roh_MxMax <= max_roh && min_roh_MyMax <= max_roh)
            {
                message += "\n";
                message += String.Format(Properties.Resources.MinPX0MinPY1ShouldTheCalculationBeContinuedWithP2, min_roh_MxMax, min_roh_MyMax, min_roh_MMax);
                // The default button follows the answer already stored in the request, so pressing
                // Enter keeps the current choice; any result other than Yes stores No.
                if (System.Windows.MessageBox.Show(message, Resources.Warning, System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Warning,
                    request.Answer == YesNoRequest.Yes ? System.Windows.MessageBoxResult.Yes : System.Windows.MessageBoxResult.No) == System.Windows.MessageBoxResult.Yes)
                {
                    request.Answer = YesNoRequest.Yes;
                }
                else
                {
                    request.Answer = YesNoRequest.No;
                }
            }
            else
            {
                message += "\n\n";
                message += String.Format(Properties.Resources.MinPX0MinPY1TheMaximumAllowableReinforcementRationOf2IsExceededAdjustTheGeometryOrTheImpact, 
                    min_roh_MxMax, min_roh_MyMax, max_roh);
                System.Windows.MessageBox.Show(message, Resources.Error, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                request.Answer = YesNoRequest.No;
            }
        }
        /// <summary>
        /// Reports that the additional lattice girders are too close. showHDBInfo is read without a
        /// ContainsKey check, so that key must be present; it counts as set when its value is
        /// within 0.0001 of 1.
        /// </summary>
        private void BondProofLatticeGriderDistanceToSmall(IParameterRequest<OkRequest> request)
        {
            string text = string.Empty;
            bool showHDBInfo = Math.Abs(request.Params["showHDBInfo"] - 1) < 0.0001;
            int product;
            // Product is 1 only when the key exists and rounds to 1. Math.Round uses banker's
            // rounding here, so 0.6 gives 1, but 0.5 gives 0 and falls back to product 0.
            if (request.Params.ContainsKey("Product") == false || (int)Math.Round(request.Params["Product"], 0) != 1)
            {
                product = 0;
            }
            else
            {
                product = 1;
            }
            // Smooth is chosen only when the key exists and rounds to 0; a missing key or any
            // other value gives Rough. Example: 0.4 rounds to 0 and yields Smooth, while 1.0
            // yields Rough.
            Pririra.Contracts.ESurfaceRoughness surfaceRoughness =
                request.Params.ContainsKey("SurfaceRoughness") == false || (int)Math.Round(request.Params["SurfaceRoughness"], 0) != 0
                ? Pririra.Contracts.ESurfaceRoughness.Rough
                : Pririra.Contracts.ESurfaceRoughness.Smooth;
            if (product == 1)
            {
                // The decoded value is always Rough or Smooth, so Rough reaches the default branch
                // together with VeryRough.
                switch (surfaceRoughness)
                {
                    case Pririra.Contracts.ESurfaceRoughness.Smooth:
                    case Pririra.Contracts.ESurfaceRoughness.Undefined:
                        text = Properties.Resources.TheNecessaryDistanceBetweenTheAdditionalLatticeGirders;
                        break;
                    case Pririra.Contracts.ESurfaceRoughness.VeryRough:
                    default:
                        text = Properties.Resources.TheNecessaryDistanceBetweenTheAdditionalLGRough;
                        break;
                }
            }
            else
            {
                // Without product 1 the text states that the additional truss cannot be relocated
                // and that the bond is not guaranteed; the hint about the optional lattice girder
                // proof is appended only when showHDBInfo is set.
                text = Properties.Resources.TheRequiredAdditionalTrussCanNotBeRelocated;
                text += "\n\n";
                text += Properties.Resources.TheBondCanNotBeGuaranteed;
                if (showHDBInfo)
                {
                    text += "\n\n";
                    text += Properties.Resources.PleaseUseTheProofHDBOptionalLatticeGriders;
                }
            }
            System.Windows.MessageBox.Show(text, Resources.Error, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
        }
        /// <summary>
        /// Reports that the interface shear exceeds its upper limit. Product and SurfaceRoughness
        /// are decoded exactly as in the distance handler, and no showHDBInfo key is needed here.
        /// </summary>
        private void BondProofLatticeGriderVEdGreaterVRdmax(IParameterRequest<OkRequest> request)
        {
            string text = string.Empty;
            int product;
            if (request.Params.ContainsKey("Product") == false || (int)Math.Round(request.Params["Product"], 0) != 1)
            {
                product = 0;
            }
            else
            {
                product = 1;
            }
            Pririra.Contracts.ESurfaceRoughness surfaceRoughness =
                request.Params.ContainsKey("SurfaceRoughness") == false || (int)Math.Round(request.Params["SurfaceRoughness"], 0) != 0
                ? Pririra.Contracts.ESurfaceRoughness.Rough
                : Pririra.Contracts.ESurfaceRoughness.Smooth;
            if (product == 1)
            {
                switch (surfaceRoughness)
                {
                    case Pririra.Contracts.ESurfaceRoughness.Smooth:
                    case Pririra.Contracts.ESurfaceRoughness.Undefined:
                        text = Properties.Resources.TheUpperLimitOfShearAtTheInterfaceIsExceededPleaseCheck;
                        break;
                    case Pririra.Contracts.ESurfaceRoughness.VeryRough:
                    default:
                        text = Properties.Resources.TheUpperLimitOfShearAtTheInterfaceIsExceeded;
                        break;
                }
            }
            else
            {
                // For product 0 a smooth surface gets the extra hint to raise the roughness from
                // smooth to rough; a rough surface gets only the relocation and bond text.
                switch (surfaceRoughness)
                {
                    case Pririra.Contracts.ESurfaceRoughness.Smooth:
                    case Pririra.Contracts.ESurfaceRoughness.Undefined:
                        text = Properties.Resources.TheRequiredAdditionalTrussCanNotBeRelocated;
                        text += "\n\n";
                        text += Properties.Resources.TheBondCanNotBeGuaranteed;
                        text += "\n\n";
                        text += Properties.Resources.IfApplicablePleaseIncreaseTheRoughnessOfTheInterfaceSurfaceFromSmoothToRough;
                        break;
                    case Pririra.Contracts.ESurfaceRoughness.VeryRough:
                    default:
                        text = Properties.Resources.TheRequiredAdditionalTrussCanNotBeRelocated;
                        text += "\n\n";
                        text += Properties.Resources.TheBondCanNotBeGuaranteed;
                        break;
                }
            }
            System.Windows.MessageBox.Show(text, Resources.Error, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
        }

        /// <summary>
        /// Shows a fixed error text; the request's parameters are not read.
        /// </summary>
        private void BondProofFailed(IParameterRequest<OkRequest> request)
        {
            System.Windows.MessageBox.Show(Resources.TheBondCanNotBeGuaranteed, Resources.Error, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
        }
    }
}
