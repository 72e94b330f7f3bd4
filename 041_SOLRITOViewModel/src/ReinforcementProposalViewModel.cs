using System.ComponentModel;
using System.Text;
using SellaVia.Measurement;

namespace SOLRITO.ViewModel
{
    /// <summary>
    /// The hint under the reinforcement input: where the longitudinal reinforcement lies in more
    /// than one layer (dm at most h - cu - 30 mm), it may conflict with the elements; the hint then
    /// shows the warning and the entered bars.
    /// </summary>
    public class ReinforcementProposalViewModel : ViewModelBase
    {
        public bool IsWarning_Value
        {
            get { return Position != null && IsWarningNecessary(); }
        }

        public string Warning_Value
        {
            get
            {
                if (!IsWarning_Value)
                    return string.Empty;
                var sb = new StringBuilder();
                sb.AppendLine(Ressource.MaterialRessource.PotentialConflictBetweenLongitudinalReinforcementsAndHDBZElementsInCaseOfAMultiLayeredHighlyReinforcedAreaItIsRecommendedToEnsureAProperReinforcementLayoutAndAssembly);
                sb.Append(getRatioDiameterLines());
                return sb.ToString();
            }
        }

        public override void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IModel" || e.PropertyName.StartsWith("Slab.") || e.PropertyName.Contains("Art"))
            {
                OnPropertyChanged(nameof(IsWarning_Value));
                OnPropertyChanged(nameof(Warning_Value));
            }
        }

        /// <summary>The entered bars, line by line; none here.</summary>
        protected virtual string getRatioDiameterLines()
        {
            return string.Empty;
        }

        protected virtual bool IsWarningNecessary()
        {
            var slab = Position.Geometry.Slab;
            return slab.dm[Linear.mm] <= slab.h[Linear.mm] - slab.Cu[Linear.mm] - 30.0;
        }
    }

    /// <summary>Proposal for reinforcement entered as areas; adds nothing to the base proposal.</summary>
    internal class ReinforcementProposal_RohOptionAreaViewModel : ReinforcementProposalViewModel
    {
    }

    /// <summary>Proposal for reinforcement entered as bar counts with diameters; adds nothing to the base proposal.</summary>
    internal class ReinforcementProposal_RohOptionCountAndDiameterViewModel : ReinforcementProposalViewModel
    {
    }
}
