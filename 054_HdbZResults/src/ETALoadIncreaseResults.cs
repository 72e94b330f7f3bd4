/*
 * Exposes the load-increase values kx, ky, W1x and W1y for the ETA results. They are read once, at
 * construction, from the provider held by the container's ILoadIncreaseService. Only an
 * ILoadIncreaseEC2 provider supplies values; any other provider yields zeros. The two surfaces are
 * stored as measurement objects and converted to the measurement service's current AsSurfaceUnit
 * on every read.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;

namespace HdbZ.Results
{
    /// <summary>
    /// Erzeugt die Belastungeserhöheung aus der AppCore.Kernel Schicht für die ETA
    /// </summary>
    internal class ETALoadIncreaseResults : IETALoadIncreaseResults, IEC2LoadIncreaseResults
    {
        private IMeasurementService MeasurementService
        {
            get;
            set;
        }

        private Surface m_wx;
        private Surface m_wy;
        private double m_kx;
        private double m_ky;

        /// <summary>
        /// Throws ArgumentNullException when the container has no ILoadIncreaseService. The
        /// provider itself is not checked, but a null provider fails the `is` test and takes the
        /// zero branch.
        /// </summary>
        public ETALoadIncreaseResults(IApplicationService serviceContainer)
        {
            MeasurementService = serviceContainer.GetService<IMeasurementService>();

            ILoadIncreaseService loadIncreasePerimeter = serviceContainer.GetService<ILoadIncreaseService>();
            if (loadIncreasePerimeter == null)
            {
                throw new ArgumentNullException("perimeter");
            }

            if (loadIncreasePerimeter.LoadIncreaseProvider is ILoadIncreaseEC2)
            {
                ILoadIncreaseEC2 loadIncrease = (ILoadIncreaseEC2)loadIncreasePerimeter.LoadIncreaseProvider;

                // Both values are requested in AsSurfaceUnit and tagged with that same unit, so
                // nothing is converted here. W1x comes from the indexer and W1y from get_W1y.
                m_wx = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(loadIncrease[MeasurementService.AsSurfaceUnit], MeasurementService.AsSurfaceUnit);
                m_wy = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(loadIncrease.get_W1y(MeasurementService.AsSurfaceUnit), MeasurementService.AsSurfaceUnit);

                m_kx = loadIncrease.kx;
                m_ky = loadIncrease.ky;
            }
            else
            {
                m_wx = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(0, MeasurementService.AsSurfaceUnit);
                m_wy = MeasurementBase<Surface, MeasurementUnit<Surface>>.Create(0, MeasurementService.AsSurfaceUnit);

                m_kx = 0;
                m_ky = 0;
            }
        }

        public double kx
        {
            get
            {
                return m_kx;
            }
        }

        public double ky
        {
            get
            {
                return m_ky;
            }
        }

        public double W1x
        {
            get
            {
                // Converts on each read, so a later change of AsSurfaceUnit changes the number: a
                // stored 500 mm² reads as 5 after a switch to cm².
                return m_wx.Value(MeasurementService.AsSurfaceUnit);
            }
        }

        public double W1y
        {
            get
            {
                return m_wy.Value(MeasurementService.AsSurfaceUnit);
            }
        }
    }
}
