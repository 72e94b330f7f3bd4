namespace SOLRITO.ViewModel
{
    using System;
    using System.ComponentModel;
    using System.Windows;
    using ASFrame.Extensions;
    using ASFrame.Formula;
    using SOLRITO.Contracts;
    using SOLRITO.Contracts.EnumDictionary;
    using SOLRITO.Project;
    using SellaVia.Common;
    using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;

    /// <summary>
    /// Base of the view models of the input panels, the menu and the info area: they show and
    /// change the position that the view controller holds. Attached to the view controller, a
    /// view model hears the position's changes in ModelPropertyChanged; attached to the
    /// measurement service, a new unit reaches OnMeasurementUnitChanged; attached to the validation
    /// service, a focused input field reaches OnFocusChanged.
    /// </summary>
    public abstract class ViewModelBase : INotifyPropertyChanged, IView, IVarNameServiceListener
    {
        /// <summary>No page: a frame bound to it shows nothing.</summary>
        public static readonly Uri EMPTY_PAGE = null;

        private bool m_isAttached;
        private readonly FocusListener m_focusListener;

        protected ViewModelBase()
            : this(true, true, true, true)
        {
        }

        protected ViewModelBase(bool viewControllerAttache, bool varNameServiceAttache, bool validationServiceAttache, bool measurementServiceAttache)
        {
            IsViewControllerAttached = viewControllerAttache;
            IsVarNameServiceAttached = varNameServiceAttache;
            IsValidationServiceAttached = validationServiceAttache;
            IsMeasurementServiceAttached = measurementServiceAttache;
            m_focusListener = new FocusListener(this);
            ViewController = getService<IViewController>();
            VarNameService = getService<IVarNameService>();
            ValidationService = getService<IValidationService>();
            MeasurementService = getService<IMeasurementService>();
            DesignCodeService = getService<IDesignCodeService>();
            attach();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>Raised by OnUpdate: the view shows every value anew.</summary>
        public event EventHandler Update;

        public IViewController ViewController { get; }

        public IVarNameService VarNameService { get; }

        public IValidationService ValidationService { get; }

        public IMeasurementService MeasurementService { get; }

        public IDesignCodeService DesignCodeService { get; }

        /// <summary>The focus commands of the panel's input fields.</summary>
        public FocusProvider FocusProvider { get; protected set; }

        /// <summary>The position the view controller holds.</summary>
        public HDBPosition Position
        {
            get { return ViewController?.Model as HDBPosition; }
        }

        /// <summary>The design code that the design code service has set.</summary>
        public DesignCode DesignCode
        {
            get { return DesignCodeService?.Code as DesignCode; }
        }

        public bool IsViewControllerAttached { get; set; }

        public bool IsVarNameServiceAttached { get; set; }

        public bool IsValidationServiceAttached { get; set; }

        public bool IsMeasurementServiceAttached { get; set; }

        /// <summary>The program runs for a structural-analysis program (MB) that sets the input.</summary>
        public bool IsMBControled
        {
            get { return HdbData.StartProgramMode == ProgramMode.MB || HdbData.StartProgramMode == ProgramMode.MBenf; }
        }

        /// <summary>The position comes from Allplan and goes back there.</summary>
        public bool IsAllPlanControled
        {
            get { return (getService<IDataElementService>()?.Root as HdbData)?.ProgramMode == ProgramMode.allplan; }
        }

        public bool IsDesignMode
        {
            get { return (bool)DependencyPropertyDescriptor.FromProperty(DesignerProperties.IsInDesignModeProperty, typeof(FrameworkElement)).Metadata.DefaultValue; }
        }

        /// <summary>Subscribes to the services that the flags name; a second call adds nothing.</summary>
        public void attach()
        {
            if (m_isAttached)
                return;
            m_isAttached = true;
            if (IsViewControllerAttached)
                ViewController?.Attach(this);
            if (IsVarNameServiceAttached)
                VarNameService?.Attach(this);
            if (IsValidationServiceAttached)
                ValidationService?.Attach(m_focusListener);
            if (IsMeasurementServiceAttached && MeasurementService != null)
                MeasurementService.PropertyChanged += OnMeasurementServicePropertyChanged;
        }

        /// <summary>Stops the subscriptions of attach.</summary>
        public void detach()
        {
            if (!m_isAttached)
                return;
            m_isAttached = false;
            ViewController?.Detach(this);
            VarNameService?.Detach(this);
            ValidationService?.Detach(m_focusListener);
            if (MeasurementService != null)
                MeasurementService.PropertyChanged -= OnMeasurementServicePropertyChanged;
        }

        /// <summary>A change of the position (its property path) or "IModel" for a new position.</summary>
        public virtual void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
        }

        /// <summary>The texts follow a new UI language.</summary>
        public virtual void RefreshLanguage()
        {
            OnPropertyChanged(string.Empty);
        }

        public virtual void OnVarNameChanged(ref object sender, string propertyName)
        {
            OnUpdate();
        }

        /// <summary>An input field of the position (its property path) got the focus.</summary>
        public virtual void OnFocusChanged(ref object sender, string propertyName)
        {
        }

        protected virtual void OnMeasurementUnitChanged(string propertyName)
        {
            OnPropertyChanged(string.Empty);
        }

        protected virtual void OnUpdate()
        {
            Update?.Invoke(this, EventArgs.Empty);
        }

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected T getService<T>()
        {
            return ApplicationServices.GetInstance().GetService<T>();
        }

        /// <summary>
        /// The variable name of a property path (e.g. "StaticLoad.Mx") as an operand of a formula;
        /// an unknown path gives the path with the index "not found".
        /// </summary>
        protected IOperand CreateVarName(string propertyName)
        {
            if (VarNameService == null)
                return new VarnameOperand { Name = "VarNameService", Index = "is null" };
            IVarNameWrapper varName = VarNameService[propertyName];
            if (varName == null)
                return new VarnameOperand { Name = propertyName, Index = "not found" };
            return new VarnameOperand { Name = varName.Name, Index = varName.Index };
        }

        /// <summary>
        /// The value rounded to decimalPlaces, without trailing zeros beyond minDecimalPlaces.
        /// </summary>
        protected string GiveRelevantDecimalPlaces(double value, int decimalPlaces = 2, int minDecimalPlaces = 0)
        {
            string format = "0";
            if (decimalPlaces > 0)
                format += "." + new string('0', minDecimalPlaces) + new string('#', Math.Max(0, decimalPlaces - minDecimalPlaces));
            return value.ToString(format);
        }

        /// <summary>Whether index points into a list of count entries (a combo box passes -1 while it rebuilds).</summary>
        protected static bool isValidIndex(int index, int count)
        {
            return index >= 0 && index < count;
        }

        private void OnMeasurementServicePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnMeasurementUnitChanged(e.PropertyName);
        }

        /// <summary>Passes the validation service's focus changes to OnFocusChanged.</summary>
        private sealed class FocusListener : IValidationServiceFocusListener
        {
            private readonly ViewModelBase m_owner;

            public FocusListener(ViewModelBase owner)
            {
                m_owner = owner;
            }

            public void OnFocusChanged(ref object sender, string propertyName)
            {
                m_owner.OnFocusChanged(ref sender, propertyName);
            }
        }
    }
}
