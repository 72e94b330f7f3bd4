/*
 * Writes a calculation result as shear-reinforcement text into the shared result document.
 * Refreshing reads the position's result and builds one string. It adds that string as a run to
 * paraHeader, then adds paraHeader to the document's blocks.
 */
using SOLRITO.Results;
using SOLRITO.ViewModel.Ressource;
using System.Text;
using System.Windows.Documents;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
	internal class DIN10451SpecificResults : SpecificResultsBase
	{
		public DIN10451SpecificResults(FlowDocument resultFlowDocument)
			: base(resultFlowDocument)
		{
		}

		public override void Refreshing()
		{
			StringBuilder sb = new StringBuilder();
			var result = position.Results as DIN10451CalculationResult;
			// When the result is of any other type, nothing is added to the document.
			if(result == null)
			{
				return;
			}
			if (result.IsReinforcementRequired)
			{
				sb.AppendLine(ResultRessource.AddionalShearReinforcementRequired);
				AddReinforcement(sb);
				paraHeader.Inlines.Add(new Run(sb.ToString()));
				resultFlowDocument.Blocks.Add(paraHeader);
			}
			else
			{
				sb.AppendLine(ResultRessource.NoAdditionalShearReinforcementRequired);
				AddReinforcement(sb);
				paraHeader.Inlines.Add(new Run(sb.ToString()));
				resultFlowDocument.Blocks.Add(paraHeader);
			}
		}
	}
}
