/*
 * Uses the inherited proposal behaviour unchanged; its constructor adds nothing.
 */
namespace SOLRITO.ViewModel
{
    internal class ReinforcementProposal_RohOptionRatioViewModel : ReinforcementProposalViewModel
    {
        public ReinforcementProposal_RohOptionRatioViewModel()
        {
        }
    }
}
