using SOLRITO.Contracts;
using SOLRITO.OrderList;
using SOLRITO.PartsList.Services;
using SOLRITO.Project;

namespace SOLRITO.PartsList.ViewModel
{
    /// <summary>
    /// The wizard's state: the position tree and, once finished, the chosen result. Finishing
    /// makes the parts list of the ticked positions.
    /// </summary>
    internal class PartsListWizardViewModel
    {
        public PartsListWizardViewModel(object parameter)
        {
            Tree = new TreeViewViewModel(parameter);
        }

        public TreeViewViewModel Tree { get; }

        public EWizardResult Result { get; private set; }

        public void Finish(EWizardResult result)
        {
            var service = (PartsListService)ApplicationServices.GetInstance().GetService(typeof(IPartsListManager));
            service.PartsListy = new PartsList.PartsList(service.Positions);
            Result = result;
        }
    }
}
