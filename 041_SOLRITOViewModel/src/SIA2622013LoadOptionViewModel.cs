using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>The load options of a position to SIA 262:2013.</summary>
    public class SIA2622013LoadOptionViewModel : ALoadOptionViewModel<SIA2622013CalcOption>
    {
        public SIA2622013LoadOptionViewModel()
        {
            Header = Ressource.LoadRessource.CalculationAccordingSIA2622013Article43624;
        }
    }
}
