using System;
using System.Collections.Generic;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.Validation
{
    /// <summary>
    /// Base of the validation kernels: holds the messages of one position, keyed by their ID,
    /// checks the position when it is set and on each of its changes, and tells the service when
    /// the messages changed.
    /// </summary>
    internal abstract class AValidationKernelBase
    {
        private HDBPosition m_position;
        private IApplicationService m_serviceContainer;

        protected AValidationKernelBase(string name)
        {
            Name = name;
        }

        public event EventHandler MessageListChanged;

        public string Name { get; }

        public Dictionary<EValidationMessageID, IValidationMessage> Messages { get; } = new Dictionary<EValidationMessageID, IValidationMessage>();

        /// <summary>
        /// The allowed range of a value by its property name; no kernel declares any.
        /// </summary>
        public Dictionary<string, object> ValueRanges { get; } = new Dictionary<string, object>();

        public IApplicationService ServiceContainer
        {
            get => m_serviceContainer;
            set
            {
                m_serviceContainer = value;
                OnServiceContainerChanged(value);
            }
        }

        /// <summary>
        /// A new position is checked whole; its changes are checked as they come.
        /// </summary>
        public HDBPosition Position
        {
            get => m_position;
            set
            {
                if (m_position == value) return;
                if (m_position != null) m_position.PropertyChanged -= positionPropertyChanged;
                m_position = value;
                Clear();
                if (m_position != null)
                {
                    m_position.PropertyChanged += positionPropertyChanged;
                    setMessageValueRange();
                    invoke(getAllCheckings());
                }
                fireMessageListChanged();
            }
        }

        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (Position == null) return;
            invoke(getAllCheckings());
            fireMessageListChanged();
        }

        /// <summary>
        /// A change of the position can replace this kernel while the position is still telling it
        /// to its listeners; a kernel that has no position any more then ignores it.
        /// </summary>
        private void positionPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            if (Position == null) return;
            OnPropertyChanged(sender, args);
        }

        protected abstract void OnPropertyChanged(object sender, PropertyChangedEventArgs args);

        protected abstract IEnumerable<Action> getAllCheckings();

        protected abstract void setMessageValueRange();

        protected virtual void OnServiceContainerChanged(IApplicationService serviceContainer)
        {
        }

        protected void Add(EValidationType type, EValidationMessageID id, string propertyName, string depencyProperty, string text)
        {
            Messages[id] = new ValidationMessage(id, type, text, propertyName, depencyProperty);
        }

        protected void Remove(EValidationMessageID id)
        {
            Messages.Remove(id);
        }

        protected void Clear()
        {
            Messages.Clear();
        }

        protected void invoke(IEnumerable<Action> actions)
        {
            foreach (var action in actions)
            {
                action();
            }
        }

        protected void fireMessageListChanged()
        {
            MessageListChanged?.Invoke(this, EventArgs.Empty);
        }

        protected static Linear ConvertLinear(double mm)
        {
            return Linear.mm.Create(mm);
        }
    }
}
