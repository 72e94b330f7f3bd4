/*
 * Writes shear-reinforcement results as text into the shared FlowDocument, formatting lengths and
 * forces with the measurement service's units. Refreshing handles its own calculation result type
 * and writes one string into paraHeader. Any other result falls through to Refreshing_HDBS, which
 * handles a per-side result type. That path writes through a FlowDocumentFormatTextCreator, so red
 * warning lines can sit between blue lines. In both paths the text collects in a StringBuilder and
 * is added to the document's blocks at the end.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Results;
using SOLRITO.ViewModel.Ressource;
using SellaVia.Measurement;
using System.Linq;
using System.Text;
using System.Windows.Documents;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
	internal class EC2SpecificResults : SpecificResultsBase
	{
		public EC2SpecificResults(FlowDocument resultFlowDocument) : base(resultFlowDocument)
		{
		}

		public override void Refreshing()
		{
			// The as cast gives null for any other result type, and that null is what sends
			// control to Refreshing_HDBS.
			EC2CalculationResult result = position.Results as EC2CalculationResult;
			if (result == null)
			{
				Refreshing_HDBS();
				return;
			}

			StringBuilder sb = new StringBuilder();

			// Both branches finish the same way: AddReinforcement extends the builder, and the
			// whole text goes into paraHeader as one run. Only the opening lines differ.
			if (result.IsReinforcementRequired)
			{
				sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Inside, result.TypeIn));
				sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Outside, result.TypeOut));

				string uCrit, uReq, ls;
				// UCrit is formatted directly with the unit's format string, while UReq and
				// LsAvailable go through GetFormatValueString with the same main linear unit.
				uCrit = result.InnerPerimeter.UCrit.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit));
				uReq = GetFormatValueString(result.OuterPerimeter.UReq, m_measurementService.MainLinearUnit);
				ls = GetFormatValueString(result.OuterPerimeter.LsAvailable, m_measurementService.MainLinearUnit);

				sb.AppendLine(string.Format("u / ua = {0} / {1} | " + ResultRessource.Available + " lw = {2}", uCrit, uReq, ls));

				string vCt = GetFormatValueString(result.VRdCt, m_measurementService.PointloadUnit);
				string vMax = GetFormatValueString(result.VRdMaxHDB, m_measurementService.PointloadUnit);
				string vBetaFactor = GetFormatValueString(result.VEdBetaFactor, m_measurementService.PointloadUnit);

				sb.AppendLine(string.Format("VRd1 = {0}; VRd2 = {1}; ß × VEd = {2}", vCt, vMax, vBetaFactor));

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

		protected void Refreshing_HDBS()
		{
			// A failed cast returns before any creator is made, so the document is left unchanged.
			IEC2ResultHDBS result = position.Results as IEC2ResultHDBS;
			if (result == null)
			{
				return;
			}

			SOLRITO.Contracts.HDBS.ICommon common = position.Common;

			// The creator is initialised before any write and closed with ExitFlowDocument before
			// its Blocks are read; every path below keeps that order.
			FlowDocumentFormatTextCreator txtCreator = new FlowDocumentFormatTextCreator("Blue");

			txtCreator.InitFlowDocument();

			StringBuilder sb = new StringBuilder();

			// Detailed output is chosen when a side that counts needs reinforcement. An end
			// support looks only at Right, intermediate supports look at either side, and any
			// other support type goes to the else branch. Example: an end support where only Left
			// needs reinforcement takes the else branch and shows just the right VRd,c.
			if ((common.SupportType == ESupportType.EndSupport && result.Right.IsReinforcementNessessary) || common.SupportType == ESupportType.IntermediatesSupports && (result.Left.IsReinforcementNessessary || result.Right.IsReinforcementNessessary))
			{
				if (common.SupportType == ESupportType.IntermediatesSupports)
				{
					sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.LeftSide));

					if (result.Left.IsReinforcementNessessary)
					{
						// The placeholders are out of argument order: {4} and {5} are the sx and
						// sy labels and {6} is the unit symbol. So count 3, elements E, sa 100, sb
						// 150 and unit mm give "3 x [E (sx = 100 mm; sy = 150 mm)]".
						sb.AppendLine(string.Format("{0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Left.SumElementsCount, result.Left.SumElements, result.Left.sa, result.Left.sb, "sx", "sy", this.m_measurementService.MainLinearUnit.Symbol));
						sb.AppendLine(string.Empty);

						switch (common.ShearReinforcementInputType)
						{
							case EShearReinforcementInputType.InputVd:
								{
									// The 0.## format keeps at most two decimals and drops
									// trailing zeros, so 123.456 prints as 123.46 and 5.0 as 5.
									// Input types other than these two cases add no force line.
									sb.Append(string.Format("VEd,c = {0:0.##} {1};   ", result.Left.VEdc, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VEd,max = {0:0.##} {1};   ", result.Left.VEdmax, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Left.VRds, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VRd,max = {0:0.##} {1};   ", result.Left.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("As,td = {0:0.#} {1}/beff", result.Left.AsVd, Surface.cm2.Symbol));

									break;
								}
							case EShearReinforcementInputType.InputAswReq:
								{
									sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Left.VRds, this.m_measurementService.PointloadUnit.Symbol));
									sb.Append(string.Format("VRd,max = {0:0.##} {1};   ", result.Left.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
									break;
								}
						}

						// The left text is written before the red warning so the warning follows
						// the left values, and the builder is then emptied so that text is not
						// written twice. Without a warning, the left text stays in the builder and
						// goes out with the right side in one later WriteFLine.
						if (result.Left.IsShearReinforcementRequiredOutsideOfTheArea)
						{
							txtCreator.WriteFLine(sb.ToString());
							txtCreator.WriteFLine(HDB_SRessource.OutsideOfTheAreaReinforcementIsRequired, "Red", true); //Platzbedarf der Schubbewehrung ist ausserhalb des Gürtels

							sb.Length = 0;
						}
						else
						{
							sb.AppendLine(string.Empty);
							sb.AppendLine(string.Empty);
						}
					}
					else
					{
						sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
						sb.AppendLine(string.Empty);
						sb.AppendLine(string.Format("VRd,c = {0:0.##} {1}", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
					}

					sb.AppendLine(string.Empty);
					sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.RightSide));
				}

				// For intermediate supports this can be false while Left needs reinforcement. That
				// gives a detailed left section above a right section with only the message and
				// VRd,c.
				if (result.Right.IsReinforcementNessessary)
				{
					sb.AppendLine(string.Format("{0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Right.SumElementsCount, result.Right.SumElements, result.Right.sa, result.Right.sb, "sx", "sy", this.m_measurementService.MainLinearUnit.Symbol));
					sb.AppendLine(string.Empty);

					switch (common.ShearReinforcementInputType)
					{
						case EShearReinforcementInputType.InputVd:
							{
								sb.Append(string.Format("VEd,c = {0:0.##} {1};   ", result.Right.VEdc, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VEd,max = {0:0.##} {1};   ", result.Right.VEdmax, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Right.VRds, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VRd,max = {0:0.##} {1};   ", result.Right.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("As,td = {0:0.#} {1}/beff", result.Right.AsVd, Surface.cm2.Symbol));
								break;
							}
						case EShearReinforcementInputType.InputAswReq:
							{
								sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Right.VRds, this.m_measurementService.PointloadUnit.Symbol));
								sb.Append(string.Format("VRd,max = {0:0.##} {1};   ", result.Right.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
								break;
							}
					}

					txtCreator.WriteFLine(sb.ToString());

					if (result.Right.IsShearReinforcementRequiredOutsideOfTheArea)
					{
						txtCreator.WriteFLine(HDB_SRessource.OutsideOfTheAreaReinforcementIsRequired, "Red", true); //Platzbedarf der Schubbewehrung ist ausserhalb des Gürtels
					}
				}
				else
				{
					sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
					sb.AppendLine(string.Empty);
					sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
					txtCreator.WriteFLine(sb.ToString());
				}
			}
			else
			{
				// Reached when no side that counts needs reinforcement. Intermediate supports list
				// VRd,c for both sides under their headers; other support types show only the
				// right value.
				sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
				sb.AppendLine(string.Empty);

				if (common.SupportType == ESupportType.IntermediatesSupports)
				{
					sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.LeftSide));
					sb.AppendLine(string.Format("VRd,c = {0:0.##} {1}", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
					sb.AppendLine(string.Empty);
					sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.RightSide));
					sb.Append(string.Format("VRd,c = {0:0.##} {1}", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
				}
				else
				{
					sb.Append(string.Format("VRd,c = {0:0.##} {1}", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
				}

				txtCreator.WriteFLine(sb.ToString());
			}

			txtCreator.ExitFlowDocument();

			Block[] blocks = txtCreator.Blocks;

			// GetUpperBound(0) is the last index, so the inclusive loop copies every block in
			// order. An empty array has bound -1 and adds nothing.
			for (int i = 0; i <= blocks.GetUpperBound(0); i++)
			{
				resultFlowDocument.Blocks.Add(blocks[i]);
			}
		}
	}
}
