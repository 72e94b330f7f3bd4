using System.ComponentModel;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the status bar: the symbols of the units the values are shown in and the
    /// design code of the position.
    /// </summary>
    public class StatusPageViewModel : ViewModelBase
    {
        public string MainLinearUnit => MeasurementService?.MainLinearUnit?.Symbol;

        public string SecondLinearUnit => MeasurementService?.SlabLinearUnit?.Symbol;

        public string AsSurfaceUnit => MeasurementService?.AsSurfaceUnit?.Symbol;

        public string PointloadUnit => MeasurementService?.PointloadUnit?.Symbol;

        public string PointMomentUnit => MeasurementService?.PointmomentUnit?.Symbol;

        public string DesignCode => DesignCodeService?.Code?.ToString();

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel" || e.PropertyName == "Common.DesignCode")
                OnPropertyChanged(nameof(DesignCode));
        }
    }
}
