/*
 * Selects one test-writer strategy for the current model's design code and forwards GetTest to it,
 * so this object can be used wherever an ITestWriterStrategy is expected. The constructor resolves
 * the view controller from the service container, and the ViewController setter attaches this
 * object to it as a view. SetStrategy then reads the model's DesignCode to pick the strategy.
 * ModelPropertyChanged repeats the selection when the model or its design code changes, and
 * Dispose detaches from the controller. Design codes that are recognised but have no writer leave
 * GetTest returning an empty string.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.TestWriter.Strategies;
using SellaVia.Common;
using SellaVia.TestWriter.Contracts;
using System;
using System.ComponentModel;

namespace SOLRITO.TestWriter.Factories
{
    internal class TestWriterStrategyFactory : ITestWriterStrategy, IView, IDisposable
    {
        /// <summary>
        /// Backing field for ViewController; assign through the property so that attach and detach
        /// stay paired.
        /// </summary>
        private IViewController m_viewController;

        public TestWriterStrategyFactory(IApplicationService serviceContainer)
        {
            // ServiceContainer must be set before SetStrategy runs, because every strategy is
            // constructed with it.
            ServiceContainer = serviceContainer;
            ViewController = serviceContainer.GetService<IViewController>();

            // Without a view controller there is no model to read, so no strategy is chosen and
            // GetTest returns an empty string.
            if (ViewController != null)
            {
                SetStrategy();
            }
        }

        protected IApplicationService ServiceContainer { get; set; }

        /// <summary>
        /// Gets or sets the view controller.
        /// </summary>
        /// <value>
        /// The view controller.
        /// </value>
        public IViewController ViewController
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_viewController; }
            // Detaches from the old controller before switching and attaches to the new one, so
            // this property keeps the object registered with at most one controller. Assigning
            // null only detaches.
            set
            {
                if (ViewController != null)
                {
                    ViewController.Detach(this);
                }

                m_viewController = value;

                if (ViewController != null)
                {
                    ViewController.Attach(this);
                }
            }
        }

        private ITestWriterStrategy CurrentStrategy { get; set; }

        /// <summary>
        /// Only detaches from the view controller. CurrentStrategy is kept, so GetTest still
        /// forwards to it afterwards.
        /// </summary>
        public void Dispose()
        {
            ViewController = null;
        }

        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these two property names trigger a new selection; every other model change
            // keeps the current strategy.
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                    SetStrategy();
                    break;
            }
        }

        /// <summary>
        /// Returns an empty string when no strategy is set, for example for design code "PL", which
        /// maps to null.
        /// </summary>
        public string GetTest()
        {
            if (CurrentStrategy != null)
            {
                return CurrentStrategy.GetTest();
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Throws if the model is not a HDBPosition. Codes that are matched but have no writer
        /// set the strategy to null. An unknown code falls to default and keeps the previous
        /// strategy.
        /// </summary>
        private void SetStrategy()
        {
            string designCode = (ViewController.Model as HDBPosition).Common.DesignCode;

            // The match is exact and case-sensitive, so "sia 262" or a trailing space falls
            // through to default. Several codes share one writer; for example, "EC2D" and "EC2A"
            // both get TestWriterEC2Strategy.
            switch (designCode)
            {
                case "HDB + DIN 1045-1":
                    CurrentStrategy = new TestWriterHDB_DIN_1045_1Strategy(ServiceContainer);

                    break;
                case "DIN 1045-1":
                    CurrentStrategy = new TestWriterDIN_1045_1Strategy(ServiceContainer);

                    break;
                case "PL":
                    CurrentStrategy = null;

                    break;
                case "BS":
                    CurrentStrategy = null;

                    break;
                case "SIA 162":
                    CurrentStrategy = null;

                    break;
                case "SIA 262 03":
                case "SIA 262":
                    CurrentStrategy = new TestWriterSIA262Strategy(ServiceContainer);

                    break;
                case "SIA 262:2013 03":
                case "SIA 262:2013":
                    CurrentStrategy = new TestWriterSIA2622013Strategy(ServiceContainer);

                    break;
                case "ÖNorm97":
                    CurrentStrategy = null;

                    break;
                case "HUN":
                    CurrentStrategy = null;

                    break;
                case "SWE":
                    CurrentStrategy = new TestWriterSWEStrategy(ServiceContainer);

                    break;
                case "CZ":
                    CurrentStrategy = null;

                    break;
                case "ESP":
                    CurrentStrategy = null;

                    break;
                case "BEL":
                    CurrentStrategy = null;

                    break;
                case "EC2FRA":
                case "EC2SWE":
                case "EC2ITA":
                case "EC2D":
                case "EC2A":
                    CurrentStrategy = new TestWriterEC2Strategy(ServiceContainer);

                    break;
                case "ETA":
                case "ETASWE":
                case "ETANOR":
                case "ETAD":
                case "ETAA":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    CurrentStrategy = new TestWriterETAStrategy(ServiceContainer);

                    break;
                default:
                    break;
            }
        }
    }
}
