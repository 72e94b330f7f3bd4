using System;
using System.ComponentModel;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static loads input page (StaticLoadsInputPage): VEd, the moments,
    /// the load increase and sigma0 in the units of the measurement service, and the page of the
    /// static calculation options.
    /// </summary>
    public class StaticLoadsViewModel : ViewModelBase
    {
        private const string CALCOPTION_PAGE = "pack://application:,,,/HDB.Windows;component/staticcalcoptions.xaml";

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                case "Slab.SlabType":
                    OnUpdate();
                    break;
                case "StaticLoad.VEd": OnPropertyChanged(nameof(VEd_Value)); break;
                case "StaticLoad.Mx": OnPropertyChanged(nameof(Mx_Value)); break;
                case "StaticLoad.My": OnPropertyChanged(nameof(My_Value)); break;
                case "StaticLoad.LoadIncreasePercent": OnPropertyChanged(nameof(LoadIncreasePercent_Value)); break;
                case "StaticLoad.Sigma0":
                    OnPropertyChanged(nameof(LiveLoad_Value));
                    OnPropertyChanged(nameof(Sigma0_Value));
                    break;
            }
        }

        /// <summary>Gets or sets the punching shear force; text that does not parse is ignored.</summary>
        public string VEd_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_VEd(MeasurementService.PointloadUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    Position.Loads.StaticLoad.set_VEd(MeasurementService.PointloadUnit, tmp);
                }
            }
        }

        public string Mx_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_Mx(MeasurementService.PointmomentUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    Position.Loads.StaticLoad.IsMoment = true;
                    Position.Loads.StaticLoad.set_Mx(MeasurementService.PointmomentUnit, tmp);
                }
            }
        }

        public string My_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_M_Y(MeasurementService.PointmomentUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    Position.Loads.StaticLoad.IsMoment = true;
                    Position.Loads.StaticLoad.set_M_Y(MeasurementService.PointmomentUnit, tmp);
                }
            }
        }

        /// <summary>Gets or sets the load increase in percent.</summary>
        public string LoadIncreasePercent_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.LoadIncreasePercent); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    Position.Loads.StaticLoad.LoadIncreasePercent = tmp;
                }
            }
        }

        /// <summary>
        /// Gets or sets sigma0 as the live load. The calculation takes sigma0 as soil pressure under
        /// a ground slab or a single foundation and as live load under the other slabs: one of the
        /// two fields is shown.
        /// </summary>
        public string LiveLoad_Value
        {
            get { return Sigma0_Value; }
            set { Sigma0_Value = value; }
        }

        public bool LiveLoad_Visible
        {
            get { return !Sigma0_Visible; }
        }

        /// <summary>Gets or sets sigma0 as the soil pressure.</summary>
        public string Sigma0_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Loads.StaticLoad.get_Sigma0(MeasurementService.DistributedloadUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp))
                {
                    Position.Loads.StaticLoad.set_Sigma0(MeasurementService.DistributedloadUnit, tmp);
                }
            }
        }

        public bool Sigma0_Visible
        {
            get { return Position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || Position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation; }
        }

        /// <summary>
        /// Gets the page of the static calculation options: the inner and outer perimeter options of
        /// the codes that share the HDB approval with HDB + DIN 1045-1; no page for the others.
        /// </summary>
        public Uri calcOption_Source
        {
            get
            {
                if (Position.Loads.StaticLoad.CalcOptions.GetCalcOption<HDBDIN1045_1CalcOption>() != null)
                {
                    return new Uri(CALCOPTION_PAGE);
                }
                return EMPTY_PAGE;
            }
        }
    }
}
