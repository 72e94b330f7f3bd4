using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The load reduction of SIA 262:2013 with the spread of the inner perimeter by rows.
    /// </summary>
    public class LoadIncreaseSIA262withSpreadViewModel : ALoadIncreaseViewModel<SIA2622013CalcOption, ILoadIncreaseWithSpreadSIA262>
    {
        public LoadIncreaseSIA262withSpreadViewModel()
        {
            Header = Ressource.LoadRessource.CalculateTheReductionWithSpread;
        }
    }
}
