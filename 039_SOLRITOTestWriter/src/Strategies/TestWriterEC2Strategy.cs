/*
 * Generates the source text of a script-style test for the EC2 punching calculation. The text
 * holds input assignments describing the current position, a call that starts the calculation,
 * then Assert.AreEqual lines whose expected values are read from the calculation now in memory.
 * CreateTest sets the order, pulling input blocks from the base class, from the overrides here
 * (Loads, Column) and from BondProof, and writes everything into the inherited builder sb. Some
 * blocks are written only for certain slab types or only when the load increase provider is an EC2
 * one. Each matching input and assert block tests the same condition, so every asserted value has
 * its input present.
 */
using SOLRITO.Calculation.Kernel;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Measurement;
using System.Linq;
using System.Text;

namespace SOLRITO.TestWriter.Strategies
{
    class TestWriterEC2Strategy : TestWriterStrategyBase
    {
        public TestWriterEC2Strategy(SOLRITO.Contracts.IApplicationService serviceContainer) : base(serviceContainer)
        { }

        /// <summary>
        /// Builds the full test in a fixed order: inputs, then Calculation.Start(), then asserts,
        /// then End Sub. Expected values come from the calculation that already ran in this
        /// process, so this must run after a calculation whose strategy is an Ec2FraCalculation,
        /// because calc is the result of an as cast and every assert dereferences it. Text goes
        /// into the inherited sb, which this method does not clear before writing.
        /// </summary>
        protected override string CreateTest()
        {
            sb.Append(Header($"{position.Common.DesignCode}Test"));
            sb.Append(Slab());
            sb.Append(Column());
            sb.AppendLine("'Stützweiten");
            // Spans are read in cm, the same unit the generated assignment names, so the script
            // and the source agree without conversion.
            sb.AppendLine($"Pos.Geometry.Slab.lx(Linear.cm) = { position.Geometry.Slab.get_LX(Linear.cm).ToString(ci)}");
            sb.AppendLine($"Pos.Geometry.Slab.ly(Linear.cm) = { position.Geometry.Slab.get_LY(Linear.cm).ToString(ci)}");
            sb.AppendLine();
            sb.Append(SlabType());
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());

            sb.Append(StudRails());

            // The bond proof input block is written only for prefabricated slabs; the matching result
            // block below uses the same condition.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab)
            {
                sb.Append(BondProof());
            }

            sb.Append(Openings());

            sb.AppendLine("'Optionen Lasterhöhungsfaktor");
            sb.AppendLine("Dim PerimeterOptions As IPerimeterOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            // The option is read from the current position and written back through the script, so
            // the rerun uses the same inner perimeter setting.
            var option = position.Loads.StaticLoad.CalcOptions.GetCalcOption<IPerimeterOption>();
            sb.AppendLine($"PerimeterOptions.InnerOptions = {option.InnerOptions}");
            sb.AppendLine();
            // The model must be assigned before Calculation.Start() so that the script calculates
            // the position built by the lines above.
            sb.AppendLine("ViewController.Model = Pos");
            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();
            sb.AppendLine("Dim EC2 As Ec2FraCalculation = CType(Calculation.CalculationStrategy, Ec2FraCalculation)");
            sb.AppendLine();
            sb.AppendLine("'Eingabewerte");
            // The script's EC2 variable is cast to the same strategy type, so each assert pairs a
            // value from this calc with the same member recalculated by the script.
            var calc = (CalculationService.CalculationStrategy as Calculation.Kernel.Ec2FraCalculation);
            // Both sides are scaled by the same factor, so the 0.0001 tolerance applies in the
            // labelled unit: a VEd of 350000 is written as 350 and compared with EC2.VEd / 1000.
            sb.AppendLine($"Assert.AreEqual({(calc.VEd / 1000.0).ToString(ci)}, EC2.VEd / 1000, 0.0001) '[kN]");
            // Soil pressure and the critical area are asserted only for bottom plates and single foundations,
            // matching the Sigma0 input that Loads writes under the same condition.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // SIGMA_0 is multiplied, not divided, by 1000 on both sides to reach the kN/m²
                // label, so 0.15 becomes 150.
                sb.AppendLine($"Assert.AreEqual({(calc.SIGMA_0 * 1000.0).ToString(ci)}, EC2.SIGMA_0 * 1000, 0.0001) '[kN/m²]");
            }
            sb.AppendLine($"Assert.AreEqual({calc.BetaFak.ToString(ci)}, EC2.BetaFak, 0.0001)");
            sb.AppendLine($"Assert.AreEqual({calc.h.ToString(ci)}, EC2.h, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.dm.ToString(ci)}, EC2.dm, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.a.ToString(ci)}, EC2.a, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.b.ToString(ci)}, EC2.b, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.c.ToString(ci)}, EC2.c, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.e.ToString(ci)}, EC2.e, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.co.ToString(ci)}, EC2.co, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.cu.ToString(ci)}, EC2.cu, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.lx.ToString(ci)}, EC2.lx, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.ly.ToString(ci)}, EC2.ly, 0.0001) '[mm]");
            // Text values are wrapped in escaped quotes so the script compares strings, and they
            // are written without ci.
            sb.AppendLine($"Assert.AreEqual(\"{calc.Beton}\", EC2.Beton)");
            sb.AppendLine($"Assert.AreEqual({calc.roh.ToString(ci)}, EC2.roh, 0.0001) '[%]");
            sb.AppendLine();

