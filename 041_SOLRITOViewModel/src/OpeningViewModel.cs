using System;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// One opening of the list, with its index in the position's list; passes on the opening's
    /// changes until it is disposed. Its size (dx, dy) and centre (xs, ys) are shown in the main
    /// length unit, as the list's header says.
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

        public string dx
        {
            get { return Opening.get_dx(Unit).ToString(); }
            set { double tmp; if (double.TryParse(value, out tmp)) Opening.set_dx(Unit, tmp); }
        }

        public string dy
        {
            get { return Opening.get_dy(Unit).ToString(); }
            set { double tmp; if (double.TryParse(value, out tmp)) Opening.set_dy(Unit, tmp); }
        }

        public string xs
        {
            get { return Opening.get_xs(Unit).ToString(); }
            set { double tmp; if (double.TryParse(value, out tmp)) Opening.set_xs(Unit, tmp); }
        }

        public string ys
        {
            get { return Opening.get_ys(Unit).ToString(); }
            set { double tmp; if (double.TryParse(value, out tmp)) Opening.set_ys(Unit, tmp); }
        }

        private static MeasurementUnit<Linear> Unit
        {
            get { return ApplicationServices.getSingletonService<IMeasurementService>().MainLinearUnit; }
        }

        public void Dispose()
        {
            Opening.PropertyChanged -= OnOpeningChanged;
        }

        /// <summary>The opening raises "Opening.dx": the row's field is passed on under its own name.</summary>
        private void OnOpeningChanged(object sender, PropertyChangedEventArgs e)
        {
            PropertyChanged?.Invoke(this, e);
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(e.PropertyName.Substring(e.PropertyName.IndexOf('.') + 1)));
        }
    }
}
