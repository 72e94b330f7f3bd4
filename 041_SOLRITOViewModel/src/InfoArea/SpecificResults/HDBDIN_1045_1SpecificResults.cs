/*
 * Writes the shear-reinforcement result of its calculation type into the shared result document.
 * Refreshing clears paraHeader's runs and formats the result into one string. It adds that string
 * as a run, then adds paraHeader to the document.
 */
using SOLRITO.Results;
using SOLRITO.ViewModel.Ressource;
using System.Text;
using System.Windows.Documents;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
	internal class HDBDIN_1045_1SpecificResults : SpecificResultsBase
	{
		public HDBDIN_1045_1SpecificResults(FlowDocument resultFlowDocument)
			: base(resultFlowDocument)
		{
		}

		public override void Refreshing()
		{
			// The clearing happens before the type check, so a result of another type leaves
			// paraHeader empty and adds nothing to the document.
			paraHeader.Inlines.Clear();

			StringBuilder sb = new StringBuilder();
			var result = position.Results as HDBDIN10451CalculationResult;
			if(result == null)
			{
				return;
			}
			if (result.IsReinforcementRequired)
			{
				// CombinationsPerColumn is a format string, filled here with the number of entries
				// in RailList.
				sb.AppendLine(string.Format(ResultRessource.CombinationsPerColumn, position.RailList.Count));
				sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Inside, result.TypeIn));
				sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Outside, result.TypeOut));
				sb.AppendLine(string.Empty);

				string uCrit, uReq, ls;
				uCrit = result.InnerPerimeter.UCrit.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit));
				uReq = GetFormatValueString(result.OuterPerimeter.UReq, m_measurementService.MainLinearUnit);
				ls = GetFormatValueString(result.OuterPerimeter.LsAvailable, m_measurementService.MainLinearUnit);

				sb.AppendLine(string.Format("u / ua = {0} / {1} | " + ResultRessource.Available + " lw = {2}", uCrit, uReq, ls));

				string vRdCt = GetFormatValueString(result.VRdCt, m_measurementService.PointloadUnit);
				string vRdMax = GetFormatValueString(result.VRdMaxHDB, m_measurementService.PointloadUnit);
				string vdBetaFactor = GetFormatValueString(result.VEdBetaFactor, m_measurementService.PointloadUnit);

				// All three forces use the point-load unit, labelled VRd, ct, VRd, max and the
				// beta-factor term in that order.
				sb.AppendLine(string.Format("VRd, ct = {0}; VRd, max = {1}; ß × VEd = {2}", vRdCt, vRdMax, vdBetaFactor));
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