            // The service is looked up through the ApplicationServices singleton rather than the
            // constructor's container. The is pattern below rejects a null lookup as well as a
            // provider of another kind, and in either case no load increase block is written.
            var ttt = (ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService))) as ILoadIncreaseService;
            if (ttt is ILoadIncreaseService LoadIncreaseService && LoadIncreaseService.LoadIncreaseProvider is ILoadIncreaseEC2 loadIncreaseEC2)
            {
                sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                sb.AppendLine("Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService)");
                sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseEC2 = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseEC2)");

                // Refresh is written before the asserts, so the script's provider recalculates kx,
                // ky, W1x, W1y and the load increase from the moments that Loads wrote as inputs
                // under the same provider check.
                sb.AppendLine("loadIncreaseCalcualtion.Refresh()");

                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_Mx(SellaVia.Measurement.PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");

                sb.AppendLine($"Assert.AreEqual({loadIncreaseEC2.kx.ToString(ci)}, loadIncreaseCalcualtion.kx, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseEC2.ky.ToString(ci)}, loadIncreaseCalcualtion.ky, 0.0001)");
                // The provider's indexer taking a Surface unit supplies the expected value that
                // the script reads through W1x.
                sb.AppendLine($"Assert.AreEqual({loadIncreaseEC2[SellaVia.Measurement.Surface.cm2].ToString(ci)}, loadIncreaseCalcualtion.W1x(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseEC2.get_W1y(SellaVia.Measurement.Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1y(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseEC2.LoadIncrease.ToString(ci)}, loadIncreaseCalcualtion.LoadIncrease, 0.0001)");
                sb.AppendLine($"");
            }

            sb.AppendLine("'Ergebisse");
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // Acrit is divided by 100 on both sides to reach the cm² label, so 250000 becomes
                // 2500.
                sb.AppendLine($"Assert.AreEqual({(calc.Acrit / 100.0).ToString(ci)}, EC2.Acrit / 100, 0.0001) '[cm²]");
                sb.AppendLine();
            }
            sb.AppendLine("'innerer Rundschnitt");
            sb.AppendLine($"Assert.AreEqual({calc.U0.ToString(ci)}, EC2.U0, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.ucrit.ToString(ci)}, EC2.ucrit, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({calc.kappa.ToString(ci)}, EC2.kappa, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({(calc.VEd / 1000.0).ToString(ci)}, EC2.VEd / 1000, 0.0001) '[kN]");
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                sb.AppendLine($"Assert.AreEqual({(calc.VRdC11 / 1000.0).ToString(ci)}, EC2.VRdC11 / 1000, 0.0001) '[kN]");
            }
            sb.AppendLine($"Assert.AreEqual({(calc.VRd_max_HDB / 1000.0).ToString(ci)}, EC2.VRd_max_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine("");
            sb.AppendLine("'äußerer Rundschnitt");
            sb.AppendLine($"Assert.AreEqual({calc.vRd_ct_m_crit.ToString(ci)}, EC2.vRd_ct_m_crit, 0.0001) '[kN]");
            // Dividing by 10 on both sides moves these lengths to the cm label, so 1234 becomes
            // 123.4.
            sb.AppendLine($"Assert.AreEqual({(calc.ua_HDB / 10.0).ToString(ci)}, EC2.ua_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine($"Assert.AreEqual({(calc.erf_ls_HDB / 10.0).ToString(ci)}, EC2.erf_ls_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine("");
            sb.AppendLine($"Assert.AreEqual({(calc.VRd_ct_a_HDB / 1000.0).ToString(ci)}, EC2.VRd_ct_a_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(calc.VRd_sy / 1000.0).ToString(ci)}, EC2.VRd_sy / 1000, 0.0001) '[kN]");
            sb.AppendLine("");
            sb.AppendLine("'Typen");
            // Elementanzahl is written without ci and compared without a tolerance, so it is
            // checked as an exact value.
            sb.AppendLine($"Assert.AreEqual({calc.Elementanzahl.ToString()}, EC2.Elementanzahl)");
            sb.AppendLine($"Assert.AreEqual(\"{calc.TypInnen}\", EC2.TypInnen)");
            sb.AppendLine($"Assert.AreEqual(\"{calc.TypAussen}\", EC2.TypAussen)");
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab)
            {
                // AppendLine adds one more line break after the returned block.
                sb.AppendLine(BondProofResults());
            }
            sb.AppendLine();
            sb.AppendLine("End Sub");

            return sb.ToString();
        }

        /// <summary>
        /// Writes the load inputs into its own builder and returns them. VEd and the load increase
        /// percentage are always written. The moments are written only when the load increase
        /// provider is an EC2 one, which is the same test that guards the moment asserts in
        /// CreateTest. Sigma0 is written only for bottom plates and single foundations.
        /// </summary>
        protected override string Loads()
        {
            StringBuilder text = new StringBuilder();
            text.AppendLine("'Belastung und Lasterhöhung");
            text.AppendLine($"Pos.Loads.StaticLoad.VEd(PointLoad.kN) = {position.Loads.StaticLoad.get_VEd(SellaVia.Measurement.Pointload.kN).ToString(ci)}");
            text.AppendLine($"Pos.Loads.StaticLoad.LoadIncreasePercent = {position.Loads.StaticLoad.LoadIncreasePercent.ToString(ci)}");
            var LoadIncreaseService = (ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService))) as ILoadIncreaseService;
            if (LoadIncreaseService is ILoadIncreaseService && LoadIncreaseService.LoadIncreaseProvider is ILoadIncreaseEC2 loadincreaseEC2)
            {
                text.AppendLine($"Pos.Loads.StaticLoad.Mx(PointMoment.kNm) = {position.Loads.StaticLoad.get_Mx(SellaVia.Measurement.PointMoment.kNm).ToString(ci)}");
                text.AppendLine($"Pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = {position.Loads.StaticLoad.get_M_Y(SellaVia.Measurement.PointMoment.kNm).ToString(ci)}");
            }
            text.AppendLine();
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                text.AppendLine("'Bodenpressung");
                text.AppendLine($"Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = {position.Loads.StaticLoad.get_Sigma0(SellaVia.Measurement.Distributedload.kN_m2).ToString(ci)}");
                text.AppendLine();
            }
            return text.ToString();
        }

        protected override string Column()
        {
            // Starts from the base column text and appends the penetration depth, so the shared
            // column inputs come first.
            StringBuilder column = new StringBuilder(base.Column());
            column.AppendLine("'Stützeneindringtiefe");
            column.AppendLine($"Pos.Geometry.Column.PenetrationDepth(Linear.cm) = {position.Geometry.Column.get_PenetrationDepth(Linear.cm).ToString(ci)}");
            column.AppendLine();
            return column.ToString();
        }

        /// <summary>
        /// Writes the bond proof inputs for prefabricated slabs. The local sb hides the inherited
        /// builder, so nothing here reaches the test until CreateTest appends the returned text.
        /// For each of the two lattice girders, IsCalculated decides the rest: when true the girder
        /// type and geometry are written, and when false only vRdsy. Only the serviceability girder
        /// also gets r.
        /// </summary>
        protected string BondProof()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Verbundnachweis");
            var bondproof = position.LatticeBeam;
            var gs = bondproof.LatticeGriderServiceability;
            var gq = bondproof.LatticeGriderAgainstShear;
            sb.AppendLine("Dim bondProof as BondProof = Pos.LatticeBeam");
            // The enum value's name is appended to EBondProofTypes, so the script refers to the
            // same member by name.
            sb.AppendLine($"bondProof.BoundProofType = EBondProofTypes.{bondproof.BoundProofType.ToString()}");
            sb.AppendLine($"bondProof.DeductibleLoad(Distributedload.kN_m2) = {bondproof.get_DeductibleLoad(SellaVia.Measurement.Distributedload.kN_m2).ToString(ci)}");
            sb.AppendLine("'--- Montagegitterträger");
            sb.AppendLine("Dim LatticeGriderServiceability as ILatticeGrider = bondProof.LatticeGriderServiceability");
            // bool.ToString yields True or False, which the generated script can use directly as a
            // literal.
            sb.AppendLine($"LatticeGriderServiceability.IsCalculated = { gs.IsCalculated.ToString()}");
            if (gs.IsCalculated)
            {
                sb.AppendLine($"LatticeGriderServiceability.LatticeGriderType = SOLRITO.Contracts.ELatticeGriderType.{gs.LatticeGriderType}");
                sb.AppendLine($"LatticeGriderServiceability.ds(Linear.mm) = {gs.get_ds(Linear.mm).ToString(ci)} 'Durchmesser Diagonalstab");
                sb.AppendLine($"LatticeGriderServiceability.b(Linear.mm) = {gs.get_b(Linear.mm).ToString(ci)} 'Abstand der Diagonalgruppen");
                // The indexer taking a Degree unit supplies the value written as Alfa.
                sb.AppendLine($"LatticeGriderServiceability.Alfa(Degree.DEG) = {gs[Degree.DEG].ToString(ci)} 'Neigung der Diagonalen");
                sb.AppendLine($"LatticeGriderServiceability.fyk(Distributedload.MN_m2) = {gs.get_fyk(Distributedload.MN_m2).ToString(ci)} 'Streckgrenze");
                sb.AppendLine($"LatticeGriderServiceability.r(Linear.mm) = {gs.get_r(Linear.mm).ToString(ci)} 'Abstand der Träger");
            }
            else
            {
                sb.AppendLine($"LatticeGriderServiceability.vRdsy(Distributedload.MN_m2) = {gs.get_vRdsy(Distributedload.MN_m2).ToString(ci)} 'VRd, sy");
            }

            sb.AppendLine("'--- Zulagegitterträger");
            sb.AppendLine("Dim LatticeGriderAgainstShear as ILatticeGrider = bondProof.LatticeGriderAgainstShear");
            sb.AppendLine($"LatticeGriderAgainstShear.IsCalculated = { gq.IsCalculated.ToString()}");
            if (gq.IsCalculated)
            {
                sb.AppendLine($"LatticeGriderAgainstShear.LatticeGriderType = SOLRITO.Contracts.ELatticeGriderType.{gq.LatticeGriderType}");
                sb.AppendLine($"LatticeGriderAgainstShear.ds(Linear.mm) = {gq.get_ds(Linear.mm).ToString(ci)} 'Durchmesser Diagonalstab");
                sb.AppendLine($"LatticeGriderAgainstShear.b(Linear.mm) = {gq.get_b(Linear.mm).ToString(ci)} 'Abstand der Diagonalgruppen");
                sb.AppendLine($"LatticeGriderAgainstShear.Alfa(Degree.DEG) = {gq[Degree.DEG].ToString(ci)} 'Neigung der Diagonalen");
                sb.AppendLine($"LatticeGriderAgainstShear.fyk(Distributedload.MN_m2) = {gq.get_fyk(Distributedload.MN_m2).ToString(ci)} 'Streckgrenze");
            }
            else
            {
                sb.AppendLine($"LatticeGriderAgainstShear.vRdsy(Distributedload.MN_m2) = {gq.get_vRdsy(Distributedload.MN_m2).ToString(ci)} 'VRd, sy");
            }
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
