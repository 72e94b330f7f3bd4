using System.ComponentModel;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using Outer = SOLRITO.Project.HDBDIN1045_1CalcOption.OuterPerimeterOptions;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the dynamic calculation options (DynamicCalcOptions): where the outer
    /// perimeter of the dynamic load takes its factor from, the HDB approval, DAfStb book 525 or
    /// DIN 1045-1, in the dynamic load's own HDB + DIN 1045-1 option (as StaticCalcOptionsViewModel
    /// does for the static load).
    /// </summary>
    public class DynamicCalcOptionsViewModel : ViewModelBase
    {
        private HDBDIN1045_1CalcOption CalcOption
        {
            get { return Position.Loads.DynamicLoad.CalcOptions.GetCalcOption<HDBDIN1045_1CalcOption>(); }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel" || e.PropertyName == "Common.DesignCode" || e.PropertyName.EndsWith(".OuterOptions"))
            {
                OnPropertyChanged(string.Empty);
            }
        }

        public string HDBApproval_Description => LoadRessource.HDBApproval;

        public string Book525_Description => LoadRessource.Book525DAfStB;

        public string DIN1045_Description => LoadRessource.DIN10451None;

        public bool OuterHDBApproval_IsChecked
        {
            get { return CalcOption?.OuterOptions == Outer.HDB_Zulassung; }
            set { if (value && CalcOption != null) CalcOption.OuterOptions = Outer.HDB_Zulassung; }
        }

        public bool OuterBook525_IsChecked
        {
            get { return CalcOption?.OuterOptions == Outer.Heft_525; }
            set { if (value && CalcOption != null) CalcOption.OuterOptions = Outer.Heft_525; }
        }

        public bool OuterDIN1045_IsChecked
        {
            get { return CalcOption?.OuterOptions == Outer.DIN1045; }
            set { if (value && CalcOption != null) CalcOption.OuterOptions = Outer.DIN1045; }
        }
    }
}
