/*
 * View model for a 3D view window that relays toolbar commands to a frmAllPlanViewEdit controller
 * and exposes the controller's linear unit as a symbol string, plus localized captions. The public
 * constructor hands this instance to its ToolBarCommand and subscribes to the controller's
 * PropertyChanged. When the controller reports a LinearUnit change, the view model re-raises it as
 * LinearUnitSymbol so bound controls refresh. CanExecute and Execute forward to the controller.
 */
using System;
using System.ComponentModel;
using System.Windows.Input;
using System.Windows;
using System.Drawing;

namespace SOLRITO.AllPlan.UI
{
    internal class Graphic3DViewModel : ICommandViewModel, INotifyPropertyChanged
    {
        #region EventHandling

        public event PropertyChangedEventHandler PropertyChanged;
        public event EventHandler CanExecuteChanged;

        #endregion EventHandling

        #region Control-Properties

        private ToolBarCommand toolBarCommand;

        private frmAllPlanViewEdit graphic2DController;

        #endregion Control-Properties

        #region Constructors and Initialization

        /// <summary>
        /// Leaves graphic2DController null, so on an instance built only this way CanExecute
        /// returns false and Execute does nothing.
        /// </summary>
        protected Graphic3DViewModel()
        {
            this.toolBarCommand = new ToolBarCommand();
        }

        /// <summary>
        /// Chaining to this() creates toolBarCommand before its ViewModel is set; controller must
        /// be non-null because its event is subscribed right away.
        /// </summary>
        public Graphic3DViewModel(frmAllPlanViewEdit controller)
            : this()
        {
            //Set Views
            this.toolBarCommand.ViewModel = this;

            this.graphic2DController = controller;
            this.graphic2DController.PropertyChanged += graphic2DController_PropertyChanged;
        }

        #endregion

        #region GraphicController_EventHandling

        private void graphic2DController_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Maps the controller's property name to this view model's name, since bindings watch
            // LinearUnitSymbol rather than LinearUnit.
            if (e.PropertyName == "LinearUnit")
            {
                OnPropertyChanged("LinearUnitSymbol");
            }
        }

        #endregion GraphicController_EventHandling

        #region Properties

        public ICommand ToolBarCommand
        {
           get { return this.toolBarCommand; }
        }

        #region Setting
        public string LinearUnitSymbol
        {
            get { return this.graphic2DController.LinearUnit.Symbol; }
            set
            {
                // An unchanged symbol raises no notification.
                if (this.graphic2DController.LinearUnit.Symbol != value)
                {
					SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Linear>[] unitList = SellaVia.Measurement.MeasurementBase<SellaVia.Measurement.Linear, SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Linear>>.GetUnits();
                    // Scans every unit up to the inclusive upper bound without stopping, so if two
                    // units share a symbol the later one is applied; e.g. a value "cm" sets the
                    // controller to the unit whose Symbol is "cm".
                    for (int i = 0; i <= unitList.GetUpperBound(0); i++)
                    {
                        if (unitList[i].Symbol.Equals(value))
                        {
                            this.graphic2DController.LinearUnit = unitList[i];
                        }
                    }

                    // Raised even when no unit matched, so a bound control reads back the
                    // controller's unchanged symbol instead of keeping the unknown text.
                    OnPropertyChanged("LinearUnitSymbol");
                }
            }
        }

        #endregion Setting

        #region Captions
        /// <summary>
        /// Captions are read-only resource lookups and raise no change notification, so a binding
        /// reads each once.
        /// </summary>
        public string Window_Title
        {
            get { return Ressource.Graphic2D.View3DWindow; }
        }

        public string ZoomAll_ToolTip
        {
            get { return Ressource.Graphic2D.ZoomAll; }
        }

        public string ZoomPlus_ToolTip
        {
            get { return Ressource.Graphic2D.ZoomPlus; }
        }

        public string ZoomMinus_ToolTip
        {
            get { return Ressource.Graphic2D.ZoomMinus; }
        }

        public string Zoom_ToolTip
        {
            get { return Ressource.Graphic2D.ZoomWindow; }
        }

        public string MeasureDistance_ToolTip
        {
            get { return Ressource.Graphic2D.Measuring; }
        }

        public string Copy_ToolTip
        {
            get { return Ressource.Graphic2D.Copy; }
        }

        public string Preview_ToolTip
        {
            get { return Ressource.Graphic2D.Preview; }
        }

        public string Print_ToolTip
        {
            get { return Ressource.Graphic2D.Print; }
        }

        public string DXF_ToolTip
        {
            get { return Ressource.Graphic2D.DXF; }
        }

        public string Font_ToolTip
        {
            get { return Ressource.Graphic2D.Font; }
        }

        public string FontBiggerSize_ToolTip
        {
            get { return Ressource.Graphic2D.FontSizeUp; }
        }

        public string FontDefaultSize_ToolTip
        {
            get { return Ressource.Graphic2D.FontSizeDefault; }
        }

        public string FontLesserSize_ToolTip
        {
            get { return Ressource.Graphic2D.FontSizeDown; }
        }

        public string Plan_ToolTip
        {
            get { return Ressource.Graphic2D.DisplayOfGroundPlanOnOff; }
        }

        public string Section_ToolTip
        {
            get { return Ressource.Graphic2D.DisplayOfSectionOnOff; }
        }

        #endregion Captions

        #endregion Properties

        #region ICommandViewModel Implementation

        /// <summary>
        /// With no controller nothing can run; otherwise the controller alone decides.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            if (this.graphic2DController == null)
                return false;

            return this.graphic2DController.CanExecute(parameter);
        }

        public void Execute(object parameter)
        {
            if (this.graphic2DController != null)
            {
                this.graphic2DController.Execute(parameter);
            }
        }

        #endregion ICommandViewModel Implementation

        #region Helpers

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Tells command sources to query CanExecute again.
        /// </summary>
        protected void OnCanExecuteChanged()
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
