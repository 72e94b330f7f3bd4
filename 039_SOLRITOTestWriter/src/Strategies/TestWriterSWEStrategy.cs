/*
 * Builds the source text of a replay test for an SWE punching calculation. It appends the base
 * strategy's input sections, including stud rails, with the load section supplied by this class's
 * own Loads override. It then writes lines that start the calculation and assert the live
 * SWECalculation's inputs, inner and outer perimeter values and element types against the replay.
 * Expected values come from CalculationService.CalculationStrategy, so the live calculation must
 * have run before CreateTest. Numeric literals are formatted with ci and compared within 0.0001.
 */
using SOLRITO.Calculation.Kernel;
using System;
using System.Linq;
using System.Text;

namespace SOLRITO.TestWriter.Strategies
{
    /// <summary>
    /// Derives from TestWriterStrategyBase directly and overrides both CreateTest and Loads.
    /// </summary>
    class TestWriterSWEStrategy : TestWriterStrategyBase
    {
        public TestWriterSWEStrategy(SOLRITO.Contracts.IApplicationService serviceContainer)
            : base(serviceContainer)
        {

        }

        protected override string CreateTest()
        {
            sb.Append(Header("SWETest"));
            sb.Append(Slab());
            sb.Append(Column());
            sb.Append(SlabType());
            // Through virtual dispatch, this calls the Loads override below, not the base version.
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());
            // Stud rails are written as inputs before Calculation.Start(), so the replay runs with
            // the same elements as the live calculation.
            sb.Append(StudRails());
            sb.Append(Openings());

            // The model is assigned before Start so the replayed calculation runs on the Pos built
            // by the sections above.
            sb.AppendLine("ViewController.Model = Pos");
            sb.AppendLine("Calculation.Start()" );
            sb.AppendLine();
            sb.AppendLine("Dim SWE As SWECalculation = CType(Calculation.CalculationStrategy, SWECalculation)");
            sb.AppendLine();
            sb.AppendLine("'Eingabewerte");

            // cs is the live strategy cast with as; every expected value below is read from it.
            SOLRITO.Calculation.Kernel.SWECalculation cs = CalculationService.CalculationStrategy as SOLRITO.Calculation.Kernel.SWECalculation; 

            sb.AppendLine(String.Format("Assert.AreEqual({0}, SWE.VEd / 1000, 0.0001) '[kN]", (cs.VEd / 1000).ToString(ci)));
            
