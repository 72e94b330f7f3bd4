/*
 * Builds the text of the specific-results tab for a punching-shear position and appends it, as
 * parsed blocks, to resultFlowDocument. Refreshing picks one path from the runtime type of
 * position.Results, in this order: the Pririra IETAResults/IETADResults interfaces, a SOLRITO
 * ETACalculationResult (or the static part of an ETADCalculationResult), the HdbZ interfaces, and
 * finally Refreshing_HDBS. Each path opens a FlowDocumentFormatTextCreator, has a Generating...
 * helper fill a StringBuilder and flush it as one paragraph, and repeats this for a seismic part
 * when one exists. It then closes the document and copies its blocks into resultFlowDocument.
 * Error text is written only for the Pririra family.
 */
using System.Linq;
using System.Text;
using System.Windows.Documents;
using Pririra.Contracts;
using SOLRITO.Contracts.Calculation.Perimeter;
using SOLRITO.ViewModel.Ressource;
using SOLRITO.Results; //namespace for calculation result

namespace SOLRITO.ViewModel.InfoArea.SpecificResults
{
    /// <summary>
    /// Reads position, m_measurementService and resultFlowDocument without declaring them, so they
    /// come from EC2SpecificResults; every path writes into that document instead of returning
    /// text.
    /// </summary>
    class ETASpecificResults : EC2SpecificResults
    {
        #region Constructor

        /// <summary>
        /// The document is only handed on to the EC2SpecificResults constructor; this class adds no
        /// state of its own.
        /// </summary>
        public ETASpecificResults(FlowDocument resultFlowDocument)
            : base(resultFlowDocument)
        {

        }
        #endregion
        #region Methods and Events
        /// <summary>
        /// refreshes the results for the info results tab
        /// </summary>
        public override void Refreshing()
        {
            // The Pririra interfaces are tested first, so a result implementing them never
            // reaches the HDB or HdbZ branches below.
            if (position.Results is IETAResults 
                || position.Results is IETADResults)
            {
                Refreshing_Pririra();
                return;
            }

            // A plain ETA result is used directly; otherwise the next statement tries the
            // StaticResults of an ETAD result, which stays null if it is not an
            // ETACalculationResult.
            SOLRITO.Results.ETACalculationResult results = position.Results as ETACalculationResult;

            if (results == null)
                results = (position.Results as ETADCalculationResult) != null
                ? (position.Results as ETADCalculationResult).StaticResults as ETACalculationResult
                : null;

            // The HdbZ interfaces are checked only after both SOLRITO casts have failed, so a
            // SOLRITO result never reaches Refreshing_HDBZ.
            if (results == null
                && (position.Results is HdbZ.Contracts.IETAResults
                || position.Results is HdbZ.Contracts.IETADResults ))
            {
                Refreshing_HDBZ();
                return;
            }

            // Anything still unresolved goes to Refreshing_HDBS, including an ETAD result whose
            // StaticResults is not an ETACalculationResult.
            if (results == null)
            {
                Refreshing_HDBS();
                return;
            }


            //generate text results
            FlowDocumentFormatTextCreator fd = new FlowDocumentFormatTextCreator("Blue");
            // InitFlowDocument empties the creator's buffer and opens the FlowDocument root, so it
            // must come before any Write call.
            fd.InitFlowDocument();

            StringBuilder sb = new StringBuilder();

            // With a seismic part present, the static paragraph gets a heading and typeOutput is
            // false, so the inside/outside types are printed once, under Chosen, from the seismic
            // result rather than in each part.
            if (position.Results is ETADCalculationResult
                && (position.Results as ETADCalculationResult).SeismicResults != null)
            {
                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.StaticCalculation),null);

                // Casting through CalculationDefaultResultBase and back yields the same object as
                // results.
                GeneratingHDBResults((results as CalculationDefaultResultBase) as ETACalculationResult, sb, fd, false);
            }
            else
            {
                GeneratingHDBResults((results as CalculationDefaultResultBase) as ETACalculationResult, sb, fd, true);
            }

