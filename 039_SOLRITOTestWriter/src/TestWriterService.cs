/*
 * Connects the calculation service to a test writer: each completed calculation raises WriteTest,
 * and GetTest returns the text built by a strategy factory. Both the event subscription and the
 * strategy are set up in OnApplicationServiceLoadFinished, so GetTest needs that call first, and
 * Dispose tears both down.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.TestWriter.Factories;
using System;

namespace SOLRITO.TestWriter
{
    public class TestWriterService : SellaVia.TestWriter.Contracts.ITestWriterService, SOLRITO.Contracts.IService
    {
        public event EventHandler WriteTest;

        private SOLRITO.Contracts.ICalculationService m_calculationService;
        private SellaVia.TestWriter.Contracts.ITestWriterStrategy TestWriterStrategy;

        /// <summary>
        /// The setter detaches OnCalculated from the old service before attaching it to the new
        /// one, so reassigning the service or setting it to null never leaves a second
        /// subscription.
        /// </summary>
        private SOLRITO.Contracts.ICalculationService CalculationService
        {
            get { return m_calculationService; }
            set
            {
                if (CalculationService != null)
                {
                    m_calculationService.Calculated -= OnCalculated;
                }

                m_calculationService = value;
                if (CalculationService != null)
                {
                    m_calculationService.Calculated += OnCalculated;
                }
            }
        }

        public string Name { get { return GetType().Name; } }

        public void Dispose()
        {
            if (TestWriterStrategy != null && TestWriterStrategy is IDisposable)
            {
                ((IDisposable)TestWriterStrategy).Dispose();
            }
            TestWriterStrategy = null;
            // Setting null goes through the property, which detaches the Calculated handler.
            CalculationService = null;
        }

        public string GetTest() { return TestWriterStrategy.GetTest(); }

        public void OnApplicationServiceLoadFinished(SOLRITO.Contracts.IApplicationService sender)
        {
            CalculationService = sender.GetService<SOLRITO.Contracts.ICalculationService>();
            TestWriterStrategy = new TestWriterStrategyFactory(sender);
        }

        private void OnCalculated(object sender, EventArgs e)
        {
            fireWriteTestEvent();
        }

        protected void fireWriteTestEvent()
        {
            // Raised with this as the sender and empty event data; nothing happens when there are
            // no subscribers.
            if (WriteTest != null) { WriteTest(this, EventArgs.Empty); }
        }
    }
}
