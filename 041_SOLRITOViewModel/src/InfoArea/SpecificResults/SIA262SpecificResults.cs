/*
 * Writes shear-reinforcement results as text into the shared FlowDocument. Refresh takes the
 * position from the view controller's model. If the calculation status is not OK, it writes an
 * error notice; otherwise it styles paraHeader and calls Refreshing. Refreshing writes results of
 * its own calculation type into paraHeader as one run and passes any other result to
 * Refreshing_HDBS. Refreshing_HDBS writes per-side text through a FlowDocumentFormatTextCreator,
 * so red warnings can sit between blue lines.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Results;
using SOLRITO.ViewModel.Ressource;
using SellaVia.Common;
using SellaVia.Measurement;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    internal class SIA262SpecificResults : SpecificResultsBase
    {
        public SIA262SpecificResults(FlowDocument resultFlowDocument)
            : base(resultFlowDocument)
        {
        }

        /// <summary>
        /// The position is resolved and paraHeader's runs are cleared before the status check, so
        /// both the error path and the result path start from an empty paraHeader.
        /// </summary>
        public override void Refresh()
        {
            position = viewController.Model as Project.HDBPosition;

            paraHeader.Inlines.Clear();

            if (!this.calculation.Status.OK)
            {
                #region OutPut Error Message

                // The error notice uses its own creator and blocks, and paraHeader is not added to
                // the document on this path.
                FlowDocumentFormatTextCreator txtCreator = new FlowDocumentFormatTextCreator("Blue");
                txtCreator.InitFlowDocument();

                txtCreator.WriteFLine(ResultRessource.ProofOfShearResistanceNotRealised, "Red", true);

                //Anhängeschräubchenbewehrung: Die Berechnung ist nur aufgrund der folgenden Fehlermeldung nicht erfolgt:

                if (position.IsHDBS)
                {
                    // Assigning without a cast means the position's type converts implicitly to
                    // IPositionHDBS.
                    IPositionHDBS pos = position;

                    // For positions flagged as HDBS, the blue hint is added when the anchor
                    // diameter in millimetres is NaN or when AutoA or AutoB is missing. HasFlag is
                    // true only if every bit of the flag is set. Example: AutoA set and AutoB
                    // clear gives the hint.
                    if (double.IsNaN(pos.AnchorConfig.Da.Value(Linear.mm))
                       || !pos.AnchorConfig.InputOptions.HasFlag(EAnchorInputOption.AutoA)
                       || !pos.AnchorConfig.InputOptions.HasFlag(EAnchorInputOption.AutoB))
                    {
                        txtCreator.WriteFLine(ResultRessource.WithAllTheAnchorOptionsToAutoCouldPossibly, "Blue", false); //Falls man die Anhängeschraube / Innenverstärkung optimieren möchte müssen alle Felder auf "Automatik" gesetzt werden.
                    }
                }

                txtCreator.ExitFlowDocument();
                Block[] blocks = txtCreator.Blocks;

                // Copies each created block in order; an empty array has bound -1 and adds none.
                for (int i = 0; i <= blocks.GetUpperBound(0); i++)
                {
                    resultFlowDocument.Blocks.Add(blocks[i]);
                }
                #endregion

            }
            else
            {
                // The blue, normal-weight styling is set only on the success path, before
                // Refreshing adds any text to paraHeader.
                paraHeader.Foreground = Brushes.Blue;
                paraHeader.FontWeight = FontWeights.Normal;

                this.Refreshing();
            }
        }

        public override void Refreshing()
        {
            // Any other result type goes to Refreshing_HDBS, which returns without output if its
            // own cast also fails.
            SIA262CalculationResult result = position.Results as SIA262CalculationResult;
            if (result == null)
            {
                Refreshing_HDBS();
                return;
            }

            StringBuilder sb = new StringBuilder();

            // Details are written when reinforcement is needed or a steel shear head is present. A
            // steel shear head alone still takes this branch, but it gets only the u line below.
            if (result.AsNecessary || result.SteelShearHead != null)
            {
                // Rail lines appear only when RailList is non-null and non-empty, and the outside
                // type appears only when TypeOut has characters.
                if (position.RailList != null && position.RailList.Count > 0)
                {
                    sb.AppendLine(string.Format(ResultRessource.CombinationsPerColumn, position.RailList.Count));
                    sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Inside, result.TypeIn));
                    if (result.TypeOut.Length > 0)
                    {
                        sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Outside, result.TypeOut));
                    }
                }


                if (result.SteelShearHead != null)
                {
                    sb.AppendLine(string.Format("{0}: {1}", Steelshearhead_Description, result.SteelShearHead.Name));
                }

                sb.AppendLine(string.Empty);

                string uCrit, uReq, ls;
                // UCrit is first formatted with the unit's format string. When AsNecessary is
                // false it is reformatted through GetFormatValueString, and only "u = ..." is
                // written, without ua and ls.
                uCrit = result.InnerPerimeter.UCrit.ToString(this.m_measurementService.Format(this.m_measurementService.MainLinearUnit));
                uReq = GetFormatValueString(result.OuterPerimeter.UReq, this.m_measurementService.MainLinearUnit);
                ls = GetFormatValueString(result.OuterPerimeter.LsAvailable, this.m_measurementService.MainLinearUnit);

                if (result.AsNecessary)
                {
                    sb.AppendLine(string.Format("u / ua = {0} / {1} | " + ResultRessource.Available + " ls = {2}", uCrit, uReq, ls));
                }
                else
                {
                    uCrit = GetFormatValueString(result.InnerPerimeter.UCrit, this.m_measurementService.MainLinearUnit);
                    sb.AppendLine(string.Format("u = {0}", uCrit));
                }

                string vRdEff = GetFormatValueString(result.VRdeff, m_measurementService.PointloadUnit);
                string vRdMax = GetFormatValueString(result.VRdMaxHDB, m_measurementService.PointloadUnit);
                string vdKe = GetFormatValueString(result.VdKe, m_measurementService.PointloadUnit);

                sb.AppendLine(string.Format("V Rd,eff = {0}; V Rd,max = {1}", vRdEff, vRdMax));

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


        /// <summary>
        /// Writes the per-side result type through a text creator. Unlike the EC2 version, it
        /// labels the spacings ex and ey and shows no VRd,c when a side needs no reinforcement.
        /// </summary>
        private void Refreshing_HDBS()
        {
            ISIA262ResultHDBS result = position.Results as ISIA262ResultHDBS;
            if (result == null)
            {
                return;
            }

            FlowDocumentFormatTextCreator txtCreator = new FlowDocumentFormatTextCreator("Blue");

            txtCreator.InitFlowDocument();

            StringBuilder sb = new StringBuilder();

            // Same selection as the EC2 version: an end support checks only Right, intermediate
            // supports check either side. Example: an intermediate support where only Right needs
            // reinforcement enters here; the left header gets just the message, then the right
            // details follow.
            if ((position.Common.SupportType == ESupportType.EndSupport && result.Right.IsReinforcementNessessary) || position.Common.SupportType == ESupportType.IntermediatesSupports && (result.Left.IsReinforcementNessessary || result.Right.IsReinforcementNessessary))
            {
                if (position.Common.SupportType == ESupportType.IntermediatesSupports)
                {
                    sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.LeftSide));

                    if (result.Left.IsReinforcementNessessary)
                    {
                        // Labels ex and ey fill {4} and {5} and the unit fills {6}. Count 2,
                        // elements E, sa 200, sb 250 and unit mm give "2 x [E (ex = 200 mm; ey =
                        // 250 mm)]".
                        sb.AppendLine(string.Format("{0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Left.SumElementsCount, result.Left.SumElements, result.Left.sa, result.Left.sb, "ex", "ey", this.m_measurementService.MainLinearUnit.Symbol));
                        sb.AppendLine(string.Empty);

                        switch (position.Common.ShearReinforcementInputType)
                        {
                            case EShearReinforcementInputType.InputVd:
                                {
                                    // Forces keep at most two decimals. A,s,Vd uses the 0 format,
                                    // so 452.7 prints as 453 with the square-millimetre symbol.
                                    // Only the InputVd case writes Vd and the area.
                                    sb.Append(string.Format("Vd = {0:0.##} {1};   ", result.Left.Vd, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Left.VRds, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("VRd,c,max = {0:0.##} {1};   ", result.Left.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("A,s,Vd = {0:0} {1}", result.Left.AsVd, Surface.mm2.Symbol));
                                    break;
                                }
                            case EShearReinforcementInputType.InputAswReq:
                                {
                                    sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Left.VRdc, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Left.VRds, this.m_measurementService.PointloadUnit.Symbol));
                                    sb.Append(string.Format("VRd,c,max = {0:0.##} {1};   ", result.Left.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
                                    break;
                                }
                        }

                        // The left text is written before the red warning and the builder is then
                        // emptied. Otherwise the text stays and is written together with the right
                        // side.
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
                        // A left side without reinforcement gets only the message, with no
                        // resistance values.
                        sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                    }

                    sb.AppendLine(string.Empty);
                    sb.AppendLine(string.Format("------------------ {0} ------------------", HDB_SRessource.RightSide));
                }

                if (result.Right.IsReinforcementNessessary)
                {
                    sb.AppendLine(string.Format("{0} x [{1} ({4} = {2} {6}; {5} = {3} {6})]", result.Right.SumElementsCount, result.Right.SumElements, result.Right.sa, result.Right.sb, "ex", "ey", this.m_measurementService.MainLinearUnit.Symbol));
                    sb.AppendLine(string.Empty);

                    switch (position.Common.ShearReinforcementInputType)
                    {
                        case EShearReinforcementInputType.InputVd:
                            {
                                sb.Append(string.Format("Vd = {0:0.##} {1};   ", result.Right.Vd, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Right.VRds, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("VRd,c,max = {0:0.##} {1};   ", result.Right.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("A,s,Vd = {0:0} {1}", result.Right.AsVd, Surface.mm2.Symbol));
                                break;
                            }
                        case EShearReinforcementInputType.InputAswReq:
                            {
                                sb.Append(string.Format("VRd,c = {0:0.##} {1};   ", result.Right.VRdc, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("VRd,s = {0:0.##} {1};   ", result.Right.VRds, this.m_measurementService.PointloadUnit.Symbol));
                                sb.Append(string.Format("VRd,c,max = {0:0.##} {1};   ", result.Right.VRdc_max, this.m_measurementService.PointloadUnit.Symbol));
                                break;
                            }
                    }

                    // The builder holds the right text, plus the left text when no left warning
                    // flushed it earlier.
                    txtCreator.WriteFLine(sb.ToString());

                    if (result.Right.IsShearReinforcementRequiredOutsideOfTheArea)
                    {
                        txtCreator.WriteFLine(HDB_SRessource.OutsideOfTheAreaReinforcementIsRequired, "Red", true); //Platzbedarf der Schubbewehrung ist ausserhalb des Gürtels
                    }
                }
                else
                {
                    sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                    txtCreator.WriteFLine(sb.ToString());
                }
            }
            else
            {
                // Reached when no side that counts needs reinforcement; only the message is
                // written, whatever the support type.
                sb.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                txtCreator.WriteFLine(sb.ToString());
            }

            txtCreator.ExitFlowDocument();

            Block[] blocks = txtCreator.Blocks;

            // Copies every block in order; an empty array adds nothing.
            for (int i = 0; i <= blocks.GetUpperBound(0); i++)
            {
                resultFlowDocument.Blocks.Add(blocks[i]);
            }
        }
    }
}
