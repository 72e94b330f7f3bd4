namespace SOLRITO.ViewModel
{
    using System.ComponentModel;

    /// <summary>
    /// The view model of the status bar (StatusPage): the symbols of the units the values are
    /// shown in and the design code of the position, as the texts of the status bar's menus. A new
    /// unit (OnMeasurementUnitChanged) refreshes every text; a new position or design code the
    /// design code.
    /// </summary>
    public class StatusPageViewModel : ViewModelBase
    {
        public string MainLinearUnit
        {
            get { return MeasurementService?.MainLinearUnit?.Symbol; }
        }

        public string SecondLinearUnit
        {
            get { return MeasurementService?.SlabLinearUnit?.Symbol; }
        }

        public string AsSurfaceUnit
        {
            get { return MeasurementService?.AsSurfaceUnit?.Symbol; }
        }

        public string PointloadUnit
        {
            get { return MeasurementService?.PointloadUnit?.Symbol; }
        }

        public string PointMomentUnit
        {
            get { return MeasurementService?.PointmomentUnit?.Symbol; }
        }

        /// <summary>The text of the design code, as the design code menu shows it.</summary>
        public new string DesignCode
        {
            get { return DesignCodeService?.Code?.ToString(); }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel" || e.PropertyName == "Common.DesignCode")
                OnPropertyChanged("DesignCode");
        }
    }
}
