/*
 * Holds the current linear measurement unit and notifies listeners through PropertyChanged, naming
 * "LinearUnit", whenever a new value is assigned. An assignment that compares equal to the stored
 * unit is ignored and raises no event.
 */
using System.ComponentModel;
using SellaVia.Measurement;

namespace SOLRITO.AllPlan.UI
{
    class MeasurementUnitControler:INotifyPropertyChanged
    {
        MeasurementUnit<Linear> m_linearUnit;
        #region INotifyPropertyChanged 成员

        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        public MeasurementUnitControler()
        {
        }

        public SellaVia.Measurement.MeasurementUnit<Linear> LinearUnit
        {
            get
            {
                return this.m_linearUnit;
            }
            set
            {
                // The getter only returns m_linearUnit, so this compares against the stored value.
                // Re-assigning the same unit therefore fires nothing, and bindings are not
                // refreshed needlessly.
                if(value != this.LinearUnit)
                {
                    this.m_linearUnit = value;
                    firePropertyChangedEvent("LinearUnit");
                }
            }
        }

        private void firePropertyChangedEvent(string propertyName)
        {
            // With no subscribers the handler is null, and the change is simply stored without
            // raising anything.
            if (PropertyChanged != null) 
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
