using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the slab geometry input page (GeometrySlabInputPage): thickness, static
    /// height and covers in the slab's length unit, the concrete, the reinforcement ratio in
    /// percent, and the spans in the main length unit (SIA 262:2013 takes rs = 0.22 l from them).
    /// </summary>
    public class GeometrySlabViewModel : ViewModelBase
    {
        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "IModel":
                case "Common.DesignCode":
                    OnUpdate();
                    break;
                case "Slab.h": OnPropertyChanged(nameof(h_Value)); break;
                case "Slab.dm": OnPropertyChanged(nameof(dm_Value)); break;
                case "Slab.co": OnPropertyChanged(nameof(co_Value)); break;
                case "Slab.cu": OnPropertyChanged(nameof(cu_Value)); break;
                case "Slab.Concrete": OnPropertyChanged(nameof(Concrete_Value)); break;
                case "Slab.RhoProvider":
                    OnPropertyChanged(nameof(Rho_Enabled));
                    OnPropertyChanged(nameof(Rho_Value));
                    break;
                case "rhoSimple.Rho": OnPropertyChanged(nameof(Rho_Value)); break;
                case "Slab.LX": OnPropertyChanged(nameof(LX_Value)); break;
                case "Slab.LY": OnPropertyChanged(nameof(LY_Value)); break;
            }
        }

        /// <summary>Gets or sets the slab thickness; text that does not parse is ignored.</summary>
        public string h_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.h[MeasurementService.SlabLinearUnit]); }
            set { setLength(Position.Geometry.Slab.h, value); }
        }

        /// <summary>Gets or sets the mean static height, of both directions (DmY as the Excel import sets it).</summary>
        public string dm_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.dm[MeasurementService.SlabLinearUnit]); }
            set { setLength(Position.Geometry.Slab.dm, value); setLength(Position.Geometry.Slab.DmY, value); }
        }

        /// <summary>Gets or sets the concrete cover on top.</summary>
        public string co_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.Co[MeasurementService.SlabLinearUnit]); }
            set { setLength(Position.Geometry.Slab.Co, value); }
        }

        /// <summary>Gets or sets the concrete cover at the bottom.</summary>
        public string cu_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.Cu[MeasurementService.SlabLinearUnit]); }
            set { setLength(Position.Geometry.Slab.Cu, value); }
        }

        /// <summary>Gets or sets the concrete's name, one of the design code's concretes.</summary>
        public string Concrete_Value
        {
            get { return Position.Geometry.Slab.Concrete; }
            set { Position.Geometry.Slab.Concrete = value; }
        }

        /// <summary>
        /// Gets the reinforcement ratio in percent; it is entered here while the ratio itself is
        /// the input option, else it follows from the option's input.
        /// </summary>
        public string Rho_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.RhoProvider.GetRoh(), 3, 2); }
            set
            {
                double tmp;
                rhoSimple rho = Position.Geometry.Slab.RhoProvider as rhoSimple;
                if (rho != null && double.TryParse(value, out tmp))
                {
                    rho.Rho = tmp;
                }
            }
        }

        public bool Rho_Enabled
        {
            get { return Position.Geometry.Slab.RhoProvider is rhoSimple; }
        }

        /// <summary>Gets or sets the span in x.</summary>
        public string LX_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.get_LX(MeasurementService.MainLinearUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp)) Position.Geometry.Slab.set_LX(MeasurementService.MainLinearUnit, tmp);
            }
        }

        /// <summary>Gets or sets the span in y.</summary>
        public string LY_Value
        {
            get { return GiveRelevantDecimalPlaces(Position.Geometry.Slab.get_LY(MeasurementService.MainLinearUnit)); }
            set
            {
                double tmp;
                if (double.TryParse(value, out tmp)) Position.Geometry.Slab.set_LY(MeasurementService.MainLinearUnit, tmp);
            }
        }

        private void setLength(IMeasurementProperty<SellaVia.Measurement.Linear> length, string value)
        {
            double tmp;
            if (double.TryParse(value, out tmp) && length[MeasurementService.SlabLinearUnit] != tmp)
            {
                length[MeasurementService.SlabLinearUnit] = tmp;
            }
        }
    }
}
