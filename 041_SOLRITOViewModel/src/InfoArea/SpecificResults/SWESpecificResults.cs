/*
 * Writes the shear-reinforcement result summary for an SWE calculation into the shared header
 * paragraph and appends that paragraph to the flow document. It runs as the Refreshing step of the
 * base Refresh, after the base has loaded the position and confirmed the calculation succeeded.
 * Both the required and the not-required case end with the reinforcement line built by the base.
 */
using SOLRITO.Project;
using System.Text;
using SOLRITO.Results;

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    internal class SWESpecificResults : SpecificResultsBase
    {
        #region Ctor
        public SWESpecificResults(System.Windows.Documents.FlowDocument resultFlowDocument)
            : base(resultFlowDocument)
        {
        }
        #endregion Ctor

        public override void Refreshing()
        {
            paraHeader.Inlines.Clear();
            StringBuilder sbhnl = new StringBuilder();

            SWECalculationResult res = position.Results as SWECalculationResult;
            // Results of another type leave the header empty and add nothing to the document.
            if (res == null) return;
            if (res.IsReinforcementRequired)
            {
                sbhnl.AppendLine(string.Format("{0}: {1}", SOLRITO.ViewModel.Ressource.ResultRessource.Inside ,res.TypeIn));
                sbhnl.AppendLine(string.Format("{0}: {1}", SOLRITO.ViewModel.Ressource.ResultRessource.Outside, res.TypeOut));
                // The critical perimeter value gets only its number format, while the other two
                // values also carry the unit symbol from GetFormatValueString.
                sbhnl.AppendLine(string.Format("u / ua = {0} / {1} | " + SOLRITO.ViewModel.Ressource.ResultRessource.Available + " lw = {2}",
                    res.InnerPerimeter.UCrit.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit)) , 
                    GetFormatValueString(res.OuterPerimeter.UReq, m_measurementService.MainLinearUnit),
                    GetFormatValueString(res.OuterPerimeter.LsAvailable, m_measurementService.MainLinearUnit)));
                string vrdbHB = GetFormatValueString(res.VRdBHB, m_measurementService.PointloadUnit);
                string vrdMaxSOLRITO = GetFormatValueString(res.VRdMaxHDB, m_measurementService.PointloadUnit);
                string vrdCHDB = GetFormatValueString(res.VRdCtAHDB, m_measurementService.PointloadUnit);
                sbhnl.AppendLine(string.Format("VRd,BHB = {0}; VRd,SOLRITO,max = {1}; ß × Vrd,ct,SOLRITO = {2}", vrdbHB, vrdMaxSOLRITO, vrdCHDB));
                AddReinforcement(sbhnl);

                // The whole text goes into one Run; the AppendLine breaks keep the lines apart.
                paraHeader.Inlines.Add(new System.Windows.Documents.Run(sbhnl.ToString()));
                resultFlowDocument.Blocks.Add(paraHeader);
                return;
            }

            sbhnl.AppendLine(Ressource.ResultRessource.NoAdditionalShearReinforcementRequired);
            AddReinforcement(sbhnl);
            paraHeader.Inlines.Add(new System.Windows.Documents.Run(sbhnl.ToString()));
            resultFlowDocument.Blocks.Add(paraHeader);
        }
    }
}
