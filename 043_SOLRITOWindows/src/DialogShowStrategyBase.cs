/*
 * Turns calculation requests that need a user decision or notice into WPF message boxes or a
 * custom dialog, chosen by the request's ID string. The constructor keeps the position being
 * designed and fetches a variable-name service from the application service locator. Handlers use
 * that service to put symbol display names into message text, and use the position for the
 * arrangement type and the stored load. Yes/No and OK/Cancel handlers write the user's choice back
 * into request.Answer, so the caller reads the decision from the same request object after
 * ShowDialog returns. ShowDialog and a few handlers are virtual, so a subclass can replace single
 * dialogs and inherit the rest.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Project;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;
using System.Windows;
using SOLRITO.Windows;

namespace SOLRITO.Windows
{
    /// <summary>
    /// Base dispatcher from request IDs to dialogs. Subclasses can override ShowDialog,
    /// DmCorrespondingDiameter or the two option-dialog handlers and inherit every other handler
    /// unchanged.
    /// </summary>
    class DialogShowStrategyBase
    {
        /// <summary>
        /// Held by reference and read when a dialog is shown, not at construction. MoreCombinations
        /// reads its arrangement type, and the sigma0 handlers read its static load, so they see
        /// the position's state at that moment.
        /// </summary>
        protected HDBPosition position;
        /// <summary>
        /// Indexed by keys such as "StaticLoad.VEd" and "rhoSimple.Rho" to get the display text for
        /// a symbol in messages.
        /// </summary>
        protected IVarNameService locVarNameService;
        public DialogShowStrategyBase(HDBPosition position)
        {
            this.position = position;
            // Resolved once per instance through an 'as' cast, which gives null if the returned
            // object is not an IVarNameService. The service must be available before this
            // constructor runs.
            locVarNameService = ApplicationServices.GetInstance().GetService(typeof(SOLRITO.Contracts.IVarNameService)) as SOLRITO.Contracts.IVarNameService;
        }
        /// <summary>
        /// Entry point for all requests. The caller passes a request whose runtime type matches
        /// what the chosen handler casts to; for example, "DmCorrespondingDiameter" must arrive as
        /// an IParameterRequest&lt;YesNoRequest&gt;. Nothing is returned: results travel back
        /// through request.Answer or through the options request that the dialog edits.
        /// </summary>
        public virtual void ShowDialog(SOLRITO.Contracts.IRequest request)
        {
            // String switch uses exact, case-sensitive matching, so "lsGreaterMaxls" and
            // "LsGreaterMaxls" are different IDs.
            switch (request.ID)
            {
                case "DmCorrespondingDiameter":
                    this.DmCorrespondingDiameter(request as IParameterRequest<YesNoRequest>);
                    break;
                case "VEdGreaterVRdmaxIncreaseRoh":
                    this.VEdGreaterVRdmaxIncreaseRoh(request as IParameterRequest<YesNoRequest>);
                    break;
                case "VEdGreaterVRdmaxError":
                    // This handler takes no request, so nothing about the request changes after
                    // the box closes.
                    this.VEdGreaterVRdmaxError();
                    break;

                // OK-type handlers read parameters only to build the text and never write an
                // Answer; they are notices only.
                case "RohGreaterMaxRoh":
                    this.RohGreaterMaxRoh(request as IParameterRequest<OkRequest>);
                    break;
                case "lsGreaterMaxls":
                    this.lsGreaterMaxls(request as IParameterRequest<OkRequest>);
                    break;

                case "AnchorDistanceInnerPerimeterTooLarge":
                    this.AnchorDistanceInnerPerimeterTooLarge();
                    break;
                case "AnchorDistanceOuterPerimeterTooLarge":
                    this.AnchorDistanceOuterPerimeterTooLarge(request as IParameterRequest<YesNoRequest>);
                    break;
                case "AnchorHeightsCouldNotBeFabricated":
                    this.AnchorHeightsCouldNotBeFabricated(request as IParameterRequest<OkRequest>);
                    break;
                case "AnchorHeightTooSmallSpecialConstruction":
                    this.AnchorHeightTooSmallSpecialConstruction(request as IParameterRequest<YesNoRequest>);
                    break;
                case "MoreCombinations":
                    this.MoreCombinations();
                    break;
                case "LengthHDB2er3erGreaterN_x_dm":
                    this.LengthHDB2er3erGreaterN_x_dm(request as IParameterRequest<YesNoRequest>);
                    break;



                case "ContinuousPerimeterIsNotPossible":
                    this.ContinuousPerimeterIsNotPossible(request as IParameterRequest<YesNoRequest>);
                    break;
                case "ContinuousPerimeterIsPossible":
                    this.ContinuousPerimeterIsPossible(request as IParameterRequest<YesNoRequest>);
                    break;

                case "OpeningAndSigma0":
                    this.OpeningAndSigma0(request as IParameterRequest<OkCancelRequest>);
                    break;
                case "PointLoadSlabWidthNotEqualBPlusDm":
                    PointLoadSlabWidthNotEqualBPlusDm(request as IParameterRequest<YesNoRequest>);
                    break;
                case "LsAcritGreaterASingleFoundation":
                    this.LsAcritGreaterASingleFoundation();
                    break;

                // Four ID variants reach the same handler, which hands the request unchanged to
                // the options dialog; the ID is not looked at again after this point.
                case "RhoNxNyOptionsRequestMinRoh":
                case "RhoDxDyOptionsRequestMinRoh":
                case "RhoAsxAsyOptionsRequestMinRoh":
                case "RhoXYOptionsRequestMinRoh":
                    this.RhoOptionsRequestMinRoh(request as IOptionsRequest);
                    break;

                // Same grouping as the minimum-ratio IDs, but routed to a separate virtual handler
                // so a subclass can override either case on its own.
                case "RhoAsxAsyOptionsRequestVEdGreaterVRdmax":
                case "RhoXYOptionsRequestVEdGreaterVRdmax":
                case "RhoNxNyOptionsRequestVEdGreaterVRdmax":
                case "RhoDxDyOptionsRequestVEdGreaterVRdmax":
                    this.RhoOptionsRequestVEdGreaterVRdmax(request as IOptionsRequest);
                    break;
                // ID and method names differ here: the "LessThen" ID goes to Sigma0LowerBound and
                // the "MoreThen" ID below goes to Sigma0UpperBound.
                case "Sigma0LessThenVEd_Div_AFund":
                    this.Sigma0LowerBound(request as IParameterRequest<YesNoRequest>);
                    break;
                case "Sigma0MoreThenVEd_Div_AFund140":
                    this.Sigma0UpperBound(request as IParameterRequest<OkRequest>);
                    break;
                case "NotIsVEd_AA_OK":
                    this.NotIsVEd_AA_OK(request as IParameterRequest<OkRequest>);
                    break;
                case "maxSlabHeightisExceeded":
                    this.maxSlabHeightisExceeded(request as IParameterRequest<OkRequest>);
                    break;
                case "CurrentPerimeterShapeDoesNotMatchCurrentGeocase":
                    this.CurrentPerimeterShapeDoesNotMatchCurrentGeocase(request as IParameterRequest<YesNoRequest>);
                    break;
                case "HDBZUaHasCollisions":
                    this.HDBZUaHasCollisions(request as IParameterRequest<OkRequest>);
                    break;
                case "HDBZDistanceTooLarge":
                    this.HDBZDistanceTooLarge(request as IParameterRequest<OkRequest>);
                    break;
                case "SwitchHDBZToHDB":
                    this.SwitchHDBZToHDB(request as IParameterRequest<YesNoRequest>);
                    break;
                case "VEdGreaterVRdmaxSwitchToSteelShearHead":
                    this.VEdGreaterVRdmaxSwitchToSteelShearHead(request as IParameterRequest<YesNoRequest>);
                    break;
                case "VEdGreaterVRdmaxSwitchToHDBZ":
                    this.VEdGreaterVRdmaxSwitchToHDBZ(request as IParameterRequest<YesNoRequest>);
                    break;
                default:
                    // An unknown ID shows a message with the ID formatted into the resource text.
                    // The request is left untouched, so a Yes/No request keeps whatever Answer it
                    // had before.
                    MessageBox.Show(string.Format(Properties.Resources.TheRequestIsNotYetImplemented, request.ID));
                    break;
            }
        }


        /// <summary>
        /// All Yes/No handlers follow one pattern. The current Answer picks the default button, so
        /// pressing Enter keeps the previous choice. Any result other than Yes is stored as
        /// No.
        /// </summary>
        private void VEdGreaterVRdmaxIncreaseRoh(IParameterRequest<YesNoRequest> request)
        {
            // Params is indexed by string and yields doubles; the caller must supply the "erf_roh"
            // key. Its value is the proposed reinforcement ratio shown in the question.
            double erf_roh = request.Params["erf_roh"];

            // The first line builds "<VEd name> > VRd,max": the VEd text comes from the name
            // service, and "VRd" is a literal. Yes records that the user agrees to raise the ratio
            // to erf_roh.
            if (MessageBox.Show($"{locVarNameService["StaticLoad.VEd"]} > {"VRd"},max" + "\n" +
                string.Format(Properties.Resources.WouldYouLikeToIncreaseTheReinforcementRatioUpTo0000, erf_roh)
                , Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error, request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        private void VEdGreaterVRdmaxError()
        {
            MessageBox.Show($"{locVarNameService["StaticLoad.VEd"]} > {"VRd"},max",
            Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }


        /// <summary>
        /// The message passes the ratio symbol's display name and maxRoh as the first and second
        /// format arguments; the caller must still supply both "roh" and "maxRoh" because both are
        /// read.
        /// </summary>
        private void RohGreaterMaxRoh(IParameterRequest<OkRequest> request)
        {
            double roh = request.Params["roh"];
            double maxRoh = request.Params["maxRoh"];
            MessageBox.Show(
                string.Format(Properties.Resources.MaxReinforcementRatio, locVarNameService["rhoSimple.Rho"], maxRoh),
                Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void lsGreaterMaxls(IParameterRequest<OkRequest> request)
        {
            // "n_x_dm" is the limit value inserted into the message; the key must be present.
            double n_x_dm = request.Params["n_x_dm"];
            MessageBox.Show(
                string.Format(Properties.Resources.Ls0DTheAllowableTensionInTheOuterPerimeterIsExceeded, n_x_dm),
                Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void MoreCombinations()
        {
            // The text depends on the position's arrangement type. An HDBZ arrangement gets the
            // could-not-find-arrangement text; any other type gets the advice to check the input
            // or choose an arrangement with more combinations.
            MessageBox.Show(position.Arrangement.Art == EnumDictionary.HDBArt.HDBZ ? Properties.Resources.CouldNotFindAArrangement : Properties.Resources.PleaseCheckInputMaybeChooseArrangementWithMoreCombinations,
                Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void AnchorDistanceInnerPerimeterTooLarge()
        {
            MessageBox.Show(Properties.Resources.AnchorDistanceInDirectionOfThePerimeterInTheInnerPerimeterIsTooLarge,
                Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }
        /// <summary>
        /// Shows the allowable and the existing element distance in mm. The message text pairs Yes
        /// with accepting the existing distance and No with asking for more combinations (a special
        /// arrangement), so Answer = Yes records acceptance.
        /// </summary>
        private void AnchorDistanceOuterPerimeterTooLarge(IParameterRequest<YesNoRequest> request)
        {
            double ElemabstDaus = request.Params["ElemabstDaus"];
            double zulElemabst_Aussen = request.Params["zulElemabst_Aussen"];

            if (MessageBox.Show(
                  string.Format(SOLRITO.Windows.Properties.Resources.AllowableElementDistance0Mm, zulElemabst_Aussen) + "\n" +
                  string.Format(SOLRITO.Windows.Properties.Resources.ExistingElementDistance0Mm, ElemabstDaus) + "\n" +
                  "\n" +
                  SOLRITO.Windows.Properties.Resources.YesIAcceptTheExistingAnchorDistance + "\n" +
                  SOLRITO.Windows.Properties.Resources.NoIWantToIncreaseTheNoOfCombinationsSpecialArrangement,
                  SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error,
                  request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }


        }
        /// <summary>
        /// Builds an optional bound and an optional dA prefix from the parameters. Example: Params
        /// {minha: 120, dA: 30} gives "dA = 30 mm", a blank line, then the resource text with "&lt;
        /// 120" inserted.
        /// </summary>
        private void AnchorHeightsCouldNotBeFabricated(IParameterRequest<OkRequest> request)
        {
            string info = string.Empty;
            // When both "minha" and "maxha" are present, only minha is shown because of the
            // else-if. With neither key, info stays empty and the resource gets an empty string
            // for its placeholder.
            if (request.Params.ContainsKey("minha"))
            {
                info = string.Format("< {0}", request.Params["minha"]);
            }
            else if (request.Params.ContainsKey("maxha"))
            {
                info = string.Format("> {0}", request.Params["maxha"]);
            }
            string msg = string.Format(SOLRITO.Windows.Properties.Resources.AnchorHeights0MmCouldNotBeFabricated, info);

            // dA is optional; without it the message starts directly with the fabrication text.
            if (request.Params.ContainsKey("dA"))
            {
                double dA = request.Params["dA"];
                msg = $"dA = {dA} mm\n\n{msg}";
            }

            MessageBox.Show(msg,
                   SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void AnchorHeightTooSmallSpecialConstruction(IParameterRequest<YesNoRequest> request)
        {
            // The string.Format call has no arguments, so it yields the resource text as is. Yes
            // records that the user wants to continue with a special construction.
            if (MessageBox.Show(
                    string.Format(SOLRITO.Windows.Properties.Resources.AnchorHeightTooSmall) + "\n" +
                    SOLRITO.Windows.Properties.Resources.DoYouWantToContinueWithASpecialConstruction,
                    SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        private void LengthHDB2er3erGreaterN_x_dm(IParameterRequest<YesNoRequest> request)
        {
            // n_x_dm is the overall length limit that the 2nd/3rd type elements exceed. Yes means
            // carry on with complete elements.
            double n_x_dm = request.Params["n_x_dm"];
            if (MessageBox.Show(
                    string.Format(SOLRITO.Windows.Properties.Resources.LengthOfTheHDB2And3TypeElementsExceedsOverallLengthOf0Dm, n_x_dm) + "\n" + "\n" + SOLRITO.Windows.Properties.Resources.DoYouWantToGoOnWithCompleteElements,
                    SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// One of a pair with ContinuousPerimeterIsPossible. Here a warning asks whether to raise
        /// the load increase factor to the supplied "LoadIncreaseFactor", because the perimeter is
        /// split and axisymmetric loading no longer holds; Yes accepts the raise.
        /// </summary>
        private void ContinuousPerimeterIsNotPossible(IParameterRequest<YesNoRequest> request)
        {
            double LoadIncreaseFactor = request.Params["LoadIncreaseFactor"];
            if (MessageBox.Show(
                     SOLRITO.Windows.Properties.Resources.BecauseOfTheDimensionsOfTheColumnAContinuousPerimeterIsNotPossible + "\n" +
                     SOLRITO.Windows.Properties.Resources.ThePerimeterWillBeSplitUpIntoSeveralParts + "\n" +
                    "\n" +
                     SOLRITO.Windows.Properties.Resources.AxisymmerticalLoadingIsNotLongerEnsured + "\n" +
                    "\n" +
                    string.Format(SOLRITO.Windows.Properties.Resources.ShouldTheLoadIncreaseFactorBeRaisedTo0, LoadIncreaseFactor)
                    , SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }



        /// <summary>
        /// Counterpart to the split-perimeter warning. An information box asks whether to set the
        /// load increase factor back to the supplied "LoadIncreaseFactor"; Yes accepts the reset.
        /// </summary>
        private void ContinuousPerimeterIsPossible(IParameterRequest<YesNoRequest> request)
        {
            double LoadIncreaseFactor = request.Params["LoadIncreaseFactor"];

            if (MessageBox.Show(
                      string.Format(SOLRITO.Windows.Properties.Resources.AContinuousPerimeterAndAxisymmerticalLoadingIsNowPossible) + "\n" +
                      "\n" +
                      string.Format(SOLRITO.Windows.Properties.Resources.ShouldTheLoadIncreaseFactorBeSetBackTo0, LoadIncreaseFactor)
                        , SOLRITO.Windows.Properties.Resources.Information, MessageBoxButton.YesNo, MessageBoxImage.Information,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// OK/Cancel variant of the answer pattern. The current Answer picks the default button.
        /// Anything but OK, including closing the box, is stored as Cancel.
        /// </summary>
        private void OpeningAndSigma0(IParameterRequest<OkCancelRequest> request)
        {
            // Reads no parameters; only the fixed resource text is shown. OK confirms the
            // described reduction of the punching load.
            if (MessageBox.Show(string.Format(SOLRITO.Windows.Properties.Resources.TheReductionOfThePunchingLoadIsPerformedWi),
                    SOLRITO.Windows.Properties.Resources.Information, MessageBoxButton.OKCancel, MessageBoxImage.Information,
                    request.Answer == OkCancelRequest.Ok ? MessageBoxResult.OK : MessageBoxResult.Cancel) == MessageBoxResult.OK)
            {
                request.Answer = OkCancelRequest.Ok;
            }
            else
            {
                request.Answer = OkCancelRequest.Cancel;
            }

        }

        /// <summary>
        /// The sigma0 value does not come from request.Params. It is read from the position's
        /// static load, converted to kN/m², and formatted with that unit's symbol, so the shown
        /// value is whatever is stored when the box opens. Yes means go on despite the low value.
        /// </summary>
        private void Sigma0LowerBound(IParameterRequest<YesNoRequest> request)
        {
            if (MessageBox.Show(
                    string.Format(SOLRITO.Windows.Properties.Resources.SigmaIsToLow, this.position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2), Distributedload.kN_m2.Symbol) + "\n" +
                    SOLRITO.Windows.Properties.Resources.DoYouWantToGoOnAnyhow
                    , SOLRITO.Windows.Properties.Resources.Information, MessageBoxButton.YesNo, MessageBoxImage.Information,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// Same value source as the lower-bound check, but OK-only: the user can only acknowledge
        /// that sigma0 is too high.
        /// </summary>
        private void Sigma0UpperBound(IParameterRequest<OkRequest> request)
        {
            MessageBox.Show(string.Format(SOLRITO.Windows.Properties.Resources.SigmaIsToHigh, this.position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2), Distributedload.kN_m2.Symbol),
                   SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }




        private void PointLoadSlabWidthNotEqualBPlusDm(IParameterRequest<YesNoRequest> request)
        {
            // Both keys are read, so the caller must supply "beff" and the literal key "beff+dm",
            // plus sign included. The "beff+dm" value is the width proposed in the question, and
            // Yes means apply it as beff.
            double beff = request.Params["beff"];
            double slabWidth = request.Params["beff+dm"];
            if (MessageBox.Show(
                   SOLRITO.Windows.Properties.Resources.TheEnteredSlabWidthBeffIsNotEqualTyDm + "\n" +
                   "\n" +
                    string.Format(SOLRITO.Windows.Properties.Resources.DoYouWantToApplyTheValueOfTyDmX0MmForBeff, slabWidth)
                    , SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// Overridable in subclasses. Uses Environment.NewLine instead of "\n". The format
        /// arguments are the property name "dm", the value and the unit. For example, approximate =
        /// 160 yields an offer to apply dm = 160 mm.
        /// </summary>
        protected virtual void DmCorrespondingDiameter(IParameterRequest<YesNoRequest> request)
        {
            double approximate = request.Params["approximate"];
            if (MessageBox.Show(
                    SOLRITO.Windows.Properties.Resources.TheEffectiveDepthDoesNotCorrespondToBarDiameter + Environment.NewLine +
                    Environment.NewLine +
                    string.Format(SOLRITO.Windows.Properties.Resources.ApplyPropertyToValue_Format, "dm", approximate, "mm")
                    , SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }
        /// <summary>
        /// Fixed error text with no parameters. It is protected, not virtual, so subclasses can
        /// call it but cannot replace it.
        /// </summary>
        protected void LsAcritGreaterASingleFoundation()
        {
            MessageBox.Show(Properties.Resources.TheControlPerimeterLiesAfterIterationCompl,
                SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        /// <summary>
        /// Hands the request to the dialog's view model and opens the dialog modally. This relies
        /// on the dialog setting its DataContext to a RhoOptionsRequestDialogViewModel; the 'as'
        /// cast gives null for any other type.
        /// </summary>
        protected virtual void RhoOptionsRequestMinRoh(IOptionsRequest request)
        {
            RhoOptionsRequestDialog dlg = new RhoOptionsRequestDialog();
            (dlg.DataContext as ViewModel.RhoOptionsRequestDialogViewModel).OptionsRequest = request;
            // Blocks until the dialog closes. The bool? result is not used, so the outcome is only
            // what the view model has written into the options request.
            dlg.ShowDialog();

        }

        /// <summary>
        /// Same body as RhoOptionsRequestMinRoh, kept separate so each case can be overridden on
        /// its own.
        /// </summary>
        protected virtual void RhoOptionsRequestVEdGreaterVRdmax(IOptionsRequest request)
        {
            RhoOptionsRequestDialog dlg = new RhoOptionsRequestDialog();
            (dlg.DataContext as ViewModel.RhoOptionsRequestDialogViewModel).OptionsRequest = request;
            dlg.ShowDialog();
        }



        private void NotIsVEd_AA_OK(IParameterRequest<OkRequest> request)
        {
            // Formatting with no arguments just returns the resource text; the request's
            // parameters are not read.
            MessageBox.Show(string.Format(SOLRITO.Windows.Properties.Resources.TheDesignOfAFootingWithTheChosenDimensions),
                   SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void maxSlabHeightisExceeded(IParameterRequest<OkRequest> request)
        {
            // "maxSlabHeight" must be present because it is read. The warning consists of two
            // fixed resource texts separated by a blank line, and the user can only acknowledge
            // it.
            double maxSlabHeight = request.Params["maxSlabHeight"];
            MessageBox.Show(
                Properties.Resources.ForTheSelectedPlateThicknessAHDBZSpecialConstructionIsRequiredTheDeliveryCapacityMustBeCheckedInConsultationWithTheTechnicalDepartmentOfDALNONO + "\n" +
                "\n" +
                Properties.Resources.PleaseContactTheTechnicalOfficeStaffTiStahlbetonDalnonoDe,
                SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.OK, MessageBoxImage.Warning);
        }


        private void CurrentPerimeterShapeDoesNotMatchCurrentGeocase(IParameterRequest<YesNoRequest> request)
        {
            // Yes records that the user wants to continue with the current case even though the
            // element arrangement differs from the calculated situation.
            if (MessageBox.Show(
                SOLRITO.Windows.Properties.Resources.TheElementArrangementDeviatesFromTheCalculatedSituation + "\n" +
                "\n" + Properties.Resources.WouldYouLikeToContinueWithTheCurrentCase,
                SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.YesNo, MessageBoxImage.Warning,
                request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        private void HDBZUaHasCollisions(IParameterRequest<OkRequest> request)
        {
            // Notice only: the message asks the user to adjust the outer elements by hand in the
            // 2D layout, and no answer is recorded.
            MessageBox.Show(
                SOLRITO.Windows.Properties.Resources.TheOuterPerimeterIncludesSomeGeometricalDiscontinuity + "\n" + "\n" +
                SOLRITO.Windows.Properties.Resources.PleaseAdjustTheOuterElementsInThe2DLayoutManually,
                    SOLRITO.Windows.Properties.Resources.Warning, MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        /// <summary>
        /// Every Params value, whatever its key, is treated as an element number and truncated to
        /// int, then joined with commas in Params' enumeration order. Example: values 3.0 and 7.9
        /// give "3,7". Empty Params gives an empty list in the message.
        /// </summary>
        private void HDBZDistanceTooLarge(IParameterRequest<OkRequest> request)
        {
            List<int> elementsWithTooLargeAnchorDistance = new List<int>();
            foreach (var item in request.Params)
            {
                //all possible items are from type double
                elementsWithTooLargeAnchorDistance.Add((int)item.Value);
            }


            MessageBox.Show(
                string.Format(Properties.Resources.HDBZElementsInRing0ExceedingMaxDistance, string.Join(",", elementsWithTooLargeAnchorDistance)) + "\n" + "\n",
                SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void SwitchHDBZToHDB(IParameterRequest<YesNoRequest> request)
        {
            // Yes records that the user wants to apply the boundary conditions for HDB complete
            // elements instead of HDBZ.
            if (MessageBox.Show(
                SOLRITO.Windows.Properties.Resources.VerificationForConcreteLoadBearingCapacityVRdMaxIsNotFullyUtilizedTheImplementedBoundaryConditionsCanBeAppliedForHDBCompleteElements + "\n" + "\n" +
                SOLRITO.Windows.Properties.Resources.ApplyForHDBCompleteElement,
                    SOLRITO.Windows.Properties.Resources.Information, MessageBoxButton.YesNo, MessageBoxImage.Information,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// Builds the same "&lt;VEd name&gt; &gt; VRd,max" header as VEdGreaterVRdmaxIncreaseRoh,
        /// but through string.Format. Yes records that the user agrees to check the design with the
        /// alternative steel shear head reinforcement named in the resource text.
        /// </summary>
        private void VEdGreaterVRdmaxSwitchToSteelShearHead(IParameterRequest<YesNoRequest> request)
        {
            if (MessageBox.Show(
                string.Format("{0} > {1},max", locVarNameService["StaticLoad.VEd"], "VRd") + "\n" + "\n" +
                SOLRITO.Windows.Properties.Resources.AlternativelyVerifyTheDesignSituationWithDalnonoDURASteelshearheadPunchingShearReinforcement,
                    SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }

        /// <summary>
        /// Same header and answer handling as the steel shear head variant; only the resource text
        /// differs, offering the HDBZ alternative.
        /// </summary>
        private void VEdGreaterVRdmaxSwitchToHDBZ(IParameterRequest<YesNoRequest> request)
        {
            if (MessageBox.Show(
                string.Format("{0} > {1},max", locVarNameService["StaticLoad.VEd"], "VRd") + "\n" + "\n" +
                SOLRITO.Windows.Properties.Resources.AlternativelyVerifyTheDesignSituationWithDalnonoHDBZSteelshearheadPunchingShearReinforcement,
                    SOLRITO.Windows.Properties.Resources.Error, MessageBoxButton.YesNo, MessageBoxImage.Error,
                    request.Answer == YesNoRequest.Yes ? MessageBoxResult.Yes : MessageBoxResult.No) == MessageBoxResult.Yes)
            {
                request.Answer = YesNoRequest.Yes;
            }
            else
            {
                request.Answer = YesNoRequest.No;
            }
        }
    }
}
