/*
 * Generates the source of a VB-style unit test for a calculation of type DIN1045_1Calculation. The
 * generated test first rebuilds the current position's inputs, then triggers the calculation, then
 * checks the results with Assert lines. The expected numbers in those Assert lines are read right
 * now from the live calculation objects. CreateTest drives the whole run and appends each piece to
 * the inherited builder sb in a fixed order; BondProof supplies the bond check input block for
 * prefabricated slabs. Numbers are formatted with ci, and each numeric comparison uses a tolerance
 * of 0.0001, so the test passes only while a rerun reproduces the present results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SOLRITO.Calculation.Kernel;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SOLRITO.Results;
using SellaVia.Measurement;

namespace SOLRITO.TestWriter.Strategies
{ 
    /// <summary>
    /// Test writer strategy whose whole output comes from CreateTest; the input sections Header,
    /// Slab, Column and the others are methods not defined in this class.
    /// </summary>
    class TestWriterHDB_DIN_1045_1Strategy : TestWriterStrategyBase
    { 
        public TestWriterHDB_DIN_1045_1Strategy(IApplicationService serviceContainer)
            : base(serviceContainer)
        {
        }

        /// <summary>
        /// Returns the full script text. Order matters because the script runs top to bottom:
        /// inputs and options come before the load increase refresh, the refresh comes before
        /// Calculation.Start(), and HDBDIN is declared only after the start, so every Assert line
        /// must follow it.
        /// </summary>
        protected override string CreateTest()
        {
            sb.Append(Header("HDBDINTest"));
            sb.Append(Slab());
            sb.Append(Column());
            sb.Append(SlabType());
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());
            // The bond check inputs only exist for prefabricated slabs; BondProof casts
            // LatticeBeam to BondProof and would fail for other slab types.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab)
                sb.Append(BondProof());
            sb.Append(StudRails());
            sb.Append(Openings());

            //DIN 4149
            sb.AppendLine("'Erdbeben DIN 4149");
            // The bool goes in through its ToString, so the script receives the literal True or
            // False.
            sb.AppendLine(String.Format("pos.Loads.StaticLoad.IsLoadDin4149 = {0}", position.Loads.StaticLoad.IsLoadDin4149));
            sb.AppendLine();

            //Optionen setzen
            sb.AppendLine("'Optionen Lasterhöhungsfaktor");

            sb.AppendLine("'-innerer Rundschnitt");
            sb.AppendLine("Dim PerimeterOptions As IPerimeterOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            // The option object is fetched in this process so its current InnerOptions and
            // OuterOptions can be copied as literals into the script, which fetches the same
            // option from its own Pos.
            IPerimeterOption perimeterOptions = (IPerimeterOption)position.Loads.StaticLoad.CalcOptions.GetCalcOption<IPerimeterOption>();
            sb.AppendLine(String.Format("PerimeterOptions.InnerOptions = {0}", perimeterOptions.InnerOptions));

            sb.AppendLine("'-äußerer Rundschnitt");
            sb.AppendLine(String.Format("PerimeterOptions.OuterOptions = {0}", perimeterOptions.OuterOptions));
            sb.AppendLine();

            sb.AppendLine("'-äußerer Rundschnitt Dynamik");
            // The script variable PerimeterOptions is reassigned to the dynamic load's option, so
            // only OuterOptions is set for the dynamic case; the inner value written above stays
            // on the static options.
            sb.AppendLine("PerimeterOptions = Pos.Loads.DynamicLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            perimeterOptions = (IPerimeterOption)position.Loads.DynamicLoad.CalcOptions.GetCalcOption<IPerimeterOption>();
            sb.AppendLine(String.Format("PerimeterOptions.OuterOptions = {0}", perimeterOptions.OuterOptions));
            sb.AppendLine();

            sb.AppendLine("ViewController.Model = Pos");

            sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
            // The service is looked up in the writer, not in the script, to decide which load
            // increase lines to emit. When there is no service or no provider, the whole block is
            // skipped and the script calculates without a refresh.
            ILoadIncreaseService lis = ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
            if (lis != null)
            {
                if (lis.LoadIncreaseProvider != null)
                {
                    // Interfaces are matched by their simple name through GetInterface, so a
                    // provider with either one qualifies; the == true adds nothing to the result.
                    if ((lis.LoadIncreaseProvider.GetType().GetInterface(typeof(ILoadIncreaseVocke).Name) != null ||
                      lis.LoadIncreaseProvider.GetType().GetInterface(typeof(ILoadIncreaseBook525).Name) != null) == true)
                    {
                        sb.AppendLine();
                        sb.AppendLine("Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService)");

                        // Inside this block the provider has at least one of the two interfaces,
                        // so lacking the Book525 one means it is a Vocke provider; a provider with
                        // both is declared as ILoadIncreaseBook525.
                        if (lis.LoadIncreaseProvider.GetType().GetInterface("ILoadIncreaseBook525") == null)
                        {
                            sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseVocke = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseVocke)");
                        }
                        else // der Fall, wenn ILoadIncreaseBook525 existiert
                        {
                            sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseBook525 = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseBook525)");
                        }

                        // With IsMoment the script gets both moments in kNm. Otherwise it gets
                        // only the eccentricity eOutOfCenter in cm, so exactly one way of
                        // describing the moment load is set.
                        if (position.Loads.StaticLoad.IsMoment == true)
                        {
                            sb.AppendLine("Pos.Loads.StaticLoad.IsMoment = True");
                            sb.AppendLine("Pos.Loads.StaticLoad.Mx(PointMoment.kNm) = " + position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci));
                            sb.AppendLine("Pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = " + position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci));
                        }
                        else
                        {
                            sb.AppendLine("Pos.Loads.StaticLoad.IsMoment = False");
                            sb.AppendLine("Pos.Loads.StaticLoad.eOutOfCenter(Linear.cm) = " + position.Loads.StaticLoad.get_eOutOfCenter(Linear.cm).ToString(ci));
                        }

                        // Refresh is written after the moment or eccentricity input, so the load
                        // increase is recomputed from those values before Calculation.Start()
                        // runs.
                        sb.AppendLine("loadIncreaseCalcualtion.Refresh()");
                        sb.AppendLine();
                    }
                }

            }

            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();

            //Ergebnisse
            sb.AppendLine("Dim HDBDIN As DIN1045_1Calculation = CType(Calculation.CalculationStrategy, DIN1045_1Calculation)");
            sb.AppendLine();

            //Eingabewerte
            sb.AppendLine("'Eingabewerte");
            // Expected values come from the strategy that CalculationService holds in this process
            // at the time the test is written; the script reads the same members from its own
            // calculation after the start.
            DIN1045_1Calculation hdbDIN = CalculationService.CalculationStrategy as DIN1045_1Calculation;
            // Both sides are divided by 1000 to match the kN label, so the check is the same as on
            // the raw value. For example, VEd = 452300 writes 452.3 (as formatted by ci) against
            // HDBDIN.VEd / 1000, and the tolerance then applies in kN.
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.VEd / 1000, 0.0001) '[kN]", (hdbDIN.VEd / 1000.0).ToString(ci)));
            // SIGMA_0 and, further down, Acrit are asserted only for bottom plates and single
            // foundations.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
                sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.SIGMA_0 * 1000, 0.0001) '[kN/m²]", (hdbDIN.SIGMA_0 * 1000.0).ToString(ci)));
            // These members are written unscaled; the text after the VB comment mark is only a
            // unit label.
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.BetaFak.ToString(ci) + ", HDBDIN.BetaFak, 0.0001)");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.h.ToString(ci) + ", HDBDIN.h, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.dm.ToString(ci) + ", HDBDIN.dm, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.a.ToString(ci) + ", HDBDIN.a, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.b.ToString(ci) + ", HDBDIN.b, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.c.ToString(ci) + ", HDBDIN.c, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.e.ToString(ci) + ", HDBDIN.e, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.co.ToString(ci) + ", HDBDIN.co, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.cu.ToString(ci) + ", HDBDIN.cu, 0.0001) '[mm]");
            // String results are embedded between quotes and compared exactly, without a
            // tolerance.
            sb.AppendLine("Assert.AreEqual(\"" + hdbDIN.Beton + "\", HDBDIN.Beton)");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.roh.ToString(ci) + ", HDBDIN.roh, 0.0001) '[%]");
            sb.AppendLine();

            //Lasterhöhungsfaktor
            if (lis != null)
            {
                // The generated asserts use the script variable loadIncreaseCalcualtion, which
                // exists only if the earlier load increase block was emitted. Both conditions test
                // the same two interfaces and must stay in step.
                if (lis.LoadIncreaseProvider is ILoadIncreaseVocke ||
                     lis.LoadIncreaseProvider is ILoadIncreaseBook525) 
                {
                    ILoadIncreaseVocke loadIncreaseCalcualtion = lis.LoadIncreaseProvider as ILoadIncreaseVocke;

                    sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                    // Mx and M_Y are asserted whether or not IsMoment was set, using the values
                    // the position reports now.
                    sb.AppendLine("Assert.AreEqual(" + position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci) + ", Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                    sb.AppendLine("Assert.AreEqual(" + position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci) + ", Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.get_M(PointMoment.kNm).ToString(ci) + ", loadIncreaseCalcualtion.M(PointMoment.kNm), 0.0001) '[kNm]");
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.get_lcx(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lcx(Linear.cm), 0.0001) '[cm]");
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.get_lcy(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lcy(Linear.cm), 0.0001) '[cm]");
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.get_lc(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lc(Linear.cm), 0.0001) '[cm]");
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.get_e(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.e(Linear.cm), 0.0001) '[cm]");

                    // LoadIncrease is written unscaled; the unit text is only a VB comment and
                    // plays no part in the check.
                    sb.AppendLine("Assert.AreEqual(" + loadIncreaseCalcualtion.LoadIncrease.ToString(ci) + ", loadIncreaseCalcualtion.LoadIncrease, 0.0001) '[cm]");
                    sb.AppendLine();
                }
            }

            //Ergebisse
            sb.AppendLine("'Ergebisse");
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // Acrit is divided by 100 on both sides for the cm² label; for example, 250000
                // becomes 2500.
                sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.Acrit / 100, 0.0001) '[cm²]", (hdbDIN.Acrit / 100.0).ToString(ci)));
                sb.AppendLine();
            }

            //innerer Rundschnitt
            sb.AppendLine("'innerer Rundschnitt");
            // ucrit, dui and kappa are compared unscaled, and VEd is asserted a second time in
            // this group with the same /1000 scaling.
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.ucrit.ToString(ci) + ", HDBDIN.ucrit, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.dui.ToString(ci) + ", HDBDIN.dui, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.kappa.ToString(ci) + ", HDBDIN.kappa, 0.0001) '[mm]");
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.VEd / 1000, 0.0001) '[kN]", (hdbDIN.VEd / 1000.0).ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.VRd_max_HDB / 1000, 0.0001) '[kN]", (hdbDIN.VRd_max_HDB / 1000.0).ToString(ci)));
            sb.AppendLine();

            //äußerer Rundschnitt
            sb.AppendLine("'äußerer Rundschnitt");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.vRd_ct_m_crit.ToString(ci) + ", HDBDIN.vRd_ct_m_crit, 0.0001) '[kN/m]");
            // ua_HDB and erf_ls_HDB are divided by 10 on both sides for the cm label, so 1234.5
            // becomes 123.45, while dua stays in mm.
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.ua_HDB / 10, 0.0001) '[cm]", (hdbDIN.ua_HDB / 10.0).ToString(ci)));
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.dua.ToString(ci) + ", HDBDIN.dua, 0.0001) '[mm]");
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.erf_ls_HDB / 10, 0.0001) '[cm]", (hdbDIN.erf_ls_HDB / 10.0).ToString(ci)));
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.BETA_red.ToString(ci) + ", HDBDIN.BETA_red, 0.0001) '[-]");
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.ka.ToString(ci) + ", HDBDIN.ka, 0.0001) '[-]");
            sb.AppendLine();
            // VRd_ct_a_HDB and VRd_sy use the same /1000 scaling as VEd.
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.VRd_ct_a_HDB / 1000, 0.0001) '[kN]", (hdbDIN.VRd_ct_a_HDB / 1000.0).ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, HDBDIN.VRd_sy / 1000, 0.0001) '[kN]", (hdbDIN.VRd_sy / 1000.0).ToString(ci)));
            sb.AppendLine();

            //Typen
            sb.AppendLine("'Typen");
            // Elementanzahl is written with a plain ToString and compared exactly; the two type
            // names are quoted strings.
            sb.AppendLine("Assert.AreEqual(" + hdbDIN.Elementanzahl.ToString() + ", HDBDIN.Elementanzahl)");
            sb.AppendLine("Assert.AreEqual(\"" + hdbDIN.TypInnen + "\", HDBDIN.TypInnen)");
            sb.AppendLine("Assert.AreEqual(\"" + hdbDIN.TypAussen + "\", HDBDIN.TypAussen)");

            // Bond proof results are asserted under the same slab type condition under which
            // BondProof wrote their inputs.
            if (position.Geometry.Slab.SlabType == EnumDictionary.SlabTyp.PrefabricatedSlab)
                sb.AppendLine(BondProofResults());


            sb.AppendLine();
            // End Sub closes the generated test method, so nothing may be appended after it.
            sb.AppendLine("End Sub");

            return sb.ToString();
        }

        /// <summary>
        /// Builds the bond check input block in its own builder and returns it for CreateTest to
        /// append. It writes the proof type and the deductible load in kN/m², then one section per
        /// lattice girder. When a girder's IsCalculated is true, its type, geometry and strength
        /// are written so the script can compute it; otherwise only its given vRdsy value is
        /// written.
        /// </summary>
        protected string BondProof()
        {
            // This local builder hides the inherited sb inside this method, so the shared builder
            // is not touched here.
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Verbundnachweis");

            BondProof bondProof = (BondProof)position.LatticeBeam;
            ILatticeGrider latticeGriderServiceability = bondProof.LatticeGriderServiceability;
            ILatticeGrider latticeGriderAgainstShear = bondProof.LatticeGriderAgainstShear;

            sb.AppendLine("Dim bondProof as BondProof = Pos.LatticeBeam");
            // The enum value is written by name after the EBondProofTypes prefix, so the script
            // refers to the same member.
            sb.AppendLine("bondProof.BoundProofType = EBondProofTypes." + bondProof.BoundProofType.ToString());
            sb.AppendLine(String.Format("bondProof.DeductibleLoad(Distributedload.kN_m2) = {0}", bondProof.get_DeductibleLoad(Distributedload.kN_m2).ToString(ci)));
            sb.AppendLine("'--- Montagegitterträger");
            sb.AppendLine("Dim LatticeGriderServiceability as ILatticeGrider = bondProof.LatticeGriderServiceability");
            // The flag is written first and decides which values follow: design inputs when true,
            // a fixed vRdsy when false.
            sb.AppendLine("LatticeGriderServiceability.IsCalculated = " + latticeGriderServiceability.IsCalculated.ToString());
            if (latticeGriderServiceability.IsCalculated)
            {
                sb.AppendLine(String.Format("LatticeGriderServiceability.LatticeGriderType = SOLRITO.Contracts.ELatticeGriderType.{0}", latticeGriderServiceability.LatticeGriderType));
                sb.AppendLine(String.Format("LatticeGriderServiceability.ds(Linear.mm) = {0} 'Durchmesser Diagonalstab", latticeGriderServiceability.get_ds(Linear.mm).ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderServiceability.b(Linear.mm) = {0} 'Abstand der Diagonalgruppen", latticeGriderServiceability.get_b(Linear.mm).ToString(ci)));
                // Alfa is read through the girder's indexer with the angle unit and written to the
                // Alfa property in degrees.
                sb.AppendLine(String.Format("LatticeGriderServiceability.Alfa(Degree.DEG) = {0} 'Neigung der Diagonalen", latticeGriderServiceability[Degree.DEG].ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderServiceability.fyk(Distributedload.MN_m2) = {0} 'Streckgrenze", latticeGriderServiceability.get_fyk(Distributedload.MN_m2).ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderServiceability.r(Linear.mm) = {0} 'Abstand der Träger", latticeGriderServiceability.get_r(Linear.mm).ToString(ci)));
            }
            else
            {
                sb.AppendLine(String.Format("LatticeGriderServiceability.vRdsy(Distributedload.MN_m2) = {0} 'VRd, sy", latticeGriderServiceability.get_vRdsy(Distributedload.MN_m2).ToString(ci)));
            }

            sb.AppendLine("'--- Zulagegitterträger");
            sb.AppendLine("Dim LatticeGriderAgainstShear as ILatticeGrider = bondProof.LatticeGriderAgainstShear");
            sb.AppendLine("LatticeGriderAgainstShear.IsCalculated = " + latticeGriderAgainstShear.IsCalculated.ToString());
            if (latticeGriderAgainstShear.IsCalculated)
            {
                // This girder gets the same fields as the serviceability girder, except the
                // spacing r, which is written only for that one.
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.LatticeGriderType = SOLRITO.Contracts.ELatticeGriderType.{0}", latticeGriderAgainstShear.LatticeGriderType));
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.ds(Linear.mm) = {0} 'Durchmesser Diagonalstab", latticeGriderAgainstShear.get_ds(Linear.mm).ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.b(Linear.mm) = {0} 'Abstand der Diagonalgruppen", latticeGriderAgainstShear.get_b(Linear.mm).ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.Alfa(Degree.DEG) = {0} 'Neigung der Diagonalen", latticeGriderAgainstShear[Degree.DEG].ToString(ci)));
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.fyk(Distributedload.MN_m2) = {0} 'Streckgrenze", latticeGriderAgainstShear.get_fyk(Distributedload.MN_m2).ToString(ci)));
            }
            else
            {
                sb.AppendLine(String.Format("LatticeGriderAgainstShear.vRdsy(Distributedload.MN_m2) = {0} 'VRd, sy", latticeGriderAgainstShear.get_vRdsy(Distributedload.MN_m2).ToString(ci)));
            }
     
            // The blank line separates this block from the next section that CreateTest appends.
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
