using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The view model of the dynamic calculation options (DynamicCalcOptions): where the outer
    /// perimeter of the dynamic load takes its factor from, the HDB approval, DAfStb book 525 or
    /// DIN 1045-1, in the dynamic load's own HDB + DIN 1045-1 option; its page binds the outer
    /// group of the static options page.
    /// </summary>
    public class DynamicCalcOptionsViewModel : StaticCalcOptionsViewModel
    {
        protected override HDBDIN1045_1CalcOption CalcOption
        {
            get { return Position.Loads.DynamicLoad.CalcOptions.GetCalcOption<HDBDIN1045_1CalcOption>(); }
        }
    }
}