            if (position.Results is ETADCalculationResult
                && (position.Results as ETADCalculationResult).SeismicResults != null)
            {
                //2nd part - seismic

                sb = new StringBuilder();

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.SeismicCalculation),null);

                // results now refers to the seismic result, so the Chosen lines below show the
                // types of the seismic calculation.
                results = ((position.Results as ETADCalculationResult).SeismicResults as CalculationDefaultResultBase) as ETACalculationResult;

                GeneratingHDBResults((results as CalculationDefaultResultBase) as ETACalculationResult, sb, fd, false);

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.Chosen), null);

                // GeneratingHDBResults has already flushed sb into a paragraph, and clearing it
                // keeps that text from being written a second time under Chosen.
                sb.Clear();
                sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Inside, (results as CalculationDefaultResultBase).TypeIn));
                sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Outside, (results as CalculationDefaultResultBase).TypeOut));
                fd.WriteFLine(sb.ToString());
            }

            // ExitFlowDocument closes the root element. Blocks then parses the whole buffer and
            // returns an empty array if parsing fails, in which case the loop adds nothing.
            fd.ExitFlowDocument();

            Block[] doc = fd.Blocks;

            // GetUpperBound(0) is Length − 1, so the loop visits every block. For three blocks, i
            // runs 0, 1, 2.
            for (int i = 0; i <= doc.GetUpperBound(0); i++)
            {
                resultFlowDocument.Blocks.Add(doc[i]);
            }
        }

        /// <summary>
        /// Writes one paragraph for an SOLRITO ETA result. If reinforcement is required, it holds
        /// optional type lines, a perimeter line, a resistance line and the reinforcement text.
        /// Otherwise it holds a message that depends on whether a steel shear head is present,
        /// followed by the reinforcement text.
        /// </summary>
        private void  GeneratingHDBResults(ETACalculationResult results, StringBuilder sb, FlowDocumentFormatTextCreator fd,bool typeOutput)
        {
            if ((results as CalculationDefaultResultBase).IsReinforcementRequired)
            {
                if (typeOutput)
                {
                    sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Inside, (results as CalculationDefaultResultBase).TypeIn));
                    sb.AppendLine(string.Format("{0}: {1}", ResultRessource.Outside, (results as CalculationDefaultResultBase).TypeOut));
                }

                // u1 is formatted with the measurement service's format for the main linear unit,
                // while the outer values go through GetFormatValueString.
                string u = results.InnerPerimeter.u1.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit));
                string uReq = GetFormatValueString((results.OuterPerimeter as IOuterPerimeterResultBase).UReq,
                    m_measurementService.MainLinearUnit);
                // If no outer perimeter is required, the required-perimeter value is shown as two
                // dashes followed by the main linear unit's symbol.
                if(!results.IsUaRequired)
                    uReq = string.Format("- - {0}", m_measurementService.MainLinearUnit.Symbol);
                string lsAv = GetFormatValueString((results.OuterPerimeter as IOuterPerimeterResultBase).LsAvailable,
                    m_measurementService.MainLinearUnit);
                // The Available resource text is joined into the format string, giving a line of
                // the form "u / ua = u1 / uReq | Available lw = lsAv".
                sb.AppendLine(string.Format("u / ua = {0} / {1} | " + ResultRessource.Available +
                                            " lw = {2}", u, uReq, lsAv));

                // The three values come from VRdCt, VRdMaxHDB and VEdBetaFactor and are all shown
                // in the point-load unit.
                string vRdc = GetFormatValueString((results as CalculationDefaultResultBase).VRdCt, m_measurementService.PointloadUnit);
                      string vRdmax = GetFormatValueString((results as CalculationDefaultResultBase).VRdMaxHDB, m_measurementService.PointloadUnit);
                string vex = GetFormatValueString((results as CalculationDefaultResultBase).VEdBetaFactor, m_measurementService.PointloadUnit);
                sb.AppendLine(string.Format("VRdc = {0}; VRd,max = {1}; ß × VEd = {2}",
                    vRdc, vRdmax, vex));

                // AddReinforcement writes into the same builder before the flush, so its text ends
                // up in the same paragraph.
                AddReinforcement(sb);
                // WriteFLine inserts the text unescaped into the XAML and wraps it in a span of
                // the creator's colour ("Blue"). Each AppendLine "\r\n" becomes a LineBreak when
                // the buffer is parsed.
                fd.WriteFLine(sb.ToString());
            }
            else
            {
                // A result that has a steel shear head gets the message saying no punching
                // reinforcement is required in addition to that head.
                if (results.SteelShearHead != null)
                    sb.AppendLine(ResultRessource.NoHDBPunchingShearReinforcementRequiredInAdditionToTheSteelshearhead);
                else
                    sb.AppendLine(ResultRessource.NoAdditionalShearReinforcementRequired);

                AddReinforcement(sb);
                fd.WriteFLine(sb.ToString());
            }
        }

        /// <summary>
        /// refreshes the error messages for the specific results tab
        /// </summary>
        public override void RefreshErrorMessages(FlowDocumentFormatTextCreator fd)
        {
            // Only the Pririra family writes error text here; for HDB and HdbZ results nothing is
            // written.
            if (position.Results is IETAResults 
                || position.Results is IETADResults)
            {
                // The Pririra branch is chosen with the same interface test as in Refreshing, so
                // error text and result text come from the same family.
                RefreshErrorMessages_Pririra(fd);
                return;
            }
        }

        #region Pririra

        /// <summary>
        /// Mirrors Refreshing for the Pririra interfaces; the static result is the IETAResults
        /// itself or the StaticResults of an IETADResults.
        /// </summary>
        private void  Refreshing_Pririra()
        {
            IETAResults results = position.Results as IETAResults;
            if (results == null)
                results = (position.Results as IETADResults) != null
                ? (position.Results as IETADResults).StaticResults
                : null;

            //generate text results
            FlowDocumentFormatTextCreator fd = new FlowDocumentFormatTextCreator("Blue");
            fd.InitFlowDocument();

            StringBuilder sb = new StringBuilder();

            if (position.Results is IETADResults
                && (position.Results as IETADResults).SeismicResults !=null)
            {
                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.StaticCalculation),null);

                // As in the SOLRITO path, typeOutput is false when a seismic part follows, so the
                // girder list appears once under Chosen.
                GeneratingFDBResults(results, sb, fd, false);
            }
            else
            {
                GeneratingFDBResults(results, sb, fd,true);
            }

            if (position.Results is IETADResults
                && (position.Results as IETADResults).SeismicResults !=null)
            {
                //2nd part - seismic

                sb = new StringBuilder();

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.SeismicCalculation),null);

                // The seismic result is cast through IResults to IETAResults, and it replaces
                // results for the seismic paragraph and the Chosen list.
                results = ((position.Results as IETADResults).SeismicResults as IResults) as IETAResults;

                GeneratingFDBResults(results, sb, fd,false);

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.Chosen), null);
                sb.Clear();
                // The Chosen paragraph lists the lattice girders of the seismic arrangement.
                NameAndNumberOfLatticeGirders(results, sb);

                fd.WriteFLine(sb.ToString());
            }

            fd.ExitFlowDocument();

            Block[] doc = fd.Blocks;

            for (int i = 0; i <= doc.GetUpperBound(0); i++)
            {
                resultFlowDocument.Blocks.Add(doc[i]);
            }
        }

        /// <summary>
        /// Writes one line of "count x name" entries for the girders in the arrangement. Names are
        /// ordered by the shortest girder that carries them, because Distinct keeps the first
        /// occurrence after the stable OrderBy. Girders A(300), B(200), A(200) sort to B, A, A,
        /// which gives "1 x B; 2 x A".
        /// </summary>
        private void NameAndNumberOfLatticeGirders(IETAResults results, StringBuilder sb)
        {
            string eta = string.Empty;

            var lgList = ((results as IResults)
                .Arrangement.LatticeGirders
                .OrderBy(n => n.Length)
                .Select(m => m.Name)
                .Distinct()).ToList();

            lgList.ForEach(name =>
            {
                // The separator goes only between entries, so an empty girder list appends an
                // empty line.
                if (eta.Length > 0)
                    eta += "; ";                                     

                // Each name is counted with a separate pass over all girders, so duplicates of a
                // name add to its count.
                eta +=
                    string.Format("{0} x {1}",
                    ((results as IResults)
                        .Arrangement.LatticeGirders.Where(k => k.Name == name)).Count(), name);
            });

            sb.AppendLine(eta);
        }

        #endregion

        /// <summary>
        /// Pririra counterpart of GeneratingHDBResults; the resistance line depends on the design
        /// code.
        /// </summary>
        private void GeneratingFDBResults(IETAResults results,StringBuilder sb,
            FlowDocumentFormatTextCreator fd, bool typeOutput)
        {
            // Pririra counterpart of the HDB paragraph. Its perimeter line has no available-length
            // part, and the lattice girder list replaces the inside/outside types.
            if ((results as IResults).IsReinforcementRequired)
            {
                if (typeOutput)
                {
                   NameAndNumberOfLatticeGirders(results, sb);
                }

                string ucrit = results.ucrit.ToString(m_measurementService.Format(
                    m_measurementService.MainLinearUnit));
                string ua = GetFormatValueString(results.ua_req, m_measurementService.MainLinearUnit);
                sb.AppendLine(string.Format("u / ua = {0} / {1}", ucrit, ua));

                string vRdc = GetFormatValueString(results.VRdc, m_measurementService.PointloadUnit);
                string vRdmax = GetFormatValueString(results.VRdc_max, m_measurementService.PointloadUnit);
                string vex = GetFormatValueString(results.VEd_x_BetaFactor, m_measurementService.PointloadUnit);
                // For design code "ETAD" the VRd,max,u0 value is left out. Any other code gives
                // four values, for example "VRdc = a; VRd,max,u0 = b; VRd,max = c; ß × VEd = d".
                if (position.Common.DesignCode == "ETAD")
                {
                    sb.AppendLine(string.Format("VRdc = {0}; VRd,max = {1}; ß × VEd = {2}",
                        vRdc, vRdmax, vex));
                }
                else
                {
                    string vRdmaxu0 = GetFormatValueString(results.VRdmax_u0,
                        m_measurementService.PointloadUnit);

                    sb.AppendLine(string.Format("VRdc = {0}; VRd,max,u0 = {1}; VRd,max = {2}; ß × VEd = {3}",
                        vRdc, vRdmaxu0, vRdmax, vex));
                }

                AddReinforcement(sb);
                fd.WriteFLine(sb.ToString());
            }
            else
            {
                sb.AppendLine(ResultRessource.NoAdditionalShearReinforcementRequired);
                AddReinforcement(sb);
                fd.WriteFLine(sb.ToString());
            }
        }


        /// <summary>
        /// Resolves the static result the same way as Refreshing_Pririra and writes one line for
        /// the listed error IDs; any other ID writes nothing.
        /// </summary>
        private void RefreshErrorMessages_Pririra(FlowDocumentFormatTextCreator fd)
        {
            IETAResults results = position.Results as IETAResults;
            if (results == null)
                results = (position.Results as IETADResults) != null
                ? (position.Results as IETADResults).StaticResults
                : null;
            // ErrorID is read through IResults, the same view used for IsReinforcementRequired.
            switch ((results as IResults).ErrorID)
            {
                case SOLRITO.Results.ErrorCodeCatalog.ShearForcesExceedUpperLimitForVrdMax:
                    string vrdMax = GetFormatValueString(results.VRdc_max, m_measurementService.PointloadUnit);
                    string vex = GetFormatValueString(results.VEd_x_BetaFactor, m_measurementService.PointloadUnit);
                    // The text is inserted raw into XAML, so "&lt;" is written to make the parsed
                    // paragraph show "<".
                    fd.WriteFLine(string.Format("VRd,max = {0} &lt; {1} = ß × VEd", vrdMax, vex));
                    break;
                 case ErrorCodeCatalog.NoSuitableLGArrangementFound:
                    fd.WriteFLine(ResultRessource.CouldNotFindASuitableLatticeGirderArrangement);
                    break;
                case ErrorCodeCatalog.RhoMinMomentsBelow995:
                    // Every colon in the resource text is replaced by "!", not only a trailing
                    // one.
                    fd.WriteFLine(RhoOptionsRequest.ReininforcementRatioDoesNotEnsureMinMoments.Replace(":", "!"));
                    break;
                // Both bond-related IDs share one message, made of two resource texts joined by a
                // space.
                case ErrorCodeCatalog.AdditionalShearReinforcementCanNotBeArrangedBondCanNotBeGuaranteed:
                case ErrorCodeCatalog.AdditionalShearReinforcementCanNotBeArrangedBond:
                    fd.WriteFLine(ResultRessource.TheRequiredAdditionalLatticeGirderCanNotBeArranged
                       + " " + ResultRessource.TheBondCanNotBeGuaranteed);
                    break;              
                case ErrorCodeCatalog.DistanceBeetweenReinforcmentLinesGreaterThanDMax:
                    string lsUsed = GetFormatValueString(results.OuterPerimeter.LsReq,
                        m_measurementService.MainLinearUnit);
                    // The limit shown is ten times d_crit. With d_crit = 20 the right side shows
                    // 200, and "&gt;" renders as ">".
                    string d = GetFormatValueString(results.d_crit * 10, m_measurementService.MainLinearUnit);
                    fd.WriteFLine(string.Format("ls,req = {0} &gt; {1} = 10 × d", lsUsed, d));
                    break;
                case ErrorCodeCatalog.HdBLargerThenMaxplate:
                    // The permissible height is slab h minus Co minus Cu, all read in mm. For h =
                    // 250, Co = 30 and Cu = 25 the message shows 195.
                    fd.WriteFLine(
                        string.Format(ResultRessource.TheRequiredLatticeGirderHeightOf0MmExceedsTheMaxPermissible,
                            position.Geometry.Slab.h[SellaVia.Measurement.Linear.mm] - position.Geometry.Slab.Co[SellaVia.Measurement.Linear.mm] - position.Geometry.Slab.Cu[SellaVia.Measurement.Linear.mm]));
                    break;
                case ErrorCodeCatalog.RhoGreaterThanMaxRho:
                    fd.WriteFLine(
                        string.Format(ResultRessource.TheMaxAllowableReinforcementRatioOf0WasExceeded,
                            (results as SOLRITO.Contracts.IReinforcementRatioResult).MaxRho));
                    break;
            }
        }



        #endregion
        /// <summary>
        /// Mirrors Refreshing for HdbZ results. Unlike Refreshing_Pririra, it returns with nothing
        /// written when no static result can be found.
        /// </summary>
        private void Refreshing_HDBZ()
        {
            HdbZ.Contracts.IETAResults results = position.Results as HdbZ.Contracts.IETAResults;

            if (results == null)
                results = (position.Results as HdbZ.Contracts.IETADResults) != null
                ? (position.Results as HdbZ.Contracts.IETADResults).StaticResults
                : null;

            if (results == null)
                return;

            //generate text results
            FlowDocumentFormatTextCreator fd = new FlowDocumentFormatTextCreator("Blue");
            fd.InitFlowDocument();

            StringBuilder sb = new StringBuilder();

            if (position.Results is HdbZ.Contracts.IETADResults  
                && (position.Results as HdbZ.Contracts.IETADResults).SeismicResults != null)
            {
                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.StaticCalculation), null);

                GeneratingHDBZResults(results, sb, fd, false);
            }
            else
            {
                GeneratingHDBZResults(results, sb, fd,true);
            }

            if (position.Results is HdbZ.Contracts.IETADResults   
                && (position.Results as HdbZ.Contracts.IETADResults).SeismicResults !=null)
            {
                //2nd part - seismic

                sb = new StringBuilder();

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.SeismicCalculation), null);

                results = ((position.Results as HdbZ.Contracts.IETADResults).SeismicResults as HdbZ.Contracts.IResults) as HdbZ.Contracts.IETAResults;

                GeneratingHDBZResults(results, sb, fd, false);

                fd.WriteFTextBlock(string.Format("{0}:", ResultRessource.Chosen), null);
                sb.Clear();
                // The Chosen line multiplies the element count by the first element's ElementName
                // only: six elements give "6 x name of element 0". A null or empty element list
                // still writes an empty paragraph.
                if (results.Arrangement?.Elements != null && results.Arrangement.Elements.Count > 0)
                {
                    sb.AppendLine(string.Format("{0} x {1}", results.Arrangement.Elements.Count,
                        (results.Arrangement.Elements[0] as HdbZ.Contracts.ISimpleHDBZPosition).ElementName));
                }

                fd.WriteFLine(sb.ToString());
            }

            fd.ExitFlowDocument();

            Block[] doc = fd.Blocks;

            for (int i = 0; i <= doc.GetUpperBound(0); i++)
            {
                resultFlowDocument.Blocks.Add(doc[i]);
            }
        }
        /// <summary>
        /// HdbZ counterpart of the HDB paragraph. VRdc and VRd,max come from the inner perimeter,
        /// and the labels read uout,prov and ls,prov.
        /// </summary>
        private void GeneratingHDBZResults(HdbZ.Contracts.IETAResults results, StringBuilder sb,
            FlowDocumentFormatTextCreator fd, bool typeOutput)
        {
            if (results.IsReinforcementRequired)
            {
                if (typeOutput)
                {
                    // The null-conditional chain stops a missing arrangement or element list from
                    // throwing before the count is read.
                    if (results?.Arrangement?.Elements != null &&  results.Arrangement.Elements.Count > 0)
                    {
                        sb.AppendLine(string.Format("{0} x {1}", results.Arrangement.Elements.Count, 
                            (results.Arrangement.Elements[0] as HdbZ.Contracts.ISimpleHDBZPosition).ElementName));
                    }
                    
                }

                string u = results.InnerPerimeter.u1.ToString(m_measurementService.Format(m_measurementService.MainLinearUnit));
                string uReq = GetFormatValueString(results.OuterPerimeter.UReq, m_measurementService.MainLinearUnit);
                // As in the HDB path, an outer perimeter that is not required is shown as dashes
                // with the unit symbol.
                if( ! results.IsUaRequired)
                    uReq = string.Format("- - {0}", 
                        m_measurementService.MainLinearUnit.Symbol);
                string lsAv = GetFormatValueString(results.OuterPerimeter.LsAvailable, m_measurementService.MainLinearUnit);
                sb.AppendLine(string.Format("u / uout,prov = {0} / {1} | " + ResultRessource.Available +
                                            " ls,prov = {2}", u, uReq, lsAv));

                string vRdc = GetFormatValueString(results.InnerPerimeter.VRdc, 
                    m_measurementService.PointloadUnit);
                string vRdmax = GetFormatValueString(results.InnerPerimeter.VRdmax,
                    m_measurementService.PointloadUnit);
                string vex = GetFormatValueString(results.VEd_x_BetaFactor, m_measurementService.PointloadUnit);
                sb.AppendLine(string.Format("VRdc = {0}; VRd,max = {1}; ß × VEd = {2}", 
                    vRdc, vRdmax, vex));

                AddReinforcement(sb);
                fd.WriteFLine(sb.ToString());
            }
            else
            {
                sb.AppendLine(ResultRessource.NoAdditionalShearReinforcementRequired);
                AddReinforcement(sb);
                fd.WriteFLine(sb.ToString());
            }
        }
    }
}
