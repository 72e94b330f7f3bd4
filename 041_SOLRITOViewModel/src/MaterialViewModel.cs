using System;
using System.Collections;
using System.ComponentModel;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the material input page (MaterialInputPage): the grade of the slab's
    /// steel, the way the reinforcement is entered with the page of that way, and for SIA
    /// 262:2013 the ductility class and inclination of the reinforcement against total collapse.
    /// </summary>
    public class MaterialViewModel : ViewModelBase
    {
        /// <summary>The pages of the reinforcement input options, in the order of EInputOptionsReinforcement.</summary>
        private static readonly string[] OPTIONDET_PAGES =
        {
            "pack://application:,,,/HDB.Windows;component/rohoptionratiopage.xaml",
            "pack://application:,,,/HDB.Windows;component/rohoptionareapage.xaml",
            "pack://application:,,,/HDB.Windows;component/rohoptioncountanddiameterpage.xaml",
            "pack://application:,,,/HDB.Windows;component/rohoptiondistanceanddiameterpage.xaml"
        };

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                // A new design code brings its own material options.
                case "IModel":
                case "Common.DesignCode":
                case "Common.UnitCase":
                    OnUpdate();
                    break;
                case "Slab.Steel": OnPropertyChanged(nameof(SteelGrade_Value)); break;
                case "Slab.ReinforcementInputOptionIndex":
                    OnPropertyChanged(nameof(InputOption_Value));
                    OnPropertyChanged(nameof(OptionDet_Source));
                    break;
                case "SIA2622013TotalCollapseMaterialOption.DuctilityClass": OnPropertyChanged(nameof(DuctilityClass_Value)); break;
                case "SIA2622013TotalCollapseMaterialOption.ReinforcementInclination": OnPropertyChanged(nameof(ReinforcementInclination_Value)); break;
            }
        }

        public IEnumerable SteelGrade_List
        {
            get { return Enum.GetValues(typeof(ESteelGrad)); }
        }

        public ESteelGrad SteelGrade_Value
        {
            get { return Position.Geometry.Slab.Steel; }
            set { Position.Geometry.Slab.Steel = value; }
        }

        public IEnumerable InputOption_List
        {
            get { return Enum.GetValues(typeof(EInputOptionsReinforcement)); }
        }

        /// <summary>Gets or sets the way the reinforcement is entered; a new way brings its own page.</summary>
        public EInputOptionsReinforcement InputOption_Value
        {
            get { return Position.Geometry.Slab.ReinforcementInputOptionIndex; }
            set { Position.Geometry.Slab.ReinforcementInputOptionIndex = value; }
        }

        /// <summary>Gets the page of the reinforcement input option.</summary>
        public Uri OptionDet_Source
        {
            get { return new Uri(OPTIONDET_PAGES[(int)Position.Geometry.Slab.ReinforcementInputOptionIndex]); }
        }

        /// <summary>The option against total collapse of SIA 262:2013; null for other design codes.</summary>
        private SIA2622013TotalCollapseMaterialOption TotalCollapseOption
        {
            get { return Position.Geometry.Slab.MaterialOptions.GetMaterialOption<SIA2622013MaterialOption>()?.TotalCollapseOption; }
        }

        public bool TotalCollapse_Enabled
        {
            get { return TotalCollapseOption != null; }
        }

        /// <summary>The ductility classes the calculation knows.</summary>
        public IEnumerable DuctilityClass_List
        {
            get { return new[] { "A", "B", "C" }; }
        }

        public string DuctilityClass_Value
        {
            get { return TotalCollapseOption?.DuctilityClass; }
            set
            {
                if (TotalCollapseOption != null && value != null)
                {
                    TotalCollapseOption.DuctilityClass = value;
                }
            }
        }

        /// <summary>The inclinations of the reinforcement in degrees the calculation knows.</summary>
        public IEnumerable ReinforcementInclination_List
        {
            get { return new[] { 0, 30, 45 }; }
        }

        public int ReinforcementInclination_Value
        {
            get { return TotalCollapseOption?.ReinforcementInclination ?? 0; }
            set
            {
                if (TotalCollapseOption != null)
                {
                    TotalCollapseOption.ReinforcementInclination = value;
                }
            }
        }
    }
}