            sb.AppendLine(String.Format("Assert.AreEqual({0}, SWE.SIGMA_0 * 1000, 0.0001) '[kN/m²]", (cs.SIGMA_0 * 1000).ToString(ci)));
            sb.AppendLine("Assert.AreEqual(" + cs.h.ToString(ci) + ", SWE.h, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.dm.ToString(ci) + ", SWE.dm, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.a.ToString(ci) + ", SWE.a, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.b.ToString(ci) + ", SWE.b, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.c.ToString(ci) + ", SWE.c, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.e.ToString(ci) + ", SWE.e, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.co.ToString(ci) + ", SWE.co, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.cu.ToString(ci) + ", SWE.cu, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(\"" + cs.Beton + "\", SWE.Beton)");
            sb.AppendLine("Assert.AreEqual(" + cs.roh.ToString(ci) + ", SWE.roh, 0.0001) '[%]");
            sb.AppendLine();
            sb.AppendLine("'Ergebisse");

            sb.AppendLine("Assert.AreEqual(" + cs.BetaFak.ToString(ci) + ", SWE.BetaFak, 0.0001)");
            // BetaFak is also asserted as its reciprocal, so 1.15 is written as about 0.869565 and
            // checked against 1/SWE.BetaFak.
            sb.AppendLine("Assert.AreEqual(" + (1 / cs.BetaFak).ToString(ci) + ", 1/SWE.BetaFak, 0.0001)");

            sb.AppendLine("");
            sb.AppendLine("'innerer Rundschnitt");

            sb.AppendLine("Assert.AreEqual(" + (cs.VEd / 1000).ToString(ci) + ", SWE.VEd / 1000, 0.0001) '[kN]");
            sb.AppendLine("Assert.AreEqual(" + cs.ucrit.ToString(ci) + ", SWE.ucrit, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.B_id.ToString(ci) + ", SWE.B_id, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.U1.ToString(ci) + ", SWE.u1, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.fv1_id.ToString(ci) + ", SWE.fv1_id, 0.0001) '[MPa]");
            sb.AppendLine("Assert.AreEqual(" + cs.fv1.ToString(ci) + ", SWE.fv1, 0.0001) '[MPa]");


            sb.AppendLine("Assert.AreEqual(" + (cs.VRd_BHB / 1000).ToString(ci) + ", SWE.VRd_BHB / 1000, 0.0001) '[kN]");

            sb.AppendLine("Assert.AreEqual(" + (cs.VRd_max_HDB / 1000).ToString(ci) + ", SWE.VRd_max_HDB / 1000, 0.0001) '[kN]");


            sb.AppendLine("");
            sb.AppendLine("'äußerer Rundschnitt");
            sb.AppendLine("Assert.AreEqual(" + cs.ua_HDB.ToString(ci) + ", SWE.ua_HDB, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.vorh_ua.ToString(ci) + ", SWE.vorh_ua, 0.0001) '[mm]");

            // These lengths are divided by 10 on both sides for the [cm] label, so 350 becomes 35.
            sb.AppendLine("Assert.AreEqual(" + (cs.erf_ls_HDB / 10).ToString(ci) + ", SWE.erf_ls_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine("Assert.AreEqual(" + (cs.lsExisting / 10).ToString(ci) + ", SWE.lsExisting / 10, 0.0001) '[cm]");
                       

            sb.AppendLine("");
            sb.AppendLine("Assert.AreEqual(" + (cs.VRd_ct_a_HDB / 1000).ToString(ci) + ", SWE.VRd_ct_a_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine("Assert.AreEqual(" + (cs.VRd_sy / 1000).ToString(ci) + ", SWE.VRd_sy / 1000, 0.0001) '[kN]");
 

            sb.AppendLine("");
            sb.AppendLine("'Typen");
            // The element count is compared exactly, with no tolerance; the two type names are
            // written as quoted string literals.
            sb.AppendLine("Assert.AreEqual(" + cs.Elementanzahl.ToString() + ", SWE.Elementanzahl)");
            sb.AppendLine("Assert.AreEqual(\"" + cs.TypInnen + "\", SWE.TypInnen)");
            sb.AppendLine("Assert.AreEqual(\"" + cs.TypAussen + "\", SWE.TypAussen)");

            sb.AppendLine();
            sb.AppendLine("End Sub");
            return sb.ToString();
        }

        /// <summary>
        /// Replaces the base load section: writes VEd in kN and both moments in kNm, then Sigma0 in
        /// kN/m², all formatted with ci.
        /// </summary>
        protected override string Loads()
        {
            StringBuilder sbLoad = new StringBuilder();
            sbLoad.AppendLine("'Belastung und Lasterhöhung");
            sbLoad.AppendLine("Pos.Loads.StaticLoad.VEd(PointLoad.kN) = " + position.Loads.StaticLoad.get_VEd(SellaVia.Measurement.Pointload.kN).ToString(ci));
            sbLoad.AppendLine("pos.Loads.StaticLoad.MX(PointMoment.kNm) = " + position.Loads.StaticLoad.get_Mx(SellaVia.Measurement.PointMoment.kNm).ToString(ci));
            sbLoad.AppendLine("pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = " + position.Loads.StaticLoad.get_M_Y(SellaVia.Measurement.PointMoment.kNm).ToString(ci));
            sbLoad.AppendLine();
            // Both branches write the same Sigma0 assignment; only the script comment differs.
            // 'Bodenpressung is used for bottom plates and single foundations, and 'Verkehrslast
            // for every other slab type.
            if (position.Geometry.Slab.SlabType == Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == Contracts.EnumDictionary.SlabTyp.SingleFoundation)
            {
                sbLoad.AppendLine("'Bodenpressung");
                sbLoad.AppendLine("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = " + position.Loads.StaticLoad.get_Sigma0(SellaVia.Measurement.Distributedload.kN_m2).ToString(ci));
                sbLoad.AppendLine();
            }
            else
            {
                sbLoad.AppendLine("'Verkehrslast");
                sbLoad.AppendLine("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = " + position.Loads.StaticLoad.get_Sigma0(SellaVia.Measurement.Distributedload.kN_m2).ToString(ci));
                sbLoad.AppendLine();
            }
            return sbLoad.ToString();
        }
    }
}
