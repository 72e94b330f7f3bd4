/*
 * Picks one design-code calculation object to match the position's design code, keeps it, and
 * passes its events on to subscribers of this provider. Attach reads the model from the view
 * controller, selects the calculation and subscribes to model property changes; Detach removes
 * those subscriptions. When the model or its design code changes, the provider either refreshes
 * the existing calculation or drops it and builds a new one. StartCalculation assigns inputs and
 * runs the calculation, repeating while the calculation asks for another pass. Before each refresh
 * or run, the view controller's writing-back flag is copied onto the calculation.
 */
using System;
using System.ComponentModel;

using SellaVia.Common;
using SOLRITO.Contracts;
using ASFrame.Extensions;
using HdbZ.Calculation.Contracts;

namespace HdbZ.Calculation.ServiceProvider
{
    /// <summary>
    /// Implements IView so the view controller can attach it. Its own Requesting and
    /// PropertyChanged events carry the current calculation's events with the original sender.
    /// </summary>
    internal class CalculationStrategyProvider : ICalculationStrategyProvider, IView
    {
        public event IRequesting.RequestingEventHandler Requesting;
        public event PropertyChangedEventHandler PropertyChanged;

        private IApplicationService serviceContainer;
        private SOLRITO.Project.HDBPosition position;

        private IDesignCodeCalculation designCodeCalculation;
        private IViewController viewController;
        private IInputAssignment inputAssignment;

        /// <summary>
        /// Design code the current calculation was chosen for. SetDesignCodeCalculation compares
        /// against it to decide between refreshing and rebuilding.
        /// </summary>
        private string currentDesignCode = string.Empty;
        /// <summary>
        /// Source of model change notifications. Attach subscribes both this provider and the input
        /// assignment to it, and Detach removes both.
        /// </summary>
        private INotifyPropertyChanged notifyPropertyChangedController;

        public CalculationStrategyProvider(IApplicationService serviceContainer, INotifyPropertyChanged notifyPropertyChangedController)
        {
            this.serviceContainer = serviceContainer;
            this.notifyPropertyChangedController = notifyPropertyChangedController;
            // Without a service container, viewController and inputAssignment stay null, so Attach
            // and Detach then do nothing.
            if (serviceContainer != null)
            {
                viewController = serviceContainer.GetService<IViewController>();
                inputAssignment = new InputAssignment.InputAssignment(serviceContainer);
            }

        }

        private IViewController ViewController
        {
            get { return this.viewController; }
            // Setting the property moves this view's registration from the old controller to the
            // new one.
            set
            {
                if (ViewController != null)
                    ((IController)ViewController).Detach(this);
                viewController = value;
                if (ViewController != null)
                    ((IController)ViewController).Attach(this);
            }
        }

        public ICalculationStrategy CalculationStrategy { get { return designCodeCalculation; } }

        /// <summary>
        /// Status is null while no calculation is selected.
        /// </summary>
        public IStatus Status { get { return designCodeCalculation?.Status; } }

        /// <summary>
        /// Reads false and ignores writes while no calculation is selected.
        /// </summary>
        public Boolean IsDataWritingBack
        {
            get { return designCodeCalculation == null ? false : designCodeCalculation.IsDataWritingBack; }
            set
            {
                if (designCodeCalculation != null)
                    designCodeCalculation.IsDataWritingBack = value;
            }
        }

        private void SetDesignCodeCalculation()
        {
            SetDesignCodeCalculation(true);
        }

        /// <summary>
        /// Passing false skips the same-code check, so a new calculation is always built.
        /// </summary>
        private void SetDesignCodeCalculation(Boolean checkEqualsDesignCode)
        {
            // If the code is unchanged and a calculation exists, the object is kept and only
            // inputs and results are refreshed.
            if (checkEqualsDesignCode && currentDesignCode.Equals(position.Common.DesignCode) && designCodeCalculation != null)
            {

                inputAssignment.Refresh();
                designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                designCodeCalculation.Refresh();
                return;
            }

            // Unhooking before dropping the old calculation stops it from raising events through
            // this provider.
            if (designCodeCalculation != null)
            {
                designCodeCalculation.Requesting -= DesignCodeCalculation_Requesting;
                designCodeCalculation.PropertyChanged -= DesignCodeCalculation_PropertyChanged;
            }

            designCodeCalculation = null;

            // Only the ETA codes create a calculation; every other listed code, and any unlisted
            // code, leaves it null, so StartCalculation then does nothing. Example: a change from
            // "ETA" to "ETAD" unhooks CalculationEU, then creates, hooks and refreshes
            // CalculationDE.
            switch (position.Common.DesignCode)
            {
                case "HDB + DIN 1045-1":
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
                case "EC2SWE":
                case "EC2D":
                case "EC2A":
                    designCodeCalculation = null;
                    break;
                case "ETA":
                    designCodeCalculation = new ETA.CalculationEU(serviceContainer);
                    break;
                case "ETAD":
                    designCodeCalculation = new ETA.CalculationDE(serviceContainer);
                    break;
                case "ETANOR":
                    designCodeCalculation = new ETA.CalculationNOR(serviceContainer);
                    break;
                case "ETAA":
                    designCodeCalculation = new ETA.CalculationA(serviceContainer);
                    break;
                case "ETASWE":
                    designCodeCalculation = new ETA.CalculationSWE(serviceContainer);
                    break;
                case "ETAFR":
                    designCodeCalculation = new ETA.CalculationFR(serviceContainer);
                    break;
                case "ETAIT":
                    designCodeCalculation = new ETA.CalculationIT(serviceContainer);
                    break;
                case "ETANL":
                    designCodeCalculation = new ETA.CalculationNL(serviceContainer);
                    break;
                case "ETAPL":
                    designCodeCalculation = new ETA.CalculationPL(serviceContainer);
                    break;
                case "ETAES":
                    designCodeCalculation = new ETA.CalculationES(serviceContainer);
                    break;
                case "ÖNorm97":
                    designCodeCalculation = null;
                    break;
                case "SIA 162":
                    designCodeCalculation = null;
                    break;
                case "SIA 262:2013":
                    designCodeCalculation = null;
                    break;
                case "SIA 262":
                    designCodeCalculation = null;
                    break;
                case "ESP":
                    designCodeCalculation = null;
                    break;
            }
            // The input assignment receives the new calculation even when it is null. With a null
            // calculation, the next call rebuilds again, because the refresh shortcut also
            // requires a calculation.
            inputAssignment.DesignCodeCalculation = designCodeCalculation;
            currentDesignCode = position.Common.DesignCode;
            if (designCodeCalculation != null)
            {
                designCodeCalculation.Requesting += DesignCodeCalculation_Requesting;
                designCodeCalculation.PropertyChanged += DesignCodeCalculation_PropertyChanged;
                // Inputs are refreshed first, then the writing-back flag is copied, then the
                // calculation refreshes itself.
                inputAssignment.Refresh();
                designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                designCodeCalculation.Refresh();
            }
        }

