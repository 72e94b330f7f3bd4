/*
 * Selects and runs a design-code-specific calculation for the position model held by a view
 * controller. The constructor builds the kernel services and the input assignment and forwards
 * availability Requesting events. Attach reads the model as an IPositionHDBS, picks the
 * calculation with SetDesignCodeCalculation, registers with the view controller and refreshes.
 * ModelPropertyChanged repeats the selection when the model or its design code changes, and
 * StartCalculation assigns inputs and runs whichever calculation is selected. Requesting and
 * PropertyChanged events from the selected calculation are re-raised from this provider with their
 * original sender.
 */
using System;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using System.ComponentModel;
using SOLRITO.Calculation.Kernel.SOLMENIA.InputAssignment;
using SellaVia.Common;
using ASFrame.Extensions;

namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    internal class CalculationStrategyProvider : ICalculationStrategyProvider, IRequesting, INotifyPropertyChanged, IView
    {
        private IApplicationService serviceContainer;
        private IPositionHDBS position;
        private IDesignCodeCalculation designCodeCalculation;
        private IViewController viewController;
        private IInputAssignment _InputAssignment;
        public event IRequesting.RequestingEventHandler Requesting;
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// With a null container, no view controller, kernel services or input assignment are
        /// created, and the fields keep their defaults.
        /// </summary>
        public CalculationStrategyProvider(IApplicationService serviceContainer)
        {
            this.serviceContainer = serviceContainer;
            if (serviceContainer != null)
            {
                viewController = serviceContainer.GetService<IViewController>();
                calculationKernelServices = new CalculationKernelServices(serviceContainer);
                _InputAssignment = new InputAssignment.InputAssignment(serviceContainer, calculationKernelServices);
                if (calculationKernelServices != null)
                {
                    var availability = calculationKernelServices.GetService<clsHDB_Availability>();
                    // Availability requests go through the same handler as calculation requests,
                    // so subscribers to Requesting get both.
                    if (availability != null) availability.Requesting += DesignCodeCalculation_Requesting;
                }
            }
        }
        /// <summary>
        /// Holds the design code used in the last selection; SetDesignCodeCalculation compares the
        /// model's code against it to skip rebuilding.
        /// </summary>
        private string currentDesignCode = string.Empty;
        private IServiceProvider calculationKernelServices { get; set; }
        /// <summary>
        /// Null until Attach has run a selection, and also whenever the design code maps to no
        /// calculation.
        /// </summary>
        public ICalculationStrategy CalculationStrategy
        {
            get
            {
                return designCodeCalculation;
            }
        }
        public IStatus Status
        {
            get
            {
                if (designCodeCalculation == null) return null;
                return designCodeCalculation.Status;
            }
        }


        /// <summary>
        /// The getter returns false and the setter does nothing while no calculation is selected.
        /// </summary>
        public bool IsDataWritingBack
        {
            get
            {
                if (designCodeCalculation == null) return false;
                return designCodeCalculation.IsDataWritingBack;
            }
            set
            {
                if (designCodeCalculation != null) designCodeCalculation.IsDataWritingBack = value;
            }
        }



        /// <summary>
        /// The setter detaches this view from the old controller before attaching it to the new
        /// one; the constructor writes the field directly, so it does no attaching.
        /// </summary>
        private IViewController ViewController
        {
            get
            {
                return viewController;
            }
            set
            {
                if (ViewController != null) ViewController.Detach(this);
                viewController = value;
                if (ViewController != null) ViewController.Attach(this);
            }
        }
        public void Clear()
        {
        }

        ///<summary>
        ///开始计算
        ///</summary>
        public void StartCalculation()
        {
            // Does nothing when no calculation is selected.
            if (designCodeCalculation != null)
            {
                IDesignCodeCalculation calc = null;
                do
                {
                    // Each pass copies the controller's write-back flag into the calculation,
                    // assigns inputs, starts it, then clears the flag; the loop runs again only
                    // while the calculation reports IsRepeated.
                    calc = designCodeCalculation;
                    calc.IsDataWritingBack = ViewController.IsDataWritingBack;
                    // The input assignment fills the calculation it was handed in
                    // SetDesignCodeCalculation, so it must be called before Start.
                    _InputAssignment.Assignment();
                    designCodeCalculation.Start();
                    // Clearing the flag limits writing back to the run itself, so later refreshes
                    // do not write back.
                    calc.IsDataWritingBack = false;
                } while (calc.IsRepeated); // 如果交互项，默认计算一次
            }

        }

        public void Attach()
        {
            if (ViewController != null)
            {
                // SetDesignCodeCalculation reads position.Common, so the model must be an
                // IPositionHDBS.
                position = ViewController.Model as IPositionHDBS;
                SetDesignCodeCalculation();
                // When a calculation exists it has already been refreshed inside
                // SetDesignCodeCalculation; this refresh follows registration with the controller.
                ViewController.Attach(this);
                if (designCodeCalculation != null)
                {
                    designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                    designCodeCalculation.Refresh();
                }
            }
        }

        public void Detach()
        {
            if (ViewController != null)
            {
                ViewController.Detach(this);
            }
        }

        #region 针对Designcode， 不同的design code 创建一个calculation

        /// <summary>
        /// Shared by the selected calculation and the availability service, so both reach the same
        /// Requesting event.
        /// </summary>
        void DesignCodeCalculation_Requesting(object sender, RequestEventArgs e)
        {
            OnRequesting(sender, e);
        }

        /// <summary>
        /// The original sender is passed on, so subscribers see the calculation or availability
        /// object rather than this provider.
        /// </summary>
        protected void OnRequesting(object sender, RequestEventArgs e)
        {
            if (Requesting != null)
            {
                Requesting(sender, e);
            }
        }

        void DesignCodeCalculation_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(sender, e);
        }

        protected void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(sender, e);
            }
        }

        private void SetDesignCodeCalculation() { SetDesignCodeCalculation(true); }
        /// <summary>
        /// Example: with currentDesignCode "EC2D", a model code of "EC2D" and a calculation
        /// present, only the flag copy and Refresh happen. A change to "ETAA" unhooks the old
        /// calculation, creates HDBSCalculationETAA and hooks it. A code such as "SWE", or any code
        /// with no case, leaves the calculation null.
        /// </summary>
        private void SetDesignCodeCalculation(bool checkEqualsDesignCode)
        {
            if (checkEqualsDesignCode && currentDesignCode.Equals(position.Common.DesignCode)
                && designCodeCalculation != null)
            {
                designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                designCodeCalculation.Refresh();
                return;
            }
            // The old calculation is unhooked before being dropped, so its events no longer reach
            // this provider.
            if (designCodeCalculation != null)
            {
                designCodeCalculation.Requesting -= DesignCodeCalculation_Requesting;
                designCodeCalculation.PropertyChanged -= DesignCodeCalculation_PropertyChanged;
            }
            designCodeCalculation = null;
            switch (position.Common.DesignCode)
            {
                case "SOLRITO + DIN 1045-1":
                case "DIN 1045-1":
                    designCodeCalculation = null;
                    break;
                case "SWE":
                    designCodeCalculation = null;
                    break;
                case "BEL":
                    designCodeCalculation = null;
                    break;
                case "PL":
                    designCodeCalculation = null;
                    break;
                case "CZ":
                    designCodeCalculation = null;
                    break;
                case "HUN":
                    designCodeCalculation = null;
                    break;
                case "BS":
                    designCodeCalculation = null;
                    break;
                case "EC2FRA":
                case "EC2ITA":
                case "EC2D":
                case "EC2A":
                    // The four EC2 national variants share one calculation class, and "ETAD" below
                    // uses that class too.
                    designCodeCalculation = new HDBSCalculationEC2(serviceContainer, calculationKernelServices);
                    break;

                case "ETA":
                case "EC2SWE":
                    designCodeCalculation = new HDBSCalculationETA(serviceContainer, calculationKernelServices);
                    break;
                case "ETANOR":
                    designCodeCalculation = new HDBSCalculationETANOR(serviceContainer, calculationKernelServices);
                    break;
                case "ETAD":
                    designCodeCalculation = new HDBSCalculationEC2(serviceContainer, calculationKernelServices);
                    break;
                case "ETAA":
                    designCodeCalculation = new HDBSCalculationETAA(serviceContainer, calculationKernelServices);
                    break;
                case "ETASWE":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    designCodeCalculation = new HDBSCalculationETA(serviceContainer, calculationKernelServices);
                    break;

                case "ÖNorm97":
                    designCodeCalculation = null;
                    break;
                case "SIA 162":
                    designCodeCalculation = null;
                    break;
                case "SIA 262:2013":
                    designCodeCalculation = new HDBSCalculationSIA262_2013(serviceContainer, calculationKernelServices);
                    break;
                case "SIA 262":
                    designCodeCalculation = new SOLMENIACalculationSIA262(serviceContainer, calculationKernelServices);
                    break;
                case "ESP":
                    designCodeCalculation = null;
                    break;
            }
            // The input assignment always gets the new selection, null included, so
            // StartCalculation fills the same object it starts.
            _InputAssignment.DesignCodeCalculation = designCodeCalculation;

            // Recorded even when no calculation was created; the shortcut above also needs a
            // non-null calculation, so a null result is reselected on every call.
            currentDesignCode = position.Common.DesignCode;
            if (designCodeCalculation != null)
            {
                designCodeCalculation.Requesting += DesignCodeCalculation_Requesting;
                designCodeCalculation.PropertyChanged += DesignCodeCalculation_PropertyChanged;
                // A new calculation takes the controller's write-back flag before its first
                // Refresh.
                designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                designCodeCalculation.Refresh();
            }


        }
        #endregion

        #region 响应model 发出的 PropertyChanged
        /// <summary>
        /// "IModel" reloads the position before reselecting, because the controller now holds a
        /// different model; "Common.DesignCode" reselects with the current position. Both go
        /// through the equality shortcut, so an unchanged code only refreshes. Other property names
        /// are ignored.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                    position = ViewController.Model as IPositionHDBS;
                    SetDesignCodeCalculation();
                    break;
                case "Common.DesignCode":
                    SetDesignCodeCalculation();
                    break;
                default:
                    break;
            }
        }


        #endregion
    }
}
