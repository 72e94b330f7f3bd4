/*
 * Wraps a kernel inner-perimeter result so its quantities can be read in the application's current
 * display units. The constructor copies each value once. Lengths, forces, distributed loads and
 * the area are stored as measurement objects tagged with the kernel's base units (mm, N, N/mm²,
 * mm²), while factors and perimeter types are kept as plain values. Each getter converts on read
 * through the AppMeasureUnit service taken from the container, so the numbers follow the current
 * unit settings rather than those in force at construction.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;

namespace HdbZ.Results
{
    /// <summary>
    /// Das Ergebnis des inneren Perimeters
    /// </summary>
    internal class InnerPerimeterResultETA : IInnerPerimeterResultETA<PerimeterType>
    {
        #region Members2

        /// <summary>
        /// Taken from the container as AppMeasureUnit, not as the IMeasurementService used by
        /// ETAResults; every converting getter reads it.
        /// </summary>
        [NonSerialized]
        private AppMeasureUnit m_measurementService;

        private readonly Distributedload m_vmin_m2;

        private double m_vmin_Factor;

        private readonly Distributedload m_vRdc1_m2;

        private PerimeterType m_perimeterType;

        private PerimeterType m_perimeterType_Acrit;

        /// <summary>
        /// The lengths u0, u1, ls_aCrit and ucrit_ls_aCrit are all held in mm.
        /// </summary>
        private readonly Linear m_u0;

        private readonly Linear m_u1;

        private readonly Linear m_ls_aCrit;

        private readonly Linear m_ucrit_ls_aCrit;

        private readonly Pointload m_VRdc;

        private readonly Pointload m_VRdcAddDeltaVEd;

        private readonly Pointload m_VRdmax;

        private double m_CRdc;

        private double m_CRdc_VRdMax;

        /// <summary>
        /// Held in mm² but reported in SoilPressureSurfaceUnit, not the AsSurfaceUnit used for the
        /// surfaces in ETAResults.
        /// </summary>
        private readonly Surface m_ACrit;

        #endregion

        /// <summary>
        /// Konstruktor
        /// </summary>
        public InnerPerimeterResultETA(IApplicationService serviceContainer, IInnerPerimeterResultETA<PerimeterType> perimeter)
        {
            // Looked up before the null check on perimeter. When perimeter is null, nothing is
            // copied, because the constructor throws ArgumentNullException first.
            m_measurementService = serviceContainer.GetService<AppMeasureUnit>();

            if (perimeter == null) { throw new ArgumentNullException("perimeter"); }

            // Each Create call tags the raw kernel number with its base unit without converting
            // it; for example, a vmin_m2 of 0.5 is kept as 0.5 N/mm².
            this.m_vmin_m2 = MeasurementBase<Distributedload, MeasurementUnit<Distributedload>>.Create(perimeter.vmin_m2, Distributedload.N_mm2);
            this.m_vRdc1_m2 = MeasurementBase<Distributedload, MeasurementUnit<Distributedload>>.Create(perimeter.vRdc1_m2, Distributedload.N_mm2);
            this.m_ls_aCrit = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(perimeter.ls_ACrit, Linear.mm);
            this.m_ucrit_ls_aCrit = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(perimeter.ucrit_ls_ACrit, Linear.mm);
            this.m_VRdc = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(perimeter.VRdc, Pointload.N);
            this.m_VRdcAddDeltaVEd = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(perimeter.VRdcAddDeltaVEd, Pointload.N);
            this.m_VRdmax = MeasurementBase<Pointload, MeasurementUnit<Pointload>>.Create(perimeter.VRdmax, Pointload.N);

            // Enum and factor values carry no unit and are copied as they are.
            this.m_perimeterType = perimeter.PerimeterType;
            this.m_perimeterType_Acrit = perimeter.PerimeterType_Acrit;
            this.m_u0 = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(perimeter.u0, Linear.mm);
            this.m_u1 = MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(perimeter.u1, Linear.mm);
            this.m_vmin_Factor = perimeter.vmin_Factor;

            this.m_CRdc = perimeter.CRdc;
            this.m_CRdc_VRdMax = perimeter.CRdc_VRdMax;
            this.m_ACrit = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(perimeter.ACrit, Surface.mm2);
        }

        /// <summary>
        /// Derived classes can read the service but not set it; the constructor writes the backing
        /// field directly.
        /// </summary>
        protected AppMeasureUnit MeasurementService
        {
            get
            {
                return m_measurementService;
            }

            private set
            {
                m_measurementService = value;
            }
        }

        public double vmin_m2
        {
            get
            {
                // Converted on each read: 0.5 N/mm² reads as 500 when DistributedloadUnit is
                // kN/m².
                return m_vmin_m2.Value(MeasurementService.DistributedloadUnit);
            }
        }

        public double vmin_Factor => m_vmin_Factor;

        public double vRdc1_m2
        {
            get
            {
                return m_vRdc1_m2.Value(MeasurementService.DistributedloadUnit);
            }
        }

        public double ls_ACrit
        {
            get
            {
                return m_ls_aCrit.Value(MeasurementService.MainLinearUnit);
            }
        }

        public double u0
        {
            get
            {
                // Converted from mm on each read; 1500 mm gives 1.5 with MainLinearUnit set to m.
                return m_u0.Value(MeasurementService.MainLinearUnit);
            }
        }

        public double ucrit_ls_ACrit
        {
            get
            {
                return m_ucrit_ls_aCrit.Value(MeasurementService.MainLinearUnit);
            }
        }

        public double u1
        {
            get
            {
                return m_u1.Value(MeasurementService.MainLinearUnit);
            }
        }

        public double VRdc
        {
            get
            {
                return m_VRdc.Value(MeasurementService.PointloadUnit);
            }
        }

        public double VRdcAddDeltaVEd
        {
            get
            {
                return m_VRdcAddDeltaVEd.Value(MeasurementService.PointloadUnit);
            }
        }

        public double VRdmax
        {
            get
            {
                // Converted from N to PointloadUnit, like VRdc and VRdcAddDeltaVEd.
                return m_VRdmax.Value(MeasurementService.PointloadUnit);
            }
        }

        public PerimeterType PerimeterType
        {
            get
            {
                return m_perimeterType;
            }
        }

        public double CRdc => m_CRdc;

        public double CRdc_VRdMax => m_CRdc_VRdMax;

        public double ACrit
        {
            get
            {
                // For example, 40000 mm² reads as 0.04 when SoilPressureSurfaceUnit is m².
                return m_ACrit.Value(MeasurementService.SoilPressureSurfaceUnit);
            }
        }

        public PerimeterType PerimeterType_Acrit
        {
            get
            {
                // Returned as copied at construction, separately from PerimeterType.
                return m_perimeterType_Acrit;
            }
        }
    }
}
