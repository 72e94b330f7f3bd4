/*
 * Copies the current HDB position model into the design-code calculation object, choosing the copy
 * routine by the calculation's runtime type. Assignment stores the view controller's model in the
 * shared position field, and AssignmentETA then fills in geometry, slab, load, arrangement and
 * option values in millimetres, newtons and degrees; the NOR path adds concrete material options
 * afterwards. GetPositionOfEdge turns the unit case and column edge flags into an edge enum value.
 * ModelPropertyChanged reruns the assignment when a listed model property changes and refreshes
 * the calculation for most of them, while Refresh reruns only the assignment.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using HdbZ.Arrangement;
using HdbZ.Calculation.Contracts;
using HdbZ.Calculation.ETA;
using HdbZ.Contracts;
using SellaVia.Common;
using SellaVia.Measurement;
using System;
using System.ComponentModel;
using System.Linq;
using SOLRITO.Contracts.EnumDictionary;
using static System.Math;

namespace HdbZ.Calculation.InputAssignment
{
    /// <summary>
    /// Implements IRefresh and IView so the assignment can be rerun from outside or from model
    /// change notifications.
    /// </summary>
    internal class InputAssignment : IInputAssignment, IRefresh, IView
    {
        readonly IViewController viewController;
        readonly IPlusService plusService;
        readonly IOptionsService optionsService;
        /// <summary>
        /// Model captured by the last Assignment call and read by every copy routine; it stays null
        /// until Assignment runs, which ModelPropertyChanged uses as its guard.
        /// </summary>
        HDBPosition position;

        /// <summary>
        /// Services are resolved once from the container; plusService may be null and is checked
        /// before use.
        /// </summary>
        public InputAssignment(IApplicationService serviceContainer)
        {
            viewController = serviceContainer.GetService<IViewController>();
            optionsService = serviceContainer.GetService<IOptionsService>();
            this.plusService = serviceContainer.GetService<IPlusService>();
        }
      
        /// <summary>
        /// Set from outside; its runtime type decides which copy routine Assignment uses, and a
        /// null or unhandled type makes Assignment only update the position field.
        /// </summary>
        public IDesignCodeCalculation DesignCodeCalculation { get; set; }

        public void Assignment() 
        {
            // The copy routines dereference position without a check, so the model must be an
            // HDBPosition whenever a handled calculation type is set.
            position = viewController.Model as HDBPosition;

            if (DesignCodeCalculation is CalculationA )
            {
                AssignmentETA(DesignCodeCalculation as CalculationA);
            }
            else if (DesignCodeCalculation is CalculationNOR)
            {
                // CalculationNOR is tested before CalculationEU, and AssignmentETANOR passes it on
                // to AssignmentETA, so it is also a CalculationEU; with the order swapped the NOR
                // material options would not be copied.
                AssignmentETANOR(DesignCodeCalculation as CalculationNOR);
            }
            else if (DesignCodeCalculation is CalculationEU)
            {
                AssignmentETA(DesignCodeCalculation as CalculationEU);
            }
            else if (DesignCodeCalculation is CalculationDE)
            {
                // The DE calculation is not filled itself; its base calculation, taken as a
                // CalculationEU, receives the values.
                AssignmentETA((DesignCodeCalculation as IDesignCodeMultipleCalculation).BaseCalculation as CalculationEU);
            }
        }

        /// <summary>
        /// Fetched lazily from the global ApplicationServices instance, not from the constructor's
        /// container, and cached once a non-null service is returned.
        /// </summary>
        protected SOLRITO.Contracts.IDesignCodeService DesignCodeService
        {
            get 
            {
                if (m_designcodeservice == null)
                {
                    m_designcodeservice = SOLRITO.Project.ApplicationServices.GetInstance().GetService<SOLRITO.Contracts.IDesignCodeService>();
                }

                return m_designcodeservice;
            }
        }
        private SOLRITO.Contracts.IDesignCodeService m_designcodeservice;

        protected DesignCode DesignCode
        {
            get 
            {
                // Null when the service does not implement the SellaVia interface or its code is
                // not a DesignCode; callers use ?. for that.
                return (DesignCodeService as SellaVia.Common.IDesignCodeService)?.Code as DesignCode;
            }
        }

        private void AssignmentETA(CalculationEU eta)
        {
            eta.DesignCode = position.Common.DesignCode;
            eta.GeoCase = position.Common.UnitCase;
            eta.a = position.Geometry.Column.get_a(Linear.mm);
            eta.b = position.Geometry.Column[Linear.mm];
            eta.c = position.Geometry.Column.get_c(Linear.mm);
            eta.e = position.Geometry.Column.get_e(Linear.mm);
            eta.IsEdgeDown = position.Geometry.Column.IsEdgeDown;
            eta.IsEdgeLeft = position.Geometry.Column.IsEdgeLeft;
            eta.IsEdgeRight = position.Geometry.Column.IsEdgeRight;
            eta.IsEdgeUp = position.Geometry.Column.IsEdgeUp;
            // Under ETAD the penetration depth is sent as 0 whatever the column holds; other codes
            // pass the column value in mm.
            eta.hA_PenetrationDepth = (position.Common.DesignCode == "ETAD") ? 0 : position.Geometry.Column.get_PenetrationDepth(Linear.mm);
            eta.c_AngleDEG = position.Geometry.Column.get_c_Angle(Degree.DEG);
            eta.e_AngleDEG = position.Geometry.Column.get_e_Angle(Degree.DEG);
            eta.PositionOfEdge = GetPositionOfEdge();
            eta.h = position.Geometry.Slab.h[Linear.mm];

            eta.d = position.Geometry.Slab.dm[Linear.mm];
            eta.co = position.Geometry.Slab.Co[Linear.mm];
            eta.cu = position.Geometry.Slab.Cu[Linear.mm];

            eta.SlabType = position.Geometry.Slab.SlabType;
            eta.HasOpenings = position.Geometry.OpeningsList.Count > 0;
            eta.Openings = position.Geometry.OpeningsList;
            eta.Beta = position.Loads.StaticLoad.LoadIncreasePercent;
            eta.VEd = position.Loads.StaticLoad.get_VEd(Pointload.N);
            // True only when the design code is ETAD and the static load is marked as a DIN 4149
            // load.
            eta.DIN4149 = (position.Common.DesignCode == "ETAD") && position.Loads.StaticLoad.IsLoadDin4149;
            eta.SIGMA_0 = position.Loads.StaticLoad.get_Sigma0(Distributedload.N_mm2);
            eta.IsSigma0Auto = position.Loads.StaticLoad.IsSigma0Auto;


            // lx and ly are written only for single foundations; for other slab types they keep
            // whatever an earlier assignment left.
            if (position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                eta.lx = position.Geometry.Slab.SingleFoundationLX[Linear.mm];
                eta.ly = position.Geometry.Slab.SingleFoundationLY[Linear.mm];
            }


            // When the current option set is not an ETAOption, IsSoilPressureIterative keeps its
            // earlier value.
            if (position.Options.Current is ETAOption)
            {
                ETAOption options = position.Options.Current as ETAOption;
                eta.IsSoilPressureIterative = options.IsSoilPressureIterative;
            }

            // Prefabricated slabs get zero dynamic loads, so dynamic input left in the model does not reach
            // the calculation.
            if (position.Geometry.Slab.SlabType != SlabTyp.PrefabricatedSlab)
            {
                eta.VEddynMax = position.Loads.DynamicLoad.get_VEdMax(Pointload.N);
                eta.VEddynMin = position.Loads.DynamicLoad.get_VEdMin(Pointload.N);
                eta.BetaDyn = position.Loads.DynamicLoad.dynLoadIncreasePercent;
                eta.BasisDyn = QdynBasis.Nqu;
            }
            else
            {
                eta.VEddynMax = 0;
                eta.VEddynMin = 0;
                eta.BetaDyn = 0;
                eta.BasisDyn = QdynBasis.Nqu;
            }


            eta.Concrete = position.Geometry.Slab.Concrete;

            // The rho value is computed now, and the provider itself is passed along as well.
            eta.roh = position.Geometry.Slab.RhoProvider.GetRoh();
            eta.RhoProvider = position.Geometry.Slab.RhoProvider;

			int cc; 
            // A null or non-numeric anchor choice becomes specification 0, and a numeric one such
            // as "3" gives 3.
            if (int.TryParse(position.Arrangement.AnchorChoice, out cc)){
                eta.AnchorSpecification = cc;
            }
            else {
				eta.AnchorSpecification = 0;
			}

            #region IHDBZArrangement

            eta.ArrangementType = position.Arrangement.HdbZArrangement;
            eta.IsSafeArrangement = position.Arrangement.IsSafeArrangement;

            // A new arrangement is built on each assignment from the CAD positions that implement
            // IHDBZPosition; without a safe arrangement, eta.Arrangement keeps its earlier value.
            if (position.Arrangement.IsSafeArrangement)
            {
                eta.Arrangement = new Arrangement.Arrangement() as IHDBZArrangement;

                var positions = position.CAD.HdbZPositions.OfType<IHDBZPosition>();
                ((Arrangement.Arrangement)eta.Arrangement).Elements = positions.ToList();
            }

            #endregion

            #region block BlockWithPLUSVersion
            if ((plusService != null) && plusService.Enabled)
            {
                eta.UseBottomPlateWithBETA_red = plusService.UseBottomPlateWithBETA_red;
            }
            else
            {
                eta.UseBottomPlateWithBETA_red = false;
            }
            #endregion

            #region block BlockWitouhtPLUSversion
            eta.UseBottomPlateWithBETA_red = true;

            // True only when a PLUS service was found and is enabled.
            eta.IsPlusVersionActive = (plusService != null) && plusService.Enabled;

            // Outside ETAD this is false; under ETAD it comes from the calculation options.
            eta.CalculationMinimumBarlengthsAccordingBooklet600 = position.Common.DesignCode == "ETAD" ? optionsService.OptionsCalculation.CalculationMinimumBarlengthsAccordingBooklet600.Value : false;
			#endregion

            //  Sonderbemessung für Art = DURASteelShearHead wird nicht unterstützt.
            //  Unter diesen Bedingungen soll die automatische Suche abgeschaltet werden.

            if (position.Arrangement.Art != HDBArt.DURASteelShearHead)
            {
                // Switching to a steel shear head is offered only in unit cases 1, 5 and 10, and
                // only when the code lists DURASteelShearHead; in other cases the flag keeps its earlier value.
                if (position.Common.UnitCase == 1 || position.Common.UnitCase == 5 || position.Common.UnitCase == 10)
                    eta.IsItPossibleToSwitchToSteelShearHead = DesignCode?.ElementTypes.Contains(HDBArt.DURASteelShearHead) == true;
            }
            else
            {
                // For a steel shear head element the switch is never offered.
                eta.IsItPossibleToSwitchToSteelShearHead = false;
            }
        }

        /// <summary>
        /// Runs the shared copy first and then overlays the NOR concrete flags; when no NOR
        /// material option exists, those three flags keep their earlier values.
        /// </summary>
        private void AssignmentETANOR(CalculationNOR eta)
        {
            AssignmentETA(eta);

            var noroption = position.Geometry.Slab.MaterialOptions.GetMaterialOption<NORMaterialOptions>();

            if (noroption != null)
            {
                eta.IsMaximumAggregateSizeD_maxLittle16mm = noroption.IsMaximumAggregateSizeD_maxLittle16mm;
                eta.IsCourseAggregateAmountLittle50Procent = noroption.IsCourseAggregateAmountLittle50Procent;
                eta.IsSoftRockAsCoarseAggregate = noroption.IsSoftRockAsCoarseAggregate;
            }
        }

        /// <summary>
        /// Unit cases 2/6/9 map to a horizontal edge, 3 to a vertical edge, 4/7/8 to a corner. For
        /// example, case 7 with IsEdgeDown and IsEdgeRight gives Bottom |
        /// Right.
        /// </summary>
        private EPositionOfEdge GetPositionOfEdge()
        {
            switch (position.Common.UnitCase)
            {
                case 2:
				case 6:
				case 9:
					// Only IsEdgeDown is read here, so any of these cases without it gives Top.
					return position.Geometry.Column.IsEdgeDown ? EPositionOfEdge.Bottom : EPositionOfEdge.Top;

				case 3:
					// Only IsEdgeRight is read, so case 3 without it gives Left.
					return position.Geometry.Column.IsEdgeRight ? EPositionOfEdge.Right : EPositionOfEdge.Left;
				case 4:
                case 7:
                case 8:
					// Starting from Top, the later |= combines one horizontal and one vertical
					// flag, so the result is a corner value.
					var result = EPositionOfEdge.Top;
					// For example, case 4 with neither IsEdgeDown nor IsEdgeRight set gives Top |
					// Left.
					if (position.Geometry.Column.IsEdgeDown)
					    result = EPositionOfEdge.Bottom;
					if (position.Geometry.Column.IsEdgeRight)
						result |= EPositionOfEdge.Right;
					else
						result |= EPositionOfEdge.Left;
					return result;

				default:
                    // Cases 1, 5 and 10 and any unlisted case give None.
                    return EPositionOfEdge.None;
            }
        }

        /// <summary>
        /// Ignored until Assignment has set position, for unit cases above 100 and for products
        /// other than HDB (HDB-Z elements are an element type of HDB).
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (position == null)
                return;

            if (position.Common.UnitCase > 100)
                return;

            if (position.Common.Product != EProduct.HDB)
                return;

            switch (e.PropertyName)
            {
                // A new model or design code only reassigns, without refreshing the calculation.
                case "IModel":
                    Assignment();
                    break;

                case "Common.DesignCode":
                    Assignment();
                    break;

                // After a unit case change the calculation is refreshed against the newly assigned
                // values.
                case "Common.UnitCase":
                    Assignment();
                    DesignCodeCalculation?.Refresh();
                    break;

                // These cases fall through to one shared block that reassigns all values and then
                // refreshes the calculation.
                case "Slab.h":

                case "Column.IsEdgeLeft":

                case "Column.IsEdgeDown":

                case "Column.IsEdgeUp":

                case "Slab.dm":

                case "Slab.DmY":

                case "Column.a":

                case "Column.b":

                case "Column.c":

                case "Column.e":

                case "StaticLoad.VEd":

                case "Common.Product":

                case "Column.c_Angle":

                case "Column.e_Angle":

                case "Column.IsEdgeRight":

                case "Slab.SlabType":

                case "Column.PenetrationDepth":

                case "Options.Current.ApproximationLevel":
                    Assignment();
                    DesignCodeCalculation?.Refresh();
                    break;

                // Other names, such as Co, Cu, openings or dynamic loads, do not trigger anything
                // here; their values reach the calculation only on the next Assignment or Refresh.
                default:
                    break;
            }
        }

        /// <summary>
        /// Only reassigns and does not call Refresh on the calculation itself.
        /// </summary>
        public void Refresh() => this.Assignment();
    }
}
