/*
 * Keeps validation kernels keyed by design code, picks the one that fits the current position, and
 * republishes that kernel's messages to attached listeners. Setup starts when the application
 * service finishes loading. Setting ServiceContainer pulls in the view controller and the design
 * code service, and the design code service's change handler builds the kernels. A position then
 * selects either the plain kernel or the "HDBS" one. Every property assignment passes through the
 * OnPropertyChanged override, so one assignment can cascade, for example Position to ActiveKernel
 * to kernel hookup. Kernel or provider changes rebuild Messages as a sorted union, and each new
 * Messages value notifies the message listeners.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Validation.Default;
using SOLRITO.Validation.EC2HDBS;
using SOLRITO.Validation.ETAAHDBS;
using SOLRITO.Validation.SIA262HDBS;
using SOLRITO.Validation.SIA2622013;
using SellaVia.Common;
using SellaVia.Data;
using SellaVia.Log;
using IDesignCodeService = SOLRITO.Contracts.IDesignCodeService;

namespace SOLRITO.Validation
{
    [Service]
    internal class ValidationService : AHDBObject, IValidationService
    {
        #region Fields
        /// <summary>
        /// Backing field for MessagesProvider. Set it only through that property, so that the
        /// Changed subscription moves along with the value.
        /// </summary>
        private IValidationMessagesProvider m_messagesProvider;
        #endregion

        #region Constructos

        /// <summary>
        /// Nothing is set up here. The service stays inert, with no container, kernels or position,
        /// until OnApplicationServiceLoadFinished assigns ServiceContainer.
        /// </summary>
        public ValidationService()
        {
        }

        #endregion
        
        #region Properteis

        /// <summary>
        /// The runtime type's full name, so a subclass reports its own name.
        /// </summary>
        public string Name => GetType().FullName;

        /// <summary>
        /// Stored as a dependency property. Assigning a new list raises the MessageListProperty
        /// change, which notifies message listeners. Callers therefore replace the list rather than
        /// mutate it.
        /// </summary>
        public IEnumerable<IValidationMessage> Messages
        {
            [DebuggerStepThrough]
            get => GetValue<IEnumerable<IValidationMessage>>(this, MessageListProperty);
            [DebuggerStepThrough]
            set => SetValue(this, MessageListProperty, value);
        }

        /// <summary>
        /// Toggling notifies message listeners even though Messages itself is unchanged. Setting
        /// the current value again does nothing.
        /// </summary>
        public bool Enabled
        {
            get => enabled;
            set
            {
                if (enabled != value)
                {
                    enabled = value;
                    fireMessageListChanged();
                }
            }
        }

        /// <summary>
        /// True when Messages is null, empty, or holds no Error entry. Null entries are skipped, so
        /// a list of only nulls and warnings counts as success.
        /// </summary>
        public bool IsSuccess
        {
            get
            {
                if (Messages != null)
                {
                    foreach (var m in Messages)
                    {
                        if ((m != null) && (m.Type == EValidationType.Error))
                            return false;
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// Mirrors IsSuccess: true as soon as one non-null Warning entry is found. A null or empty
        /// list gives false.
        /// </summary>
        public bool HasWarnings
        {
            get
            {
                if (Messages != null)
                {
                    foreach (var m in Messages)
                    {
                        if ((m != null) && (m.Type == EValidationType.Warning))
                            return true;
                    }

                }
                return false;
            }
        }

        /// <summary>
        /// The provider is also enumerated as messages by OnMessageListChanged. Swapping it unhooks
        /// Changed from the old provider before hooking the new one, so a replaced provider can no
        /// longer trigger rebuilds.
        /// </summary>
        protected IValidationMessagesProvider MessagesProvider
        {
            get => m_messagesProvider;

            set
            {
                if (m_messagesProvider != value)
                {
                    if (m_messagesProvider != null)
                        m_messagesProvider.Changed -= OnMessageListChanged;
                    m_messagesProvider = value;
                    if (m_messagesProvider != null)
                        m_messagesProvider.Changed += OnMessageListChanged;
                }
            }
        }

        /// <summary>
        /// Changing the position detaches the current kernel and selects a new one in
        /// OnPropertyChanged.
        /// </summary>
        public HDBPosition Position
        {
            [DebuggerStepThrough]
            get => GetValue<HDBPosition>(this, PositionProperty);
            [DebuggerStepThrough]
            set => SetValue(this, PositionProperty, value);
        }

        public IViewController ViewController
        {
            [DebuggerStepThrough]
            get => GetValue<IViewController>(this, ViewControllerProperty);
            [DebuggerStepThrough]
            set => SetValue(this, ViewControllerProperty, value);
        }

        public IApplicationService ServiceContainer
        {
            [DebuggerStepThrough]
            get => GetValue<IApplicationService>(this, ServiceContainerProperty);
            [DebuggerStepThrough]
            set => SetValue(this, ServiceContainerProperty, value);
        }
        
        public IDesignCodeService DesignCodeService
        {
            [DebuggerStepThrough]
            get => GetValue<IDesignCodeService>(this, DesignCodeServiceProperty);
            [DebuggerStepThrough]
            set => SetValue(this, DesignCodeServiceProperty, value);
        }

        /// <summary>
        /// Null until the design code service is first set, so addKernels returns early before
        /// then. Keys are a design code ID, or that ID followed by "HDBS".
        /// </summary>
        public Dictionary<string, AValidationKernelBase> Kernels
        {
            [DebuggerStepThrough]
            get => GetValue<Dictionary<string, AValidationKernelBase>>(this, KernelsProperty);
            [DebuggerStepThrough]
            set => SetValue(this, KernelsProperty, value);
        }

        /// <summary>
        /// Assigning a kernel moves the MessageListChanged subscription, ServiceContainer and
        /// Position from the old kernel to the new one.
        /// </summary>
        public AValidationKernelBase ActiveKernel
        {
            [DebuggerStepThrough]
            get => GetValue<AValidationKernelBase>(this, ActiveKernelProperty);
            [DebuggerStepThrough]
            set => SetValue(this, ActiveKernelProperty, value);
        }
        #endregion
        #region Overrides of ConcreteDependencyObject

        /// <summary>
        /// The order matters. Clearing ViewController detaches from the controller. Clearing
        /// DesignCodeService nulls ActiveKernel and empties Kernels. Nulling ServiceContainer first
        /// triggers nothing, because that branch ignores a null value.
        /// </summary>
        public void Dispose()
        {
            ServiceContainer = null;
            ViewController = null;
            DesignCodeService = null;
            Position = null;
        }

        /// <summary>
        /// Reacts to model notifications by property name. Names not handled here are ignored.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                {
                    // A model that is not an HDBPosition becomes null here, so Position is cleared
                    // and the kernel is detached.
                    var position = ViewController.Model as HDBPosition;
                    if (Position != position)
                    {
                        // Goes through the PositionProperty branch, which reselects the kernel. If
                        // the position is unchanged, the event is forwarded to the active kernel
                        // instead.
                        Position = position;
                    }
                    else if (ActiveKernel != null)
                    {
                        ActiveKernel.ModelPropertyChanged(sender, e);
                    }
                }
                    break;
                case "Common.DesignCode":
                case "IsHDBS":
                {
                    // HDBS positions look only for the "<code>HDBS" kernel; other positions use
                    // the kernel keyed by the bare design code. If an HDBS key is missing, the
                    // current kernel is kept.
                    if (Position != null)
                        addKernels(Position.Common.DesignCode);
                    if (Position != null && Position.IsHDBS)
                    {
                        if (Kernels != null && Position != null &&
                            Kernels.ContainsKey(Position.Common.DesignCode + "HDBS"))
                        {
                            ActiveKernel = Kernels[Position.Common.DesignCode + "HDBS"];
                        }
                    }
                    else if (Kernels != null && Position != null && Kernels.ContainsKey(Position.Common.DesignCode))
                    {
                        ActiveKernel = Kernels[Position.Common.DesignCode];
                    }
                }
                    break;
            }
        }

        #endregion

        #region IService Implementation

        /// <summary>
        /// Entry point of the wiring. Assigning ServiceContainer triggers the cascade that fetches
        /// the view controller and the design code service and builds the kernels.
        /// </summary>
        void SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            ServiceContainer = sender;
            // The dependency service is cast directly, so it must implement
            // IValidationMessagesProvider or an InvalidCastException is thrown.
            MessagesProvider = (IValidationMessagesProvider)sender.GetService<IDependencyService>();

            // When calculations are cleared, each tracked external message is removed from the
            // current list. The tracking list itself is left as it is.
            sender.GetService<ICalculationService>().Cleared += (e, s) =>
            {
                if (m_externalMessageList.Count > 0)
                {
                    var message = new List<IValidationMessage>(Messages);
                    foreach (IValidationMessage m in m_externalMessageList)
                    {
                        message.Remove(m);
                    }

                    Messages = message;
                }
            };
        }

        #endregion

        #region IValidationService Implementation

        /// <summary>
        /// Runs the "Common.DesignCode" path of ModelPropertyChanged, which reselects the kernel
        /// for the position's design code, the HDBS kernel for an HDBS position.
        /// </summary>
        public void refresh()
        {
            // A "Common.DesignCode" event takes the same path as a design code change. For
            // example, an HDBS position with code "EC2" reselects the "EC2HDBS" kernel.
            ModelPropertyChanged(this, new PropertyChangedEventArgs("Common.DesignCode"));
        }

        /// <summary>
        /// Appends to both the tracking list and a copy of Messages. Assigning the copy raises the
        /// change notification.
        /// </summary>
        public void AddExternalMessage(IValidationMessage validationMessage)
        {
            try
            {
                m_externalMessageList.Add(validationMessage);
                // new List copies Messages, so a null Messages throws ArgumentNullException here.
                // The catch below then logs it as critical.
                var message = new List<IValidationMessage>(Messages) { validationMessage };
                Messages = message;
            }
            catch (Exception ex)
            {
                // Failures are logged with the XML of the current position taken from the data
                // element root. They are not rethrown.
                var service = ServiceContainer.GetService<IDataElementService>();
                var root = service.Root;

                LogWriter.Write(ELogType.Critical, ex, root.GetDataXML(Position));
            }
        }

        /// <summary>
        /// List.Remove drops only the first equal entry and quietly does nothing if the message is
        /// absent. A new list is still assigned, so listeners are notified either way.
        /// </summary>
        public void RemoveExternalMessage(IValidationMessage validationMessage)
        {
            m_externalMessageList.Remove(validationMessage);
            var message = new List<IValidationMessage>(Messages);
            message.Remove(validationMessage);
            Messages = message;
        }

        #endregion

        #region IAttachableService<IValidationServiceFocusListener> Implementation

        /// <summary>
        /// The handler list prevents double subscription. Attaching the same client twice leaves
        /// one handler, and null is ignored.
        /// </summary>
        public void Attach(IValidationServiceFocusListener client)
        {
            if ((client != null) && (!m_focusHandlerList.Contains(client)))
            {
                m_focusChanged += client.OnFocusChanged;
                m_focusHandlerList.Add(client);
            }
        }

        /// <summary>
        /// Only a client attached earlier is unsubscribed. Unknown or null clients are ignored.
        /// </summary>
        public void Detach(IValidationServiceFocusListener client)
        {
            if ((client != null) && (m_focusHandlerList.Contains(client)))
            {
                m_focusChanged -= client.OnFocusChanged;
                m_focusHandlerList.Remove(client);
            }
        }

        #endregion

        #region IAttachableService<IValidationServiceMessageListener> Implementation

        /// <summary>
        /// Same duplicate guard as the focus listeners, applied to message listeners.
        /// </summary>
        public void Attach(IValidationServiceMessageListener client)
        {
            if ((client != null) && (!m_messageListHandlerList.Contains(client)))
            {
                m_messageListChanged += client.OnMessageChanged;
                m_messageListHandlerList.Add(client);
            }
        }

        public void Detach(IValidationServiceMessageListener client)
        {
            if ((client != null) && (m_messageListHandlerList.Contains(client)))
            {
                m_messageListChanged -= client.OnMessageChanged;
                m_messageListHandlerList.Remove(client);
            }
        }

        #endregion

        #region IValidationServiceFocusListener Implementation
        
        /// <summary>
        /// Relays focus changes to every attached focus listener, with this service as the sender.
        /// </summary>
        public void OnFocusChanged(ref object sender, string propertyName)
        {
            fireFocusChanged(propertyName);
        }
        
        #endregion





        #region Overrides of DependencyObject

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            try
            {
                // WPF calls this after the new value is stored, so the property getters already
                // return the new value.
                if (args.Property == ServiceContainerProperty)
                {
                    var serviceContainer = (IApplicationService)args.NewValue;
                    if (serviceContainer != null)
                    {
                        // Setting ViewController and DesignCodeService re-enters this method. This
                        // builds the kernels, and since ServiceContainer is already set, each new
                        // kernel receives the container.
                        ViewController = serviceContainer.GetService<IViewController>();
                        DesignCodeService = serviceContainer.GetService<IDesignCodeService>();

                        if (ActiveKernel != null)
                        {
                            ActiveKernel.ServiceContainer = ServiceContainer;
                        }
                    }
                }
                else if (args.Property == ViewControllerProperty)
                {
                    // Detaching from the old controller before attaching to the new one means
                    // model notifications come only from the current controller.
                    if (args.OldValue != null)
                    {
                        ((IViewController)args.OldValue).Detach(this);
                    }
                    if (args.NewValue != null)
                    {
                        ((IViewController)args.NewValue).Attach(this);
                    }
                }
                else if (args.Property == DesignCodeServiceProperty)
                {
                    // Replacing the design code service discards every kernel. The dictionary
                    // instance is reused and only cleared.
                    if (args.OldValue != null)
                    {
                        if (ActiveKernel != null)
                        {
                            ActiveKernel.Position = null;
                        }
                        ActiveKernel = null;
                        if (Kernels != null)
                        {
                            Kernels.Clear();
                        }
                    }
                    if (args.NewValue != null)
                    {
                        if (Kernels == null)
                        {
                            Kernels = new Dictionary<string, AValidationKernelBase>();
                        }
                        var newService = (IDesignCodeService)args.NewValue;
                        foreach (var id in newService.AvailableCodes)
                        {
                            addKernels(id.ID);
                        }

                        if (Position != null)
                        {
                            addKernels(Position.Common.DesignCode);
                            // The key is the code, plus "HDBS" for HDBS positions. For example,
                            // "SIA 262" with IsHDBS gives "SIA 262HDBS". A missing key leaves
                            // ActiveKernel null.
                            if (Kernels.ContainsKey(Position.Common.DesignCode + (Position.IsHDBS ? "HDBS" : "")))
                                ActiveKernel = Kernels[Position.Common.DesignCode + (Position.IsHDBS ? "HDBS" : "")];
                        }
                    }
                }
                else if (args.Property == PositionProperty)
                {
                    // Clearing ActiveKernel runs the ActiveKernelProperty branch, which unhooks
                    // the old kernel and nulls its container and position.
                    if (args.OldValue != null)
                    {
                        ActiveKernel = null;
                    }

                    if (args.NewValue != null)
                    {
                        var newPosition = (HDBPosition)args.NewValue;
                        addKernels(newPosition.Common.DesignCode);
                        // Assigning the kernel that is already active raises no change. In that
                        // case only its ServiceContainer is refreshed.
                        if (newPosition.IsHDBS)
                        {
                            if (Kernels != null && Position != null && Kernels.ContainsKey(Position.Common.DesignCode + "HDBS"))
                            {
                                if (ActiveKernel != Kernels[Position.Common.DesignCode + "HDBS"])
                                {
                                    ActiveKernel = Kernels[Position.Common.DesignCode + "HDBS"];
                                }
                                else
                                {
                                    ActiveKernel.ServiceContainer = ServiceContainer;
                                }
                            }
                        }
                        else if (Kernels != null && newPosition != null && Kernels.ContainsKey(newPosition.Common.DesignCode))
                        {
                            if (ActiveKernel != Kernels[Position.Common.DesignCode])
                            {
                                ActiveKernel = Kernels[Position.Common.DesignCode];
                            }
                            else
                            {
                                ActiveKernel.ServiceContainer = ServiceContainer;
                            }
                        }
                    }
                }
                else if (args.Property == ActiveKernelProperty)
                {
                    // The old kernel loses its subscription, container and position, so it stops
                    // feeding messages to this service.
                    if (args.OldValue != null)
                    {
                        var kernel = (AValidationKernelBase)args.OldValue;
                        kernel.MessageListChanged -= OnMessageListChanged;
                        kernel.ServiceContainer = null;
                        kernel.Position = null;
                    }
                    if (args.NewValue != null)
                    {
                        var kernel = (AValidationKernelBase)args.NewValue;
                        kernel.MessageListChanged += OnMessageListChanged;
                        kernel.ServiceContainer = ServiceContainer;
                        // The new kernel receives the current position. A null Position leaves it
                        // with no position to validate.
                        kernel.Position = Position;
                    }
                }
                else if (args.Property == MessageListProperty)
                {
                    // Every new Messages value reaches the message listeners through this branch.
                    fireMessageListChanged();
                }
            }
            catch (Exception ex)
            {
                var service = ServiceContainer.GetService<IDataElementService>();
                var root = service.Root;
                LogWriter.Write(ELogType.Critical, ex, root.GetDataXML(Position));
            }
        }

        #endregion


        /// <summary>
        /// Handles only "Common.DesignCode" and selects the plain kernel by code, without the
        /// "HDBS" lookup used elsewhere.
        /// </summary>
        protected void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            try
            {
                if (string.Equals(args.PropertyName, "Common.DesignCode"))
                {
                    if (Kernels != null && Position != null &&
                        Kernels.ContainsKey(Position.Common.DesignCode))
                    {
                        ActiveKernel = Kernels[Position.Common.DesignCode];
                    }
                }
            }
            catch (Exception ex)
            {
                var service = ServiceContainer.GetService<IDataElementService>();
                var root = service.Root;
                LogWriter.Write(ELogType.Critical, ex, root.GetDataXML(Position));
            }
        }

        /// <summary>
        /// Rebuilds Messages from the active kernel's message values, joined with the provider's
        /// messages when a provider exists. Union drops duplicates by default equality. With no
        /// active kernel, Messages is left unchanged.
        /// </summary>
        private void OnMessageListChanged(object sender, EventArgs e)
        {
            if (ActiveKernel != null)
            {
                List<IValidationMessage> list;
                if (MessagesProvider != null)
                    list = new List<IValidationMessage>(ActiveKernel.Messages.Values.Union<IValidationMessage>(MessagesProvider));
                else
                    list = new List<IValidationMessage>(ActiveKernel.Messages.Values);
                // List.Sort uses the default comparer, so the message type must be comparable or
                // Sort throws InvalidOperationException.
                list.Sort();
                Messages = list;
            }
        }

        /// <summary>
        /// Raised with EventArgs.Empty. Nothing happens when no listener is attached.
        /// </summary>
        private void fireMessageListChanged()
        {
            if (m_messageListChanged != null)
                m_messageListChanged(this, EventArgs.Empty);
        }

        private void fireFocusChanged(string propertyName)
        {
            // The sender is passed by ref. A listener that reassigns it changes what later
            // listeners in the chain see, and the result is discarded here.
            object sender = this;
            if (m_focusChanged != null)
                m_focusChanged(ref sender, propertyName);
        }


        public delegate void FocusChangedDelegate(ref object obj, string propertyName);
        public delegate void MessageListChangedDelegate(object obj, EventArgs args);
        private event MessageListChangedDelegate m_messageListChanged;
        /// <summary>
        /// Records attached message listeners so that Attach and Detach can check membership before
        /// changing the event.
        /// </summary>
        private List<IValidationServiceMessageListener> m_messageListHandlerList = new List<IValidationServiceMessageListener>();
        private bool enabled = true;

        private event FocusChangedDelegate m_focusChanged;
        private List<IValidationServiceFocusListener> m_focusHandlerList = new List<IValidationServiceFocusListener>();

        /// <summary>
        /// Tracks messages added through AddExternalMessage so they can be removed from Messages
        /// when calculations are cleared.
        /// </summary>
        private IList<IValidationMessage> m_externalMessageList = new List<IValidationMessage>();


        /// <summary>
        /// The available codes get their kernels when the design code service is set; a code the
        /// service does not offer (SWE, SIA 262, EC2, DIN 1045-1 of a position opened, imported or
        /// handed over) gets them when a position first carries it.
        /// </summary>
        private void addKernels(string id)
        {
            // The early return also prevents Dictionary.Add from throwing on a duplicate key. Only
            // the plain ID is checked because its HDBS entry is always added in the same call.
            if (Kernels == null || id == null || Kernels.ContainsKey(id))
                return;
            // Each code gets a plain kernel under its own ID; codes listed in createKernel get a
            // specific engine, any other code gets the default one.
            Kernels.Add(id, createKernel(id));
            // Examples: "SIA 262" gets "SIA 262HDBS" with the SIA262HDBS engine. "ETAA" gets
            // "ETAAHDBS" because equality is tested before Contains("ETA"). "ETAD" gets "ETADHDBS"
            // with the EC2HDBS engine. "SIA 262 03" gets no HDBS entry.
            if (id.Equals("SIA 262") || id.Equals("SIA 262:2013"))
            {
                Kernels.Add(id + "HDBS", new SIA262HDBS.ValidationKernel(ServiceContainer));
            }
            else if (id.Contains("EC2"))
            {
                Kernels.Add(id + "HDBS", new EC2HDBS.ValidationKernel(ServiceContainer));
            }
            else if (id.Equals("ETAA"))
            {
                Kernels.Add(id + "HDBS", new ETAAHDBS.ValidationKernel(ServiceContainer));
            }
            else if (id.Contains("ETA"))
            {
                Kernels.Add(id + "HDBS", new EC2HDBS.ValidationKernel(ServiceContainer));
            }
        }

        /// <summary>
        /// Examples: "SIA 262 03" maps to the SIA262 engine, "ETANOR" to the ETA engine, and "EC2"
        /// falls to the default engine. Each engine is built with the current ServiceContainer.
        /// </summary>
        private AValidationKernelBase createKernel(string designCode)
        {
            switch (designCode)
            {
                case "SIA 262":
                case "SIA 262 03":
                    return new SIA262.ValidationKernel(ServiceContainer);
                case "SIA 262:2013":
                case "SIA 262:2013 03":
                    return new SIA2622013.ValidationKernel(ServiceContainer);
                case "ETA":
                case "ETAD":
                case "ETAA":
                case "ETANOR":
                case "ETASWE":
                case "ETAFR":
                case "ETAIT":
                case "ETANL":
                case "ETAPL":
                case "ETAES":
                    return new ETA.ValidationKernel(ServiceContainer);
                default:
                    return new Default.ValidationKernel(ServiceContainer);
            }
        }


        /// <summary>
        /// OnPropertyChanged compares its args against each of these fields to choose a branch.
        /// Kernels has no branch there, so replacing the dictionary triggers nothing.
        /// </summary>
        public static readonly DependencyProperty ServiceContainerProperty = Register<IApplicationService, ValidationService>(nameof(ServiceContainer), null, OnPropertyChanged);
        public static readonly DependencyProperty ViewControllerProperty = Register<IViewController, ValidationService>(nameof(ViewController), null, OnPropertyChanged);
        public static readonly DependencyProperty DesignCodeServiceProperty = Register<IDesignCodeService, ValidationService>(nameof(DesignCodeService), null, OnPropertyChanged);
        public static readonly DependencyProperty PositionProperty = Register<HDBPosition, ValidationService>(nameof(Position), null, OnPropertyChanged);
        public static readonly DependencyProperty KernelsProperty = Register<Dictionary<string, AValidationKernelBase>, ValidationService>(nameof(Kernels), null, OnPropertyChanged);
        public static readonly DependencyProperty ActiveKernelProperty = Register<AValidationKernelBase, ValidationService>(nameof(ActiveKernel), null, OnPropertyChanged);
        public static readonly DependencyProperty MessageListProperty = Register<IEnumerable<IValidationMessage>, ValidationService>(nameof(Messages), null, OnPropertyChanged);
    }
}
