/*
 * Combines two SIA262_2013 core calculations, one for each slab side, into a single HDBS
 * calculation. Every input setter writes the same value to both cores, while getters read it back
 * from the right core, so both sides always share their parameters. Requests raised by either core
 * are forwarded through OnRequesting. Calculation always runs the right core and runs the left
 * core only for intermediate supports when the right core did not report a repeat. The combined
 * reinforcement flag, stud rail positions, repeat flag and error code are then stored in the base
 * fields.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using SOLRITO.Contracts;

using SOLRITO.Contracts.HDBS;

using SellaVia.Common;

using ASFrame.Extensions;

using SellaVia.TestWriter.Contracts;

namespace SOLRITO.Calculation.Kernel.SOLMENIA {
    /// <summary>
    /// Implements both the general and the SIA262_2013 HDBS result interfaces by exposing the two
    /// cores directly as the left and right result values.
    /// </summary>
    class HDBSCalculationSIA262_2013 : HDBSCalculationBase, ISIA262_2013ResultHDBS {

        /// <summary>
        /// Left slab side; its results only count for intermediate supports.
        /// </summary>
        SOLMENIACalculationSIA262_2013Core leftCalculation;

        /// <summary>
        /// Right slab side; it is calculated in every case and serves as the source for all input
        /// getters.
        /// </summary>
        SOLMENIACalculationSIA262_2013Core rightCalculation;

        IResultHDBSValues IResultHDBS.Left => leftCalculation;

        IResultHDBSValues IResultHDBS.Right => rightCalculation;

        ISIA262_2013ResultHDBSValues ISIA262_2013ResultHDBS.Left => leftCalculation;

        ISIA262_2013ResultHDBSValues ISIA262_2013ResultHDBS.Right => rightCalculation;

        /// <summary>
        /// Picks one error from the two sides, and only values above zero count as errors.
        /// </summary>
        public int ErrorID
        {
            get
            {
                // With intermediate supports the right error wins over the left one, so right 0
                // and left 5 gives 5, while right 3 and left 5 gives 3.
                if (leftCalculation.SupportType == ESupportType.IntermediatesSupports) {
                    if (rightCalculation.ErrorID > 0) {
                        return rightCalculation.ErrorID;
                    }

                    if (leftCalculation.ErrorID > 0) {
                        return leftCalculation.ErrorID;
                    }
                } else {
                    // Without intermediate supports the left core is not run, so only the right
                    // error is reported; right 0 and left 5 gives 0.
                    if (rightCalculation.ErrorID > 0) {
                        return rightCalculation.ErrorID;
                    }
                }

                return 0;
            }
        }

        public HDBSCalculationSIA262_2013(IApplicationService serviceContainer, IServiceProvider serviceProvider) : base(serviceContainer, serviceProvider) {
            // The boolean argument is the only difference between the two cores.
            leftCalculation = new SOLMENIACalculationSIA262_2013Core(serviceContainer, serviceProvider, true);
            rightCalculation = new SOLMENIACalculationSIA262_2013Core(serviceContainer, serviceProvider, false);

            // Both cores share one handler, so listeners on this object get requests from either
            // side, with the raising core as sender.
            leftCalculation.Requesting += Calculation_Requesting;
            rightCalculation.Requesting += Calculation_Requesting;
        }

        private void Calculation_Requesting(object sender, RequestEventArgs e) {
            OnRequesting(sender, e);
        }

        /// <summary>
        /// ist 1,0 m streifen
        /// </summary>
        [Description("ist 1,0 m streifen")]
        public ESlabWidthOption SlabWidthOption
        {
            // Reading from the right core is valid because the setter keeps both cores equal; a
            // value set directly on Left or Right breaks that equality.
            get => rightCalculation.SlabWidthOption;

            set {
                leftCalculation.SlabWidthOption = value;
                rightCalculation.SlabWidthOption = value;
            }
        }

        /// <summary>
        /// The flag is passed to both cores so that each side writes back consistently with this
        /// calculation.
        /// </summary>
        public override bool IsDataWritingBack
        {
            get => base.IsDataWritingBack;
            set {
                base.IsDataWritingBack = value;
                leftCalculation.IsDataWritingBack = value;
                rightCalculation.IsDataWritingBack = value;
            }
        }

        /// <summary>
        /// linke Plattenseite
        /// </summary>
        [Description("linke Plattenseite")]
        public SOLMENIACalculationSIA262_2013Core Left => leftCalculation;

        /// <summary>
        /// rechte Plattenseite
        /// </summary>
        [Description("rechte Plattenseite")]
        public SOLMENIACalculationSIA262_2013Core Right => rightCalculation;

        public override ICalculationResultsHDBSValues LeftResults => leftCalculation;

        public override ICalculationResultsHDBSValues RightResults => rightCalculation;

        /// <summary>
        /// Schubbewehtung a,sw,req berechnen oder eingeben
        /// </summary>
        [Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType
        {
            get => rightCalculation.ShearReinforcementInputType;

            set {
                leftCalculation.ShearReinforcementInputType = value;
                rightCalculation.ShearReinforcementInputType = value;
            }
        }

        /// <summary>
        /// rechn. Auflager und Auflagertyp
        /// </summary>
        [Description("rechn. Auflager und Auflagertyp")]
        public ESupportType SupportType
        {
            get => rightCalculation.SupportType;

            set {
                leftCalculation.SupportType = value;
                rightCalculation.SupportType = value;
            }
        }

        public string Concrete
        {
            get => rightCalculation.Concrete;
            set {
                leftCalculation.Concrete = value;
                rightCalculation.Concrete = value;
            }
        }

        public ESteelGrad Steel
        {
            get => rightCalculation.Steel;
            set {
                leftCalculation.Steel = value;
                rightCalculation.Steel = value;
            }
        }

        /// <summary>
        /// Verhältnis des Biegemoments und des Biegewiderstands
        /// </summary>
        [Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd
        {
            get => rightCalculation.md_mRd;
            set {
                leftCalculation.md_mRd = value;
                rightCalculation.md_mRd = value;
            }
        }

        /// <summary>
        /// Grösstkorn der Gesteinskörnung  [mm]
        /// </summary>
        [Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax
        {
            get => rightCalculation.Dmax;
            set {
                leftCalculation.Dmax = value;
                rightCalculation.Dmax = value;
            }
        }

        /// <summary>
        /// mitwirkende Plattenbreite [mm]
        /// </summary>

        [Description("mitwirkende Plattenbreite [mm]")]
        public double beff
        {
            get => rightCalculation.beff;
            set {
                leftCalculation.beff = value;
                rightCalculation.beff = value;
            }
        }

        /// <summary>
        /// Druckfeldneigung [°]
        /// </summary>
        [Description("Druckfeldneigung [°]")]
        public double Alpha
        {
            get => rightCalculation.Alpha;
            set {
                leftCalculation.Alpha = value;
                rightCalculation.Alpha = value;
            }
        }

        /// <summary>
        /// Auflagerbreite [mm]
        /// </summary>
        [Description("Auflagerbreite [mm]")]
        public double t
        {
            get => rightCalculation.t;
            set {
                leftCalculation.t = value;
                rightCalculation.t = value;
            }
        }

        /// <summary>
        /// sb = sa
        /// </summary>
        [Description("sb = sa")]
        public bool SbLikeSa
        {
            get => rightCalculation.SbLikeSa;
            set {
                leftCalculation.SbLikeSa = value;
                rightCalculation.SbLikeSa = value;
            }
        }

        /// <summary>
        /// Right is started first because its IsRepeated result decides whether the left side runs
        /// at all.
        /// </summary>
        protected override void Calculation() {
            rightCalculation.Start();
            // The support type is read from the left core, which holds the same value as the right
            // one as long as it is set through this class.
            if (leftCalculation.SupportType == ESupportType.IntermediatesSupports && !rightCalculation.IsRepeated) {
                leftCalculation.Start();

                // Reinforcement is needed if either side needs it.
                m_IsReinforcementNessessary = leftCalculation.IsReinforcementNessessary || rightCalculation.IsReinforcementNessessary;

                // The right side's stud rail positions take precedence, and the left side's are
                // used only when the right gives none.
                m_StudrailPositions = rightCalculation.StudrailPositions;
                if (m_StudrailPositions == null) {
                    m_StudrailPositions = leftCalculation.StudrailPositions;
                }
            } else {
                // When the left side is not calculated, its core is cleared instead of started,
                // and the combined results come from the right side alone.
                leftCalculation.Clear();

                m_IsReinforcementNessessary = rightCalculation.IsReinforcementNessessary;
                m_StudrailPositions = rightCalculation.StudrailPositions;
            }

            // The left core's flag is included as well, though after Clear its value depends on
            // the core.
            m_isRepeated = leftCalculation.IsRepeated || rightCalculation.IsRepeated;
            // ErrorID is read only after both branches, so it reflects the errors of the cores in
            // their state after this run.
            m_ErrorCode = ErrorID;
        }

        /// <summary>
        /// The same eight flags go to both cores, so both sides choose from the same selection.
        /// </summary>
        public void Set_select_dA(bool dA10, bool dA12, bool dA14, bool dA16, bool dA18, bool dA20, bool dA24, bool dA25) {
            leftCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
            rightCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
        }
    }
}
