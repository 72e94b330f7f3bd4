/*
 * Wraps one value of type T and raises PropertyChanged for "Value" when that value is replaced.
 * When the held value itself reports changes, the wrapper relays them as "Value.<name>".
 * SetDefault restores the value from DefaultValue, which callers in the same assembly set
 * beforehand.
 */
using System;
using System.Linq.Expressions;

using System.ComponentModel;

using SOLRITO.Contracts;

namespace SOLRITO.Extended
{
    public class Option<T> : IOption<T>
    {
        T m_value;

        #region INotifyPropertyChanged members
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region IOption<T> members
        object IOption.Value { get => Value; }
        T IOption<T>.Value { get => Value; }

        /// <summary>
        /// Gets an sets value.
        /// </summary>
        public T Value
        {
            get => m_value;
            set
            {
                // object.Equals treats two nulls as equal, so assigning null over null fires
                // nothing and touches no subscriptions.
                if (!object.Equals(value, this.Value)) {
                    // Unsubscribing from the outgoing value before storing the new one keeps the
                    // old object from forwarding its changes through this option.
                    var notifyChange = m_value as INotifyPropertyChanged;
                    if (notifyChange != null) notifyChange.PropertyChanged -= OnValuePropertyChanged;
                    notifyChange = value as INotifyPropertyChanged;

                    m_value = value;

                    if (notifyChange != null) notifyChange.PropertyChanged += OnValuePropertyChanged;

                    firePropertyChangedEvent("Value");
                }
            }
        }

        /// <summary>
        /// Gets or sets a default value for this option.
        /// </summary>
        internal T DefaultValue { get; set; }

        /// <summary>
        /// Sets the options value to its default value.
        /// </summary>
        public void SetDefault()
        {
            // Cloning gives the option its own instance, so editing Value afterwards, such as
            // changing a pair's X, leaves DefaultValue unchanged for the next reset.
            if (DefaultValue is ICloneable<T>) {
                this.Value = ((ICloneable<T>)DefaultValue).Clone();
            } else {
                this.Value = DefaultValue;
            }
        }
        #endregion

        #region Function member
        private void firePropertyChangedEvent(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        private void OnValuePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            firePropertyChangedEvent(string.Format("Value.{0}", e.PropertyName));
        }
        #endregion
    }
}