        /// <summary>
        /// The model must be read before SetDesignCodeCalculation, because that method reads the
        /// design code from position.
        /// </summary>
        public void Attach()
        {

            if (ViewController != null)
            {
                position = ViewController.Model as SOLRITO.Project.HDBPosition;
                SetDesignCodeCalculation();

                ((IController)ViewController).Attach(this);
                notifyPropertyChangedController.PropertyChanged += ModelPropertyChanged;
                notifyPropertyChangedController.PropertyChanged += inputAssignment.ModelPropertyChanged;

                // Runs the same refresh sequence again after the subscriptions are in place.
                if (designCodeCalculation != null)
                {
                    inputAssignment.Refresh();
                    designCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                    designCodeCalculation.Refresh();
                }
            }
        }

        public void Clear()
        {
        }

        /// <summary>
        /// Removes the handlers and the view registration; the current calculation and its event
        /// hookups are kept.
        /// </summary>
        public void Detach()
        {
            if (ViewController != null)
            {
                notifyPropertyChangedController.PropertyChanged -= ModelPropertyChanged;
                notifyPropertyChangedController.PropertyChanged -= inputAssignment.ModelPropertyChanged;
                ((IController)ViewController).Detach(this);
            }
        }

        /// <summary>
        /// Each pass copies the writing-back flag, assigns inputs and starts the run, then clears
        /// the flag, so writing back is only enabled during a run. The loop repeats while the
        /// calculation captured for that pass reports IsRepeated; for example, true after the first
        /// run and false after the second gives two runs.
        /// </summary>
        public void StartCalculation()
        {
            if (designCodeCalculation != null)
            {
                IDesignCodeCalculation tempCalculation = null;
                do
                {
                    tempCalculation = designCodeCalculation;
                    tempCalculation.IsDataWritingBack = ViewController.IsDataWritingBack;
                    inputAssignment.Assignment();
                    designCodeCalculation.Start();
                    tempCalculation.IsDataWritingBack = false;
                }
                while (tempCalculation.IsRepeated);
            }
        }

        /// <summary>
        /// "IModel" means the whole model was replaced, so position is read again before
        /// re-selection. "Common.DesignCode" only re-selects, and other property names are ignored.
        /// Both go through the checked path, so an unchanged code with an existing calculation only
        /// refreshes.
        /// </summary>
        public void ModelPropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            String propertyName = e.PropertyName;
            switch (propertyName)
            {
                case "IModel":
                    {
                        position = ViewController.Model as SOLRITO.Project.HDBPosition;
                        SetDesignCodeCalculation();
                    }
                    break;
                case "Common.DesignCode":
                    {
                        SetDesignCodeCalculation();
                    }
                    break;
            }
        }

        /// <summary>
        /// The sender is passed through unchanged, so subscribers see the calculation as the
        /// sender.
        /// </summary>
        protected void OnRequesting(Object sender, RequestEventArgs e)
        {
            if (Requesting != null)
                Requesting(sender, e);
        }

        /// <summary>
        /// Forwards a request from the current calculation to this provider's subscribers.
        /// </summary>
        private void DesignCodeCalculation_Requesting(Object sender, RequestEventArgs e)
        {
            OnRequesting(sender, e);
        }

        /// <summary>
        /// Forwards property changes of the current calculation to this provider's subscribers.
        /// </summary>
        private void DesignCodeCalculation_PropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(sender, e);
        }

        /// <summary>
        /// Raises PropertyChanged only when there is a subscriber, keeping the original sender.
        /// </summary>
        protected void OnPropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
                PropertyChanged(sender, e);
        }
    }
}
