using System;
using System.ComponentModel;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// One opening of the list, with its index in the position's list; passes on the opening's
    /// changes until it is disposed.
    /// </summary>
    public class OpeningViewModel : INotifyPropertyChanged, IDisposable
    {
        public OpeningViewModel(Opening opening, int index)
        {
            Opening = opening;
            Index = index;
            Opening.PropertyChanged += OnOpeningChanged;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Opening Opening { get; }

        public int Index { get; }

        public void Dispose()
        {
            Opening.PropertyChanged -= OnOpeningChanged;
        }

        private void OnOpeningChanged(object sender, PropertyChangedEventArgs e)
        {
            PropertyChanged?.Invoke(this, e);
        }
    }
}
