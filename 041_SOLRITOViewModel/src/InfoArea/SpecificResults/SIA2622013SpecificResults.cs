/*
 * Builds the SIA 262:2013 shear and punching result text for a WPF FlowDocument. Refresh picks the
 * path: a failed calculation gets a red headline plus values and error lines, and a successful one
 * goes to Refreshing. Refreshing formats the slab punching result, or hands over to
 * Refreshing_HDBS when the result is not that type. Every path uses a
 * FlowDocumentFormatTextCreator in the same order: InitFlowDocument, WriteFLine calls,
 * ExitFlowDocument, then its Blocks are appended to resultFlowDocument. The position field is set
 * only in Refresh and read by the other methods, so Refresh has to run before them.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SOLRITO.Results;
using SOLRITO.ViewModel.Ressource;
using SellaVia.Measurement;
using System;
using System.Text;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    internal class SIA2622013SpecificResults : SpecificResultsBase
    {
        public SIA2622013SpecificResults(FlowDocument resultFlowDocument) : base(resultFlowDocument) { }

        public override void Refresh()
        {
            // The cast yields null when the model is not an HDBPosition. The value is kept in the
            // shared position field, which Refreshing, Refreshing_HDBS and RefreshErrorMessages
            // all read.
            position = viewController.Model as HDBPosition;
            // The header inlines are cleared on every refresh, so text from an earlier result is
            // not left in front of the new one.
            paraHeader.Inlines.Clear();
            if (!calculation.Status.OK)
            {
                var fd = new FlowDocumentFormatTextCreator("Blue");
                fd.InitFlowDocument();
                
                if (position.IsHDBS)
                {
                    fd.WriteFLine(ResultRessource.ProofOfShearResistanceNotRealised, "Red", true);
                    // The position is viewed through IPositionHDBS to reach AnchorConfig for the
                    // anchor-option hint below.
                    IPositionHDBS pos = position;

                    if (!double.IsNaN(pos.AnchorConfig.Da.Value(Linear.mm)) || pos.AnchorConfig.InputOptions != (EAnchorInputOption.AutoA | EAnchorInputOption.AutoB)
                                                                            || pos.AnchorConfig.InputOptions != (EAnchorInputOption.InputA | EAnchorInputOption.InputB))
                    {
                        fd.WriteFLine(ResultRessource.WithAllTheAnchorOptionsToAutoCouldPossibly, "Blue", false);
                    }
                }
                else
                {
                    fd.WriteFLine(ResultRessource.ProofOfPunchingShearResistanceNotRealised, "Red", true);
                    // If the results are not a SIA2622013CalculationResult, the red headline is
                    // the only text written for a failed punching proof.
                    if (position.Results is SIA2622013CalculationResult result)
                    {
                        // The first VRdc element is shown as V Rd,c and the second as V Rd,c max.
                        // Both go through GetFormatValueString in the point-load unit.
                        string vRdcResult = GetFormatValueString(result.VRdc[0], m_measurementService.PointloadUnit);
                        string vRdcMaxResult = GetFormatValueString(result.VRdc[1], m_measurementService.PointloadUnit);
                        string vDsResult = GetFormatValueString(result.Vds, m_measurementService.PointloadUnit);

                        var stringbuilder = new StringBuilder();
                        stringbuilder.AppendLine($"V Rd,c = {vRdcResult}; V Rd,c max = {vRdcMaxResult}");
                        // The "0.0000#" format always shows four decimals and adds a fifth only
                        // when it is non-zero. For example, 0.0123456 prints as 0.01235 and 0.012
                        // prints as 0.0120.
                        stringbuilder.AppendLine($"{"ψ"},x = {result.Psi_x:0.0000#}; {"ψ"},y = {result.Psi_y:0.0000#}");

						fd.WriteFLine(stringbuilder.ToString(), "Blue", false);
						// Error lines are written into the same creator before ExitFlowDocument,
						// so they come after the values in the same output.
						RefreshErrorMessages(fd);
                    }
                }

                fd.ExitFlowDocument();

                var blocks = fd.Blocks;
                // Blocks is indexed as an array. Going up to and including GetUpperBound(0) copies
                // every block in order. An empty array gives -1, so nothing is added.
                for (int i = 0; i <= blocks.GetUpperBound(0); i++)
                    resultFlowDocument.Blocks.Add(blocks[i]);
            }
            else
            {
                // On success the header goes back to blue, normal-weight text, in case a failed
                // run had changed it.
                paraHeader.Foreground = Brushes.Blue;
                paraHeader.FontWeight = FontWeights.Normal;
                Refreshing();
            }
        }

        public override void Refreshing()
        {
            // When the result is not the slab punching type, Refreshing_HDBS takes over and this
            // method writes nothing itself.
            SIA2622013CalculationResult result = position.Results as SIA2622013CalculationResult;
            if (result == null)
            {
                Refreshing_HDBS();
                return;
            }

            var fd = new FlowDocumentFormatTextCreator("Blue");
            fd.InitFlowDocument();
            
            var stringbuilder = new StringBuilder();

            // The detailed branch runs when reinforcement is required or a steel shear head is
            // set. Otherwise only V Rd,c and the rotations are shown.
            if (result.IsReinforcementRequired || result.SteelShearHead != null)
            {
                if (result.IsReinforcementToEnsureTheDeformationCapacity)
                {
                    // The constant 0.02 is formatted with "0.00" and passed, together with the ψ
                    // symbol, as arguments to the resource text.
                    fd.WriteFLine(string.Format(ResultRessource.AccordingToSIA2622013Section43612AStructur, "ψ", 0.02.ToString("0.00")), "Blue", true);
                }

                // The rail combination count and the inside type appear only when a non-empty
                // RailList exists. The outside type is added only when its Length is greater than
                // 2.
                if (position.RailList != null && position.RailList.Count > 0)
                {
                    stringbuilder.AppendLine(string.Format(ResultRessource.CombinationsPerColumn, position.RailList.Count));
                    stringbuilder.AppendLine($"{ResultRessource.Inside}: {result.TypeIn}");
                    if (result.TypeOut.Length > 2)
                        stringbuilder.AppendLine($"{ResultRessource.Outside}: {result.TypeOut}");
                }

                if (result.SteelShearHead != null)
                {
                    stringbuilder.AppendLine($"{Steelshearhead_Description}: {result.SteelShearHead.Name}");
                }
                stringbuilder.AppendLine(string.Empty);

                // This value of u uses the measurement service's format string directly. It is the
                // one printed in the "u / ua" line. In the steel-shear-head-only case it is
                // replaced by a GetFormatValueString version.
                string uCritResult = result.InnerPerimeter.UCrit.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit));
                string uReqResult = GetFormatValueString(result.OuterPerimeter.UReq, m_measurementService.MainLinearUnit);
                string lsAvalialeResult = GetFormatValueString(result.OuterPerimeter.LsAvailable, m_measurementService.MainLinearUnit);

                // The required perimeter ua and the available length ls are printed only when
                // reinforcement is actually required. A steel shear head alone prints just u.
                if (result.IsReinforcementRequired)
                {
                    stringbuilder.AppendLine($"u / ua = {uCritResult} / {uReqResult} | {ResultRessource.Available} ls = {lsAvalialeResult}");
                }
                else
                {
                    uCritResult = GetFormatValueString(result.InnerPerimeter.UCrit, m_measurementService.MainLinearUnit);
                    stringbuilder.AppendLine($"u = {uCritResult}");
                }

                string vRdcResult = GetFormatValueString(result.VRdc[0], m_measurementService.PointloadUnit);
                string vRdcMaxResult = GetFormatValueString(result.VRdc[1], m_measurementService.PointloadUnit);
                string vDsResult = GetFormatValueString(result.Vds, m_measurementService.PointloadUnit);

                // Unlike the branch without reinforcement, this line also reports V Rd,c max and V
                // d,s.
                stringbuilder.AppendLine($"V Rd,c = {vRdcResult}; V Rd,c max = {vRdcMaxResult}; V d,s = {vDsResult}");
                stringbuilder.AppendLine($"{"ψ"},x = {result.Psi_x:0.0000#}; {"ψ"},y = {result.Psi_y:0.0000#}");

                // AddReinforcement appends to the same builder, so its text ends up in the single
                // WriteFLine call that follows.
                AddReinforcement(stringbuilder);

                fd.WriteFLine(stringbuilder.ToString());
            }
            else
            {
                // With no extra reinforcement, only V Rd,c and the two rotations are printed,
                // followed by AddReinforcement's text.
                stringbuilder.AppendLine(ResultRessource.NoAdditionalShearReinforcementRequired);
                stringbuilder.AppendLine(string.Empty);

                string vRdcResult = GetFormatValueString(result.VRdc[0], m_measurementService.PointloadUnit);
                stringbuilder.AppendLine($"V Rd,c = {vRdcResult}");
                stringbuilder.AppendLine($"{"ψ"},x = {result.Psi_x:0.0000#}; {"ψ"},y = {result.Psi_y:0.0000#}");

                AddReinforcement(stringbuilder);

                fd.WriteFLine(stringbuilder.ToString());
            }

            // The rotation warning applies only to ground slabs and single foundations.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate)
            {
                // The warning uses the larger of the two rotations. For example, ψx = 0.006 and ψy
                // = 0.0075 give a maximum of 0.0075, which is ≤ 0.008, so the line is written as a
                // separate bold line in the ARGB colour #FFFF5100.
                if (Math.Max(result.Psi_x, result.Psi_y) <= 0.008)
                {
                    stringbuilder.AppendLine("");
                    fd.WriteFLine(string.Format(ResultRessource.TheSlabRotationAtFailureX1IsSmallerThanX00, 0.008, "ψ"), "#FFFF5100", true);
                }
            }

            fd.ExitFlowDocument();

            var blocks = fd.Blocks;
            for (int i = 0; i <= blocks.GetUpperBound(0); i++)
                resultFlowDocument.Blocks.Add(blocks[i]);
        }

        private void Refreshing_HDBS()
        {
            // When the results do not implement ISIA262_2013ResultHDBS, the method returns before
            // anything is added to the document.
            var result = position.Results as ISIA262_2013ResultHDBS;
            if (result == null)
                return;

            var fd = new FlowDocumentFormatTextCreator("Blue");
            fd.InitFlowDocument();

            var stringbuilder = new StringBuilder();
            // The && operators bind tighter than ||. An end support checks only the Right side,
            // and intermediate supports check either side. Any other support type falls through to
            // the no-reinforcement branch.
            if (position.Common.SupportType == ESupportType.EndSupport && result.Right.IsReinforcementNessessary ||
                position.Common.SupportType == ESupportType.IntermediatesSupports && (result.Left.IsReinforcementNessessary || result.Right.IsReinforcementNessessary))
            {
                // Left-side text and the side separators are added only for intermediate supports.
                // An end support reports the Right side alone.
                if (position.Common.SupportType == ESupportType.IntermediatesSupports)
                {
                    stringbuilder.AppendLine($"------------------ {HDB_SRessource.LeftSide} ------------------");

                    if (result.Left.IsReinforcementNessessary)
                    {
                        stringbuilder.AppendLine($"{result.Left.SumElementsCount} x {result.Left.SumElements} ({"ex"} = {result.Left.sa} {m_measurementService.MainLinearUnit.Symbol}; {"ey"} = {result.Left.sb} {m_measurementService.MainLinearUnit.Symbol})");
                        stringbuilder.AppendLine(string.Empty);
                        // InputVd prints Vd, VRd,c, VRd,s, VRd,c,max and A,s,Vd. InputAswReq omits
                        // Vd and A,s,Vd. Any other input type adds no values.
                        switch (position.Common.ShearReinforcementInputType)
                        {
                            case EShearReinforcementInputType.InputVd:
                                // The "0.##" format drops trailing zeros. For example, 12.345
                                // prints as 12.35 and 12 prints as 12.
                                stringbuilder.Append($"Vd = {result.Left.Vd:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                stringbuilder.Append($"VRd,c = {result.Left.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                stringbuilder.Append($"VRd,s = {result.Left.VRds:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                stringbuilder.Append($"VRd,c,max = {result.Left.VRdc_max:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                // The "0" format rounds the steel area to whole mm².
                                stringbuilder.Append($"A,s,Vd = {result.Left.AsVd:0} {Surface.mm2.Symbol}");
                                break;

                            case EShearReinforcementInputType.InputAswReq:
                                stringbuilder.Append($"VRd,c = {result.Left.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                stringbuilder.Append($"VRd,s = {result.Left.VRds:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                stringbuilder.Append($"VRd,c,max = {result.Left.VRdc_max:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                                break;
                        }

                        // When reinforcement is needed outside the area, the left-side text is
                        // written first, then the red warning. The builder is then emptied so that
                        // the right-side text starts fresh. Otherwise the text stays in the
                        // builder and is written together with the right side.
                        if (result.Left.IsShearReinforcementRequiredOutsideOfTheArea)
                        {
                            fd.WriteFLine(stringbuilder.ToString());
                            fd.WriteFLine(HDB_SRessource.OutsideOfTheAreaReinforcementIsRequired, "Red", true);
                            stringbuilder.Length = 0;
                        }
                        else
                        {
                            stringbuilder.AppendLine(string.Empty);
                            stringbuilder.AppendLine(string.Empty);
                        }
                    }
                    else
                    {
                        stringbuilder.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                        stringbuilder.AppendLine(string.Empty);
                        stringbuilder.AppendLine($"VRd,c = {result.Left.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol}");
                    }

                    stringbuilder.AppendLine(string.Empty);
                    stringbuilder.AppendLine($"------------------ {HDB_SRessource.RightSide} ------------------");
                }

                // The right side uses the same layout as the left. Here the text is always written
                // before the outside-area warning.
                if (result.Right.IsReinforcementNessessary)
                {
                    stringbuilder.AppendLine($"{result.Right.SumElementsCount} x {result.Right.SumElements} ({"ex"} = {result.Right.sa} {m_measurementService.MainLinearUnit.Symbol}; {"ey"} = {result.Right.sb} {m_measurementService.MainLinearUnit.Symbol})");
                    stringbuilder.AppendLine(string.Empty);
                    switch (position.Common.ShearReinforcementInputType)
                    {
                        case EShearReinforcementInputType.InputVd:
                            stringbuilder.Append($"Vd = {result.Right.Vd:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"VRd,c = {result.Right.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"VRd,s = {result.Right.VRds:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"VRd,c,max = {result.Right.VRdc_max:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"A,s,Vd = {result.Right.AsVd:0} {Surface.mm2.Symbol}");
                            break;

                        case EShearReinforcementInputType.InputAswReq:
                            stringbuilder.Append($"VRd,c = {result.Right.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"VRd,s = {result.Right.VRds:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            stringbuilder.Append($"VRd,c,max = {result.Right.VRdc_max:0.##} {m_measurementService.PointloadUnit.Symbol};   ");
                            break;
                    }

                    // This write also includes any left-side text still in the builder.
                    fd.WriteFLine(stringbuilder.ToString());

                    if (result.Right.IsShearReinforcementRequiredOutsideOfTheArea)
                    {
                        fd.WriteFLine(HDB_SRessource.OutsideOfTheAreaReinforcementIsRequired, "Red", true);
                    }
                }
                else
                {
                    stringbuilder.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                    stringbuilder.AppendLine(string.Empty);
                    stringbuilder.Append($"VRd,c = {result.Right.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol}");

                    fd.WriteFLine(stringbuilder.ToString());
                }
            }
            else
            {
                // No reinforcement is needed on any checked side. Only VRd,c is listed, per side
                // for intermediate supports and for the Right side otherwise.
                stringbuilder.AppendLine(HDB_SRessource.NoAdditionalShearReinforcementRequired);
                stringbuilder.AppendLine(string.Empty);

                if (position.Common.SupportType == ESupportType.IntermediatesSupports)
                {
                    stringbuilder.AppendLine($"------------------ {HDB_SRessource.LeftSide} ------------------");
                    stringbuilder.AppendLine($"VRd,c = {result.Left.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol}");
                    stringbuilder.AppendLine(string.Empty);
                    stringbuilder.AppendLine($"------------------ {HDB_SRessource.RightSide} ------------------");
                    stringbuilder.Append($"VRd,c = {result.Right.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol}");
                }
                else
                {
                    stringbuilder.Append($"VRd,c = {result.Right.VRdc:0.##} {m_measurementService.PointloadUnit.Symbol}");
                }

                fd.WriteFLine(stringbuilder.ToString());
            }

            fd.ExitFlowDocument();

            var blocks = fd.Blocks;
            for (int i = 0; i <= blocks.GetUpperBound(0); i++)
                resultFlowDocument.Blocks.Add(blocks[i]);
        }

        public override void RefreshErrorMessages(FlowDocumentFormatTextCreator fd)
        {
            // HDBS positions get no error lines from this method.
            if (position.IsHDBS) return;
            
            var result = position.Results as SIA2622013CalculationResult;
            if (result == null)
                return;

            // ErrorID is compared with ErrorCodes values cast to int. An ID that matches no case
            // writes nothing.
            switch (result.ErrorID)
            {
                case (int)ErrorCodes.sintxaxy126:
                    fd.WriteFLine($"s int,x > ax", "Red", false);
                    break;

                case (int)ErrorCodes.sintxay126:
                    fd.WriteFLine($"s int,y > ay", "Red", false);
                    break;

                case (int)ErrorCodes.sintxyaxy126:
                    fd.WriteFLine($"s int,x > ax; s int,y > ay", "Red", false);
                    break;

                case (int)ErrorCodes.Median:
                    fd.WriteFLine(ResultRessource.TheCollapseReinforcementIsNotSpreadWideEnough, "Red", false);
                    break;
            }
        }
    }
}
