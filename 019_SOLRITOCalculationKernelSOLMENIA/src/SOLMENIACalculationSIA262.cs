/*
 * Presents two HDBSCalculationSIA262Core instances, one per slab side, as a single calculation.
 * Shared inputs are written to both cores and read back from the right one. Calculation runs the
 * right side first, runs the left only for intermediate supports, and then merges the
 * reinforcement need, the stud rail positions, the repeat flag and the error code into base
 * fields. Requesting events from either core are passed on through OnRequesting.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using System;
using System.ComponentModel;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class SOLMENIACalculationSIA262 : HDBSCalculationBase, ISIA262ResultHDBS, ICalculationResult, ICalculationErrorResult, IResultHDBS
    {
        private HDBSCalculationSIA262Core leftCalculation;
        private HDBSCalculationSIA262Core rightCalculation;

        public SOLMENIACalculationSIA262(IApplicationService serviceContainer,
            IServiceProvider serviceProvider)
            : base(serviceContainer, serviceProvider)
        {
            // The boolean argument is the only difference between the two cores; the core built
            // with true is the one exposed as Left.
            leftCalculation = new HDBSCalculationSIA262Core(serviceContainer, serviceProvider, true);
            rightCalculation = new HDBSCalculationSIA262Core(serviceContainer, serviceProvider, false);
            // Both cores share one handler, so a request from either side surfaces through this
            // object's OnRequesting with the originating core kept as sender.
            leftCalculation.Requesting += Calculation_Requesting;
            rightCalculation.Requesting += Calculation_Requesting;
        }

        private void Calculation_Requesting(object sender, RequestEventArgs e)
        {
            OnRequesting(sender, e);
        }

        [Description("ist 1,0 m streifen")]
        public ESlabWidthOption SlabWidthOption
        {
            // The getter reads only the right core, which matches the left one as long as values
            // go through this setter and not directly through Left or Right.
            get { return rightCalculation.SlabWidthOption; }
            set
            {
                leftCalculation.SlabWidthOption = value;
                rightCalculation.SlabWidthOption = value;
            }
        }

        public override bool IsDataWritingBack
        {
            get { return base.IsDataWritingBack; }
            set
            {
                // The base flag is set as well because the getter reads the base value, not the
                // cores.
                base.IsDataWritingBack = value;
                leftCalculation.IsDataWritingBack = value;
                rightCalculation.IsDataWritingBack = value;
            }
        }

        [Description("linke Plattenseite")]
        public HDBSCalculationSIA262Core Left => leftCalculation;

        [Description("rechte Plattenseite")]
        public HDBSCalculationSIA262Core Right => rightCalculation;

        public override ICalculationResultsHDBSValues LeftResults => leftCalculation;
        public override ICalculationResultsHDBSValues RightResults => rightCalculation;

        [Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType
        {
            get { return rightCalculation.ShearReinforcementInputType; }
            set
            {
                leftCalculation.ShearReinforcementInputType = value;
                rightCalculation.ShearReinforcementInputType = value;
            }
        }

        [Description("rechn. Auflager und Auflagertyp")]
        public ESupportType SupportType
        {
            get { return rightCalculation.SupportType; }
            set
            {
                leftCalculation.SupportType = value;
                rightCalculation.SupportType = value;
            }
        }

        public string Concrete
        {
            get { return rightCalculation.Concrete; }
            set
            {
                leftCalculation.Concrete = value;
                rightCalculation.Concrete = value;
            }
        }
        [Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd { get { return rightCalculation.md_mRd; } set { leftCalculation.md_mRd = value; rightCalculation.md_mRd = value; } }
        [Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax { get { return rightCalculation.Dmax; } set { leftCalculation.Dmax = value; rightCalculation.Dmax = value; } }
        [Description("mitwirkende Plattenbreite [mm]")]
        public double beff { get { return rightCalculation.beff; } set { leftCalculation.beff = value; rightCalculation.beff = value; } }
        [Description("Druckfeldneigung [°]")]
        public double Alpha { get { return rightCalculation.Alpha; } set { leftCalculation.Alpha = value; rightCalculation.Alpha = value; } }
        [Description("Auflagerbreite [mm]")]
        public double t { get { return rightCalculation.t; } set { leftCalculation.t = value; rightCalculation.t = value; } }
        [Description("sb = sa")]
        public bool SbLikeSa { get { return rightCalculation.SbLikeSa; } set { leftCalculation.SbLikeSa = value; rightCalculation.SbLikeSa = value; } }

        protected override void Calculation()
        {
            // The right side runs first because the check below needs its IsRepeated result.
            rightCalculation.Start();
            // SupportType is read from the left core, which equals the right one when set through
            // the SupportType property.
            if (leftCalculation.SupportType == ESupportType.IntermediatesSupports && !rightCalculation.IsRepeated)
            {
                leftCalculation.Start();
                // Reinforcement counts as necessary if either side needs it.
                m_IsReinforcementNessessary = leftCalculation.IsReinforcementNessessary || rightCalculation.IsReinforcementNessessary;
                // Right-side stud rail positions take priority; the left side's are used only when
                // the right side's are null.
                m_StudrailPositions = rightCalculation.StudrailPositions ?? leftCalculation.StudrailPositions;
            }
            else
            {
                // The left core is cleared so results from an earlier two-sided run are not
                // reported through Left.
                leftCalculation.Clear();
                m_IsReinforcementNessessary = rightCalculation.IsReinforcementNessessary;
                m_StudrailPositions = rightCalculation.StudrailPositions;
            }
            // This is evaluated after both branches, so in the else branch the cleared left core
            // still contributes its IsRepeated value.
            m_isRepeated = leftCalculation.IsRepeated || rightCalculation.IsRepeated;
            // ErrorID is the computed property below, so the stored code follows the same
            // left/right rules as that property.
            m_ErrorCode = ErrorID;
        }

        /// <summary>
        /// The same eight diameter flags go to both cores, so both sides select from one set.
        /// </summary>
        public void Set_select_dA(bool dA10, bool dA12, bool dA14, bool dA16, bool dA18, bool dA20, bool dA24, bool dA25)
        {
            leftCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
            rightCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
        }

        IResultHDBSValues IResultHDBS.Left => leftCalculation;
        IResultHDBSValues IResultHDBS.Right => rightCalculation;

        ISIA262ResultHDBSValues ISIA262ResultHDBS.Left => leftCalculation;
        ISIA262ResultHDBSValues ISIA262ResultHDBS.Right => rightCalculation;

        public int ErrorID
        {
            get
            {
                // For intermediate supports the right error wins. For example, right 0 and left 5
                // gives 5, while right 3 gives 3 whatever the left holds. For other support types
                // the left core's error is ignored, which matches Calculation clearing it.
                if (leftCalculation.SupportType == ESupportType.IntermediatesSupports)
                {
                    if (rightCalculation.ErrorID > 0)
                        return rightCalculation.ErrorID;
                    if (leftCalculation.ErrorID > 0)
                        return leftCalculation.ErrorID;
                }
                else
                {
                    if (rightCalculation.ErrorID > 0)
                        return rightCalculation.ErrorID;
                }
                // Zero means neither consulted core reported a positive error.
                return 0;
            }
        }
    }
}
