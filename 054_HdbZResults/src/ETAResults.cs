/*
 * Turns one kernel IETAResults into a display-side copy. Plain numbers, flags, enums and strings
 * are copied as they are, while each dimensioned quantity is wrapped in a measurement object
 * tagged with the unit the kernel delivers it in (mm, mm², N or N/mm²). The public getters convert
 * these to the IMeasurementService's current display units on each read, so values follow unit
 * changes made after construction. Inner and outer perimeter results are wrapped by their own
 * result classes, and the load-increase results are rebuilt from the service container rather than
 * taken from the kernel. ETADResults creates one instance for the static results and, if present,
 * one for the seismic results, and reads ErrorID from them.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.EnumDictionary;
using SellaVia.Measurement;

namespace HdbZ.Results
{
    public class ETAResults : HdbZ.Contracts.IETAResults
    {
        /// <summary>
        /// Resolved once in the constructor; each unit-converting getter depends on it, including
        /// the l_bar formula strings.
        /// </summary>
        private IMeasurementService measurementService;

        /// <summary>
        /// kernel is dereferenced at once, so it must not be null.
        /// </summary>
        public ETAResults(IApplicationService serviceContainer, HdbZ.Contracts.IETAResults kernel)
        {
            this.measurementService = serviceContainer.GetService<IMeasurementService>();

            // Copied unchanged; ETADResults reads it and lets a static error take precedence over
            // a seismic one.
            this.ErrorID = kernel.ErrorID;
            this.Arrangement = kernel.Arrangement;
            this.IsReinforcementRequired = kernel.IsReinforcementRequired;
            // Built from the service container, not from kernel.LoadIncreaseResults. The static
            // and seismic instances created by ETADResults therefore read the same service state
            // at construction time.
            this.LoadIncreaseResults = new ETALoadIncreaseResults(serviceContainer);
            this.BetaFactor = kernel.BetaFactor;
            this.MaxRho = kernel.MaxRho;
            this.MinRhoMoments = kernel.MinRhoMoments;
            this.MinRhoMomentsX = kernel.MinRhoMomentsX;
            this.MinRhoMomentsY = kernel.MinRhoMomentsY;
            this.Rho = kernel.Rho;
            this.PerimeterType = kernel.PerimeterType;
            // InnerPerimeterResultETA throws ArgumentNullException when kernel.InnerPerimeter is
            // null, which aborts this constructor.
            this.InnerPerimeter = new InnerPerimeterResultETA(serviceContainer, kernel.InnerPerimeter);
            this.OuterPerimeter = new OuterPerimeterResultETA(serviceContainer, kernel.OuterPerimeter);
            this.kappa = kernel.kappa;
            // The kernel delivers d_crit in millimetres; with MainLinearUnit set to cm, a kernel
            // value of 250 reads back as 25 from d_crit.
            this.m_d_crit = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(kernel.d_crit, Linear.mm);
            // Forces come in newtons; a kernel value of 150000 reads back as 150 from
            // VEd_x_BetaFactor when PointloadUnit is kN.
            this.m_VEd_x_BetaFactor = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(kernel.VEd_x_BetaFactor, Pointload.N);
            this.m_VRdmax_u0 = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(kernel.VRdmax_u0, Pointload.N);
            this.ShearSlenderness = kernel.ShearSlenderness;
            // Copied as a finished string, unlike the l_bar formulas, which are templates filled
            // in on every read.
            this.VRdmax_u0_Formula = kernel.VRdmax_u0_Formula;
            this.IsDynamicsCalculated = kernel.IsDynamicsCalculated;
            this.DynUCritValue1 = kernel.DynUCritValue1;
            this.DynUCritValue2 = kernel.DynUCritValue2;
            this.MinRho_NA9_3_1_1 = kernel.MinRho_NA9_3_1_1;
            this.BetaRed = kernel.BetaRed;
            this.IsUaRequired = kernel.IsUaRequired;
            this.DynUaValue1 = kernel.DynUaValue1;
            this.DynUaValue2 = kernel.DynUaValue2;
            this.BaseDyn = kernel.BaseDyn;
            this.BetaDynRed = kernel.BetaDynRed;
            this.DecisiveReinforcement = kernel.DecisiveReinforcement;
            this.m_VRdcs = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(kernel.VRdcs, Pointload.N);
            this.m_VRdcs_total = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(kernel.VRdcs_total, Pointload.N);
            this.VRdMaxPreFactor = kernel.VRdMaxPreFactor;
            // Distributedload values are tagged N/mm² and converted to DistributedloadUnit when
            // read.
            this.m_VEd_DIV_AF = MeasurementBase<Distributedload, MeasurementUnit<Distributedload>>.Create(kernel.VEd_DIV_AF, Distributedload.N_mm2);
            this.m_u05d = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(kernel.u05d, Linear.mm);
            // Both surface values are tagged mm² and reported in AsSurfaceUnit, the same unit
            // ETALoadIncreaseResults uses.
            this.m_AswMin10d_req = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(kernel.AswMin10d_req, Surface.mm2);
            this.m_AswMin10d_prov = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(kernel.AswMin10d_prov, Surface.mm2);
            this.m_vRdc_HDBZ_m2 = MeasurementBase<Distributedload, MeasurementUnit<Distributedload>>.Create(kernel.vRdc_HDBZ_m2, Distributedload.N_mm2);
            this.m_VRdc_HDBZ_AddDeltaVEd = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(kernel.VRdc_HDBZ_AddDeltaVEd, Pointload.N);
            this.VRdcs_PreFactorVRdc = kernel.VRdcs_PreFactorVRdc;
            this.IsSpecialConstruction = kernel.IsSpecialConstruction;
            // m_l_bar_x and the three other l_bar measurements are readonly objects created by
            // their field initializers, which run before this body. Here they are filled in place
            // with a value in mm instead of being reassigned.
            this.m_l_bar_x.Value(Linear.mm, kernel.l_bar_x);
            this.m_l_bar_y.Value(Linear.mm, kernel.l_bar_y);
            // The four formula strings are kept as templates; the matching public properties
            // insert the converted value into them.
            this.m_l_bar_x_Formula = kernel.l_bar_x_Formula;
            this.m_l_bar_y_Formula = kernel.l_bar_y_Formula;
            this.m_l_bar_x_Slablength.Value(Linear.mm, kernel.l_bar_x_Slablength);
            this.m_l_bar_y_Slablength.Value(Linear.mm, kernel.l_bar_y_Slablength);
            this.m_l_bar_x_Slablength_Formula = kernel.l_bar_x_Slablength_Formula;
            this.m_l_bar_y_Slablength_Formula = kernel.l_bar_y_Slablength_Formula;
        }

        #region IResults members

        public bool IsReinforcementRequired
        {
            get;
            private set;
        }

        public HdbZ.Contracts.IHDBZArrangement Arrangement
        {
            get;
            private set;
        }

        public int ErrorID
        {
            get;
            private set;
        }

        public IETALoadIncreaseResults LoadIncreaseResults
        {
            get;
            private set;
        }

        public double Rho
        {
            get;
            private set;
        }

        public double MaxRho
        {
            get;
            private set;
        }

        public double MinRhoMoments
        {
            get;
            private set;
        }

        public double MinRhoMomentsX
        {
            get;
            private set;
        }

        public double MinRhoMomentsY
        {
            get;
            private set;
        }

        #endregion
        #region IETAResults members

        public double BetaFactor
        {
            get;
            private set;
        }

        public PerimeterType PerimeterType
        {
            get;
            private set;
        }

        public IInnerPerimeterResultETA<PerimeterType> InnerPerimeter
        {
            get;
            private set;
        }

        public IOuterPerimeterResultETA<PerimeterType> OuterPerimeter
        {
            get;
            private set;
        }

        public double kappa
        {
            get;
            private set;
        }

        /// <summary>
        /// Each private measurement keeps the kernel's base unit and the getter beside it does the
        /// conversion, so reading the same property before and after a unit change gives different
        /// numbers.
        /// </summary>
        private readonly Linear m_d_crit;
        public double d_crit => this.m_d_crit.Value(this.measurementService.MainLinearUnit);

        private readonly Pointload m_VEd_x_BetaFactor;
        public double VEd_x_BetaFactor => this.m_VEd_x_BetaFactor.Value(this.measurementService.PointloadUnit);

        private readonly Pointload m_VRdmax_u0;
        public double VRdmax_u0 => this.m_VRdmax_u0.Value(this.measurementService.PointloadUnit);

        public double ShearSlenderness
        {
            get;
            private set;
        }

        public string VRdmax_u0_Formula
        {
            get;
            private set;
        }

        public bool IsDynamicsCalculated
        {
            get;
            private set;
        }

        public double DynUCritValue1
        {
            get;
            private set;
        }

        public double DynUCritValue2
        {
            get;
            private set;
        }

        public double MinRho_NA9_3_1_1
        {
            get;
            private set;
        }

        public double BetaRed
        {
            get;
            private set;
        }

        public bool IsUaRequired
        {
            get;
            private set;
        }

        public double DynUaValue1
        {
            get;
            private set;
        }

        public double DynUaValue2
        {
            get;
            private set;
        }

        public QdynBasis BaseDyn
        {
            get;
            private set;
        }

        public double BetaDynRed
        {
            get;
            private set;
        }

        public EDecisiveCalculation DecisiveReinforcement
        {
            get;
            private set;
        }

        private readonly Pointload m_VRdcs;
        public double VRdcs => this.m_VRdcs.Value(this.measurementService.PointloadUnit);

        public double VRdMaxPreFactor
        {
            get;
            private set;
        }

        private readonly Distributedload m_VEd_DIV_AF;
        public double VEd_DIV_AF => this.m_VEd_DIV_AF.Value(this.measurementService.DistributedloadUnit);

        private readonly Linear m_u05d;
        public double u05d => this.m_u05d.Value(measurementService.MainLinearUnit);

        private readonly Surface m_AswMin10d_req;
        public double AswMin10d_req => this.m_AswMin10d_req.Value(measurementService.AsSurfaceUnit);

        private readonly Surface m_AswMin10d_prov;
        public double AswMin10d_prov => this.m_AswMin10d_prov.Value(measurementService.AsSurfaceUnit);

        private readonly Distributedload m_vRdc_HDBZ_m2;
        public double vRdc_HDBZ_m2 => this.m_vRdc_HDBZ_m2.Value(measurementService.DistributedloadUnit);

        private readonly Pointload m_VRdc_HDBZ_AddDeltaVEd;
        public double VRdc_HDBZ_AddDeltaVEd => this.m_VRdc_HDBZ_AddDeltaVEd.Value(measurementService.PointloadUnit);

        private readonly Pointload m_VRdcs_total;
        public double VRdcs_total => this.m_VRdcs_total.Value(measurementService.PointloadUnit);

        /// <summary>
        /// Get-only auto-properties, so, like the readonly measurement fields, they can be set only
        /// in the constructor.
        /// </summary>
        public double VRdcs_PreFactorVRdc { get; }

        public bool IsSpecialConstruction { get; }

        private string m_l_bar_x_Formula;
        private string m_l_bar_y_Formula;
        private string m_l_bar_x_Slablength_Formula;
        private string m_l_bar_y_Slablength_Formula;

        #region IETAResultsL_barmember

        private readonly Linear m_l_bar_x = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create();
        public double l_bar_x => m_l_bar_x.Value(measurementService.MainLinearUnit);

        private readonly Linear m_l_bar_y = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create();
        public double l_bar_y => m_l_bar_y.Value(measurementService.MainLinearUnit);

        /// <summary>
        /// Fills placeholder {0} of the stored template with l_bar_x, formatted by the service's
        /// format for MainLinearUnit and followed by a space and the unit symbol. For example, the
        /// template "l = {0}" with 1200 mm, unit mm and format "0" gives "l = 1200 mm". A null
        /// template makes string.Format throw ArgumentNullException.
        /// </summary>
        public string l_bar_x_Formula => string.Format(m_l_bar_x_Formula,
                            l_bar_x.ToString(this.measurementService.Format(this.measurementService.MainLinearUnit)) + " " + this.measurementService.MainLinearUnit.Symbol);

        public string l_bar_y_Formula => string.Format(m_l_bar_y_Formula,
                            l_bar_y.ToString(this.measurementService.Format(this.measurementService.MainLinearUnit)) + " " + this.measurementService.MainLinearUnit.Symbol);

        private readonly Linear m_l_bar_x_Slablength = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create();
        public double l_bar_x_Slablength => m_l_bar_x_Slablength.Value(measurementService.MainLinearUnit);

        private readonly Linear m_l_bar_y_Slablength = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create();
        public double l_bar_y_Slablength => m_l_bar_y_Slablength.Value(measurementService.MainLinearUnit);

        /// <summary>
        /// Same scheme as l_bar_x_Formula, applied to l_bar_x_Slablength; the number is always
        /// rendered in MainLinearUnit.
        /// </summary>
        public string l_bar_x_Slablength_Formula => string.Format(m_l_bar_x_Slablength_Formula,
                            l_bar_x_Slablength.ToString(this.measurementService.Format(this.measurementService.MainLinearUnit)) + " " + this.measurementService.MainLinearUnit.Symbol);

        public string l_bar_y_Slablength_Formula => string.Format(m_l_bar_y_Slablength_Formula,
                            l_bar_y_Slablength.ToString(this.measurementService.Format(this.measurementService.MainLinearUnit)) + " " + this.measurementService.MainLinearUnit.Symbol);

        #endregion

        #endregion
    }
}
