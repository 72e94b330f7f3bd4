/*
 * Combines a left and a right slab-side calculation core into one shear reinforcement calculation
 * and result object. Shared inputs are written to both cores through the setters and read back
 * from the right core, so both sides stay equal unless a core is changed directly through Left or
 * Right. Calculation always runs the right core, runs the left core only for intermediate
 * supports, and then merges the two: reinforcement need, studrail positions, the repeated flag and
 * the error code. Requesting events from both cores pass through this object's OnRequesting.
 * Subclass constructors swap in specialised cores after the base constructor has built the default
 * ones.
 */
using System;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class HDBSCalculationEC2 : HDBSCalculationBase, IEC2ResultHDBS, IResultHDBS, ICalculationResult, ICalculationErrorResult, IETAResultHDBS
    {
        #region Fields

        /// <summary>
        /// Core for the left slab side, created with isLeftSlab true. Derived wrapper constructors
        /// assign a different core type to this field.
        /// </summary>
        protected HDBSCalculationEC2Core leftCalculation;

        /// <summary>
        /// Core for the right slab side, created with isLeftSlab false. Its values are the ones
        /// returned by every shared getter below.
        /// </summary>
        protected HDBSCalculationEC2Core rightCalculation;

        #endregion

        #region Explicit Interface Properties

        /// <summary>
        /// Both result interfaces hand out the same two core instances, so values read through
        /// either interface always agree.
        /// </summary>
        IResultHDBSValues IResultHDBS.Left
        {
            get
            {
                return this.leftCalculation;
            }
        }

        IResultHDBSValues IResultHDBS.Right
        {
            get
            {
                return this.rightCalculation;
            }
        }

        IEC2ResultHDBSValues IEC2ResultHDBS.Left
        {
            get
            {
                return this.leftCalculation;
            }
        }

        IEC2ResultHDBSValues IEC2ResultHDBS.Right
        {
            get
            {
                return this.rightCalculation;
            }
        }

        #endregion
        /// <summary>
        /// The right side's error takes priority. The left side is only consulted for intermediate
        /// supports, because for any other support type the left side is cleared and never
        /// calculated.
        /// </summary>
        public int ErrorID
        {
            get
            {
                // The support type is read from the left core, which the SupportType setter keeps
                // equal to the right one. Example: for an intermediate support with right error 0
                // and left error 5, the result is 5. For an end support with the same errors, the
                // result is 0, because the left side is not consulted.
                if (leftCalculation.SupportType == ESupportType.IntermediatesSupports)
                {
                    if (rightCalculation.ErrorID > 0)
                    {
                        return rightCalculation.ErrorID;
                    }
                    else if (leftCalculation.ErrorID > 0)
                    {
                        return leftCalculation.ErrorID;
                    }
                }
                else if (rightCalculation.ErrorID > 0)
                {
                    return rightCalculation.ErrorID;
                }
                return 0;
            }
        }
        #region Constructors and Destructors

        /// <summary>
        /// The base constructor runs first. The cores are then created and their Requesting events
        /// are subscribed, so a request raised by either side reaches this object's listeners.
        /// </summary>
        public HDBSCalculationEC2(IApplicationService serviceContainer, IServiceProvider serviceProvider)
            : base(serviceContainer, serviceProvider)
        {
            this.leftCalculation = new HDBSCalculationEC2Core(serviceContainer, serviceProvider, true);
            this.rightCalculation = new HDBSCalculationEC2Core(serviceContainer, serviceProvider, false);
            this.leftCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
            this.rightCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
        }

        #endregion

        #region Explicit Interface Methods

        /// <summary>
        /// The core that raised the request is passed on unchanged as sender, so handlers can tell
        /// which slab side is asking.
        /// </summary>
        protected void Calculation_Requesting(object sender, RequestEventArgs e)
        {
            OnRequesting(sender, e);
        }

        /// <summary>
        /// Like every shared input below, this setter writes the same value to both cores and the
        /// getter reports the right core's value.
        /// </summary>
        [Description("ist 1,0 m streifen")]
        public ESlabWidthOption SlabWidthOption
        {
            get
            {
                return rightCalculation.SlabWidthOption;
            }
            set
            {
                leftCalculation.SlabWidthOption = value;
                rightCalculation.SlabWidthOption = value;
            }
        }
        #endregion

        #region  Properties
        /// <summary>
        /// Setting this updates the base and both cores together, so the two sides never differ in
        /// write-back behaviour.
        /// </summary>
        public override bool IsDataWritingBack
        {
            get
            {
                return base.IsDataWritingBack;
            }
            set
            {
                base.IsDataWritingBack = value;
                this.leftCalculation.IsDataWritingBack = value;
                this.rightCalculation.IsDataWritingBack = value;
            }
        }
        #region  Properties left
        /// <summary>
        /// Writing to this core directly skips the mirroring done by the wrapper setters, so the
        /// two sides can then hold different inputs.
        /// </summary>
        [Description("linke Plattenseite")]
        public HDBSCalculationEC2Core Left
        {
            get
            {
                return this.leftCalculation;
            }
        }
        #endregion
        #region  Properties right
        [Description("rechte Plattenseite")]
        public HDBSCalculationEC2Core Right
        {
            get
            {
                return this.rightCalculation;
            }
        }
        #endregion

        /// <summary>
        /// Results are read straight from the cores, so they reflect the last Start or Clear on
        /// each side.
        /// </summary>
        public override ICalculationResultsHDBSValues LeftResults
        {
            get
            {
                return leftCalculation;
            }
        }

        public override ICalculationResultsHDBSValues RightResults
        {
            get
            {
                return rightCalculation;
            }
        }

        [Description("Schubbewehtung a,sw,req berechnen oder eingeben")]
        public EShearReinforcementInputType ShearReinforcementInputType
        {
            get
            {
                return this.rightCalculation.ShearReinforcementInputType;
            }
            set
            {
                this.leftCalculation.ShearReinforcementInputType = value;
                this.rightCalculation.ShearReinforcementInputType = value;
            }
        }

        [Description("rechn. Auflager und Auflagertyp")]
        public ESupportType SupportType
        {
            get
            {
                return this.rightCalculation.SupportType;
            }
            set
            {
                this.leftCalculation.SupportType = value;
                this.rightCalculation.SupportType = value;
            }
        }

        /// <summary>
        /// The core's setter parses the concrete designation, and derived cores override that
        /// parsing, so the resulting strength values depend on which core type is installed.
        /// </summary>
        public string Concrete
        {
            get
            {
                return this.rightCalculation.Concrete;
            }
            set
            {
                this.leftCalculation.Concrete = value;
                this.rightCalculation.Concrete = value;
            }
        }

        [Description("Verhältnis des Biegemoments und des Biegewiderstands")]
        public double md_mRd
        {
            get
            {
                return this.rightCalculation.md_mRd;
            }
            set
            {
                this.leftCalculation.md_mRd = value;
                this.rightCalculation.md_mRd = value;
            }
        }

        [Description("Grösstkorn der Gesteinskörnung  [mm]")]
        public double Dmax
        {
            get
            {
                return this.rightCalculation.Dmax;
            }
            set
            {
                this.leftCalculation.Dmax = value;
                this.rightCalculation.Dmax = value;
            }
        }

        [Description("mitwirkende Plattenbreite [mm]")]
        public double beff
        {
            get
            {
                return this.rightCalculation.beff;
            }
            set
            {
                this.leftCalculation.beff = value;
                this.rightCalculation.beff = value;
            }
        }

        [Description("Druckfeldneigung [°]")]
        public double Alpha
        {
            get
            {
                return this.rightCalculation.Alpha;
            }
            set
            {
                this.leftCalculation.Alpha = value;
                this.rightCalculation.Alpha = value;
            }
        }

        [Description("Auflagerbreite [mm]")]
        public double t
        {
            get
            {
                return this.rightCalculation.t;
            }
            set
            {
                this.leftCalculation.t = value;
                this.rightCalculation.t = value;
            }
        }

        [Description("sb = sa")]
        public bool SbLikeSa
        {
            get
            {
                return this.rightCalculation.SbLikeSa;
            }
            set
            {
                this.leftCalculation.SbLikeSa = value;
                this.rightCalculation.SbLikeSa = value;
            }
        }
        #endregion
        protected override void Calculation()
        {
            // The right side is always calculated first. Its IsRepeated result decides whether the
            // left side runs at all.
            rightCalculation.Start();
            // The left side is only calculated for intermediate supports and only if the right run did
            // not end as repeated. In every other case the left side is cleared so that stale
            // results are not reported.
            if (this.leftCalculation.SupportType == ESupportType.IntermediatesSupports && !rightCalculation.IsRepeated)
            {
                this.leftCalculation.Start();
                // Reinforcement is needed if either side needs it.
                this.m_IsReinforcementNessessary = leftCalculation.IsReinforcementNessessary
                    || rightCalculation.IsReinforcementNessessary;
                // The right side's studrail positions are preferred. The left side's positions are
                // used only when the right side produced none.
                m_StudrailPositions = rightCalculation.StudrailPositions;
                if (m_StudrailPositions==null)
                {
                    m_StudrailPositions = leftCalculation.StudrailPositions;
                }
            }
            else
            {
                // The left side is cleared, so only the right side contributes to the merged
                // results.
                this.leftCalculation.Clear();
                this.m_IsReinforcementNessessary = rightCalculation.IsReinforcementNessessary;
                m_StudrailPositions = rightCalculation.StudrailPositions;
            }
            // This is evaluated after both branches, so a cleared left core still takes part
            // through whatever IsRepeated value Clear leaves on it.
            m_isRepeated = leftCalculation.IsRepeated || rightCalculation.IsRepeated;
            // ErrorID reads both cores, so it must be taken after both sides have run or been
            // cleared.
            m_ErrorCode = this.ErrorID;
        }

        /// <summary>
        /// The eight diameter selection flags are forwarded unchanged and in the same order to both
        /// cores.
        /// </summary>
        public void Set_select_dA(bool dA10, bool dA12, bool dA14, bool dA16, bool dA18, bool dA20, bool dA24, bool dA25)
        {
            this.leftCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
            this.rightCalculation.Set_select_dA(dA10, dA12, dA14, dA16, dA18, dA20, dA24, dA25);
        }
    }

    /// <summary>
    /// The base constructor first builds the default cores. This constructor then replaces both
    /// fields with ETA cores and subscribes their Requesting events. All calculation and merging
    /// logic is inherited unchanged.
    /// </summary>
    internal class HDBSCalculationETA : HDBSCalculationEC2
    {
        public HDBSCalculationETA(IApplicationService serviceContainer, IServiceProvider serviceProvider)
            : base(serviceContainer, serviceProvider)
        {
            this.leftCalculation = new HDBSCalculationETACore(serviceContainer, serviceProvider, true);
            this.rightCalculation = new HDBSCalculationETACore(serviceContainer, serviceProvider, false);
            this.leftCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
            this.rightCalculation.Requesting += new IRequesting.RequestingEventHandler(this.Calculation_Requesting);
        }
    }
}
