using System.ComponentModel;

namespace ASFrame.WPF.Controls
{
    /// <summary>
    /// Base of view models: raises PropertyChanged for derived classes.
    /// </summary>
    public abstract class AbstractViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// For cached event arguments; an empty name tells listeners that every property changed.
        /// </summary>
        protected void firePropertyChangedEvent(PropertyChangedEventArgs args)
        {
            PropertyChanged?.Invoke(this, args);
        }
    }
}
