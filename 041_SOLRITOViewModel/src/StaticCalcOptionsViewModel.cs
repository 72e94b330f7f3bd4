/*
 * Binds two groups of three radio buttons to the inner and outer perimeter options of the static
 * load's HDBDIN1045_1CalcOption. Each IsChecked getter compares the stored option with one enum
 * value. Each setter writes only when its button becomes checked, so the false that a group sends
 * to the button it clears changes nothing. Model changes that can move these options make every
 * property reread.
 */
using System.ComponentModel;
using SOLRITO.Project;
using SOLRITO.ViewModel.Ressource;
using Inner = SOLRITO.Project.HDBDIN1045_1CalcOption.InnerPerimeterOptions;
using Outer = SOLRITO.Project.HDBDIN1045_1CalcOption.OuterPerimeterOptions;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the static calculation options (staticCalcOptions): where the inner
    /// (first group) and the outer perimeter (second group) of the static load take their factors
    /// from, the HDB approval, DAfStb book 525 or DIN 1045-1, for the codes that share the HDB
    /// approval with HDB + DIN 1045-1.
    /// </summary>
    public class StaticCalcOptionsViewModel : ViewModelBase
    {
        /// <summary>
        /// Read anew on each access, so it follows a change of design code. When the static load
        /// has no such option it is null: every getter then returns false and every setter does
        /// nothing.
        /// </summary>
        protected virtual HDBDIN1045_1CalcOption CalcOption
        {
            get { return Position.Loads.StaticLoad.CalcOptions.GetCalcOption<HDBDIN1045_1CalcOption>(); }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // EndsWith matches a change of either option whatever path the model names before it.
            if (e.PropertyName == "IModel" || e.PropertyName == "Common.DesignCode"
                || e.PropertyName.EndsWith(".InnerOptions") || e.PropertyName.EndsWith(".OuterOptions"))
            {
                // An empty name makes the bindings reread all six buttons at once, so the old
                // choice of a group is cleared as the new one is set.
                OnPropertyChanged(string.Empty);
            }
        }

        public string HDBApproval_Description => LoadRessource.HDBApproval;

        public string Book525_Description => LoadRessource.Book525DAfStB;

        public string DIN1045_Description => LoadRessource.DIN10451None;

        public bool InnerHDBApproval_IsChecked
        {
            get { return CalcOption?.InnerOptions == Inner.HDB_Zulassung; }
            // A false value is ignored because a radio group unchecks the old button on its own;
            // writing for it would overwrite the new choice.
            set { if (value && CalcOption != null) CalcOption.InnerOptions = Inner.HDB_Zulassung; }
        }

        public bool InnerBook525_IsChecked
        {
            get { return CalcOption?.InnerOptions == Inner.Heft_525; }
            set { if (value && CalcOption != null) CalcOption.InnerOptions = Inner.Heft_525; }
        }

        public bool InnerDIN1045_IsChecked
        {
            get { return CalcOption?.InnerOptions == Inner.DIN1045; }
            set { if (value && CalcOption != null) CalcOption.InnerOptions = Inner.DIN1045; }
        }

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
