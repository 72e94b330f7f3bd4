/*
 * Builds the source text of a replay test for a DIN 1045-1 punching calculation. The inherited
 * builder sb first receives the header and the input sections from the base strategy. Then come
 * script lines that restore the current position's earthquake flag, perimeter options and
 * load-increase inputs, start the calculation, and assert each input value, intermediate quantity
 * and per-perimeter result against what the live calculation holds now. Expected values are read
 * from CalculationService.CalculationStrategy and position.Results, so the live calculation must
 * have run before CreateTest. Every numeric literal is formatted with ci and compared within
 * 0.0001.
 */
using System;
using System.Linq;
using SOLRITO.Calculation.Kernel;
using SellaVia.Measurement;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Calculation.Perimeter;

namespace SOLRITO.TestWriter.Strategies
{
   /// <summary>
   /// Reuses the section writers of TestWriterHDB_DIN_1045_1Strategy and overrides only CreateTest,
   /// which writes the test body.
   /// </summary>
   internal class TestWriterDIN_1045_1Strategy: TestWriterHDB_DIN_1045_1Strategy
    {
        public TestWriterDIN_1045_1Strategy(SOLRITO.Contracts.IApplicationService serviceContainer)
            : base(serviceContainer)
        {
            
        }

        /// <summary>
        /// Sections are appended in a fixed order because the emitted script runs top to bottom.
        /// Inputs and options must be set on Pos before Calculation.Start(), and asserts that read
        /// HDBDIN or loadIncreaseCalcualtion must follow the lines that declare them.
        /// </summary>
        protected override string CreateTest()
        {
            sb.Append(Header("DIN1045_1Test"));
            sb.Append(Slab());
            sb.Append(Column());
            sb.Append(SlabType());
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());
            // The bond proof section is emitted only for prefabricated slabs.
            if (position.Geometry.Slab.SlabType == Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab )
            {
                sb.Append(BondProof());
            }
            sb.Append(Openings());

            sb.AppendLine("'Erdbeben DIN 4149");
            // IsLoadDin4149 is formatted by String.Format, so a bool lands in the script as the
            // literal True or False.
            sb.AppendLine(String.Format("pos.Loads.StaticLoad.IsLoadDin4149 = {0}", position.Loads.StaticLoad.IsLoadDin4149));
            sb.AppendLine();

            sb.AppendLine("'Optionen Lasterhöhungsfaktor");
            sb.AppendLine("'-innerer Rundschnitt");
            sb.AppendLine("Dim PerimeterOptions As IPerimeterOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            // The option is read from the live position and written as plain assignments, so the
            // replay uses the same inner and outer perimeter settings as the live run.
            SOLRITO.Project.IPerimeterOption perimeterOption = position.Loads.StaticLoad.CalcOptions.GetCalcOption<SOLRITO.Project.IPerimeterOption>();
            sb.AppendLine(String.Format("PerimeterOptions.InnerOptions = {0}", perimeterOption.InnerOptions));
            sb.AppendLine("'-äußerer Rundschnitt");
            sb.AppendLine(String.Format("PerimeterOptions.OuterOptions = {0}", perimeterOption.OuterOptions));
            sb.AppendLine();

            sb.AppendLine("ViewController.Model = Pos");
            sb.AppendLine("'Berechnen Lasterhöhungsfaktor");

            // The service is fetched from the global ApplicationServices instance, not from the
            // constructor's serviceContainer. If it or its provider is null, no load-increase
            // lines are written here, and the later assert block, which checks the same service
            // and provider, writes nothing either.
            ILoadIncreaseService loadIncreaseService = SOLRITO.Project.ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
            if (loadIncreaseService != null)
            {
                if (loadIncreaseService.LoadIncreaseProvider != null)
                {                  
                    // The provider's runtime type is checked by interface name; only these two
                    // provider kinds get script lines.
                    if (loadIncreaseService.LoadIncreaseProvider.GetType().GetInterface(nameof(ILoadIncreaseVocke)) != null 
                        || loadIncreaseService.LoadIncreaseProvider.GetType().GetInterface(nameof(Contracts.ILoadIncreaseBook525)) != null)
                    {
                        sb.AppendLine();
                        sb.AppendLine($"Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType({nameof(ILoadIncreaseService)})), {nameof(ILoadIncreaseService)})");

                        // When the provider implements ILoadIncreaseBook525, the script variable
                        // is typed to that interface, otherwise to ILoadIncreaseVocke. A provider
                        // implementing both is therefore cast to ILoadIncreaseBook525.
                        if (loadIncreaseService.LoadIncreaseProvider.GetType().GetInterface(nameof(ILoadIncreaseBook525)) == null)
                        {
                            sb.AppendLine($"Dim loadIncreaseCalcualtion As {nameof(ILoadIncreaseVocke)} = CType(LoadIncreaseService.LoadIncreaseProvider, {nameof(ILoadIncreaseVocke)})");
                        }
                        else
                        {
                            sb.AppendLine($"Dim loadIncreaseCalcualtion As {nameof(ILoadIncreaseBook525)} = CType(LoadIncreaseService.LoadIncreaseProvider, {nameof(ILoadIncreaseBook525)})");
                        }
                        
                        ILoadIncreaseProvider loadIncreaseProvider = loadIncreaseService.LoadIncreaseProvider;

                        // The load is written either as the two moments in kNm or as an
                        // eccentricity in cm, following IsMoment, so the script rebuilds the same
                        // load description.
                        if (position.Loads.StaticLoad.IsMoment)
                        {
                            sb.AppendLine("Pos.Loads.StaticLoad.IsMoment = True");
                            sb.AppendLine("Pos.Loads.StaticLoad.Mx(PointMoment.kNm) = " + position.Loads.StaticLoad.get_Mx(SellaVia.Measurement.PointMoment.kNm).ToString(ci));
                            sb.AppendLine("Pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = " + position.Loads.StaticLoad.get_M_Y(SellaVia.Measurement.PointMoment.kNm).ToString(ci));
                        }
                        else
                        {
                            sb.AppendLine("Pos.Loads.StaticLoad.IsMoment = False");
                            sb.AppendLine("Pos.Loads.StaticLoad.eOutOfCenter(Linear.cm) = " + position.Loads.StaticLoad.get_eOutOfCenter(Linear.cm).ToString(ci));
                        }

                        // Emitted after the load assignments, so the refresh in the replay sees
                        // the values just set on Pos.
                        sb.AppendLine("loadIncreaseCalcualtion.Refresh()");

                        sb.AppendLine();
                    }
                }
            }

            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();
            // HDBDIN is the name every later assert uses for the replayed calculation; it is cast
            // the same way as cs below.
            sb.AppendLine("Dim HDBDIN As DIN1045_1Calculation = CType(Calculation.CalculationStrategy, DIN1045_1Calculation)");

            sb.AppendLine();
            sb.AppendLine("'Eingabewerte");

            // cs holds the expected values: the live calculation strategy cast with as.
            SOLRITO.Calculation.Kernel.DIN1045_1Calculation cs = CalculationService.CalculationStrategy as SOLRITO.Calculation.Kernel.DIN1045_1Calculation;
            
            // VEd is divided by 1000 on both sides to match the [kN] label, so a stored 250000 is
            // written and compared as 250.
            sb.AppendLine(String.Format("Assert.AreEqual({0}, HDBDIN.VEd / 1000, 0.0001) '[kN]", (cs.VEd / 1000).ToString(ci)));
            
            // SIGMA_0, and Acrit further down, are asserted only for bottom plates.
            if (position.Geometry.Slab.SlabType == Contracts.EnumDictionary.SlabTyp.BottomPlate)
            {
                // SIGMA_0 is multiplied by 1000 on both sides for the [kN/m²] label, so 0.15
                // becomes 150.
                sb.AppendLine(String.Format("Assert.AreEqual({0}, HDBDIN.SIGMA_0 * 1000, 0.0001) '[kN/m²]", (cs.SIGMA_0 * 1000).ToString(ci)));
            }

            sb.AppendLine("Assert.AreEqual(" + cs.BetaFak.ToString(ci) + ", HDBDIN.BetaFak, 0.0001)");
            sb.AppendLine("Assert.AreEqual(" + cs.h.ToString(ci) + ", HDBDIN.h, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.dm.ToString(ci) + ", HDBDIN.dm, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.a.ToString(ci) + ", HDBDIN.a, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.b.ToString(ci) + ", HDBDIN.b, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.c.ToString(ci) + ", HDBDIN.c, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.e.ToString(ci) + ", HDBDIN.e, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.co.ToString(ci) + ", HDBDIN.co, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.cu.ToString(ci) + ", HDBDIN.cu, 0.0001) '[mm]");
            // Beton is written between quotes, so it is compared as a string with no tolerance.
            sb.AppendLine("Assert.AreEqual(\"" + cs.Beton + "\", HDBDIN.Beton)");
            sb.AppendLine("Assert.AreEqual(" + cs.roh.ToString(ci) + ", HDBDIN.roh, 0.0001) '[%]");

            sb.AppendLine();

            if (loadIncreaseService != null)
            {
                if (loadIncreaseService.LoadIncreaseProvider != null)
                {
                    // These asserts use loadIncreaseCalcualtion, which the script declares only
                    // when the earlier block took the matching branch.
                    if (loadIncreaseService.LoadIncreaseProvider is ILoadIncreaseVocke || loadIncreaseService.LoadIncreaseProvider is ILoadIncreaseBook525)
                    {
                        var loadVocke = loadIncreaseService.LoadIncreaseProvider as ILoadIncreaseVocke;
                        sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                        // The moment asserts read the live load, so they check that the values
                        // assigned in the script come back unchanged from Pos.
                        sb.AppendLine("Assert.AreEqual(" + position.Loads.StaticLoad.get_Mx(SellaVia.Measurement.PointMoment.kNm).ToString(ci) + ", Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                        sb.AppendLine("Assert.AreEqual(" + position.Loads.StaticLoad.get_M_Y(SellaVia.Measurement.PointMoment.kNm).ToString(ci) + ", Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.get_M(SellaVia.Measurement.PointMoment.kNm).ToString(ci) + ", loadIncreaseCalcualtion.M(PointMoment.kNm), 0.0001) '[kNm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.get_lcx(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lcx(Linear.cm), 0.0001) '[cm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.get_lcy(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lcy(Linear.cm), 0.0001) '[cm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.get_lc(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.lc(Linear.cm), 0.0001) '[cm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.get_e(Linear.cm).ToString(ci) + ", loadIncreaseCalcualtion.e(Linear.cm), 0.0001) '[cm]");
                        sb.AppendLine("Assert.AreEqual(" + loadVocke.LoadIncrease.ToString(ci) + ", loadIncreaseCalcualtion.LoadIncrease, 0.0001) '[cm]");
                        sb.AppendLine();
                    }
                }
            }

            sb.AppendLine("'Ergebisse");

            if (position.Geometry.Slab.SlabType == Contracts.EnumDictionary.SlabTyp.BottomPlate)
            {
                // Acrit is divided by 100 on both sides to match its [cm²] label, so 31400 becomes
                // 314.
                sb.AppendLine("Assert.AreEqual(" + (cs.Acrit / 100).ToString(ci) + ", HDBDIN.Acrit / 100, 0.0001) '[cm²]");
                sb.AppendLine();
            }

            sb.AppendLine("'innerer Rundschnitt");
            sb.AppendLine("Assert.AreEqual(" + cs.ucrit.ToString(ci) + ", HDBDIN.ucrit, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + cs.kappa.ToString(ci) + ", HDBDIN.kappa, 0.0001) '[mm]");
            // VEd is asserted again here, grouped with the inner-perimeter results.
            sb.AppendLine("Assert.AreEqual(" + (cs.VEd / 1000).ToString(ci) + ", HDBDIN.VEd / 1000, 0.0001) '[kN]");
            sb.AppendLine("Assert.AreEqual(" + cs.vEdcrit_m.ToString(ci) + ", HDBDIN.vEdcrit_m, 0.0001) '[kN/m]");
            sb.AppendLine("Assert.AreEqual(" + (cs.VRd_max_HDB / 1000).ToString(ci) + ", HDBDIN.VRd_max_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine();
            
            sb.AppendLine("'Rundschnitte und Bewehrungsmenge");
            sb.AppendLine("Dim results As DIN10451CalculationResult = CType(Pos.Results, DIN10451CalculationResult)");
            sb.AppendLine("Dim list As IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451) = results");

            // position.Results is viewed as the list of per-perimeter rows. The script's list
            // variable gets the same view by casting Pos.Results to DIN10451CalculationResult.
            IMultiPerimeterResultListBase<IMultiPerimeterResultDIN10451> results = position.Results as IMultiPerimeterResultListBase<IMultiPerimeterResultDIN10451>;
            // One block is written per row. The script comment counts from 1 while list() indexes
            // from 0, so the first row is written as 'Reihe 1 with list(0).
            for (int i = 0; i < results.Count; i++)
            {
                sb.AppendLine();
                sb.AppendLine("'Reihe " + (i + 1));
                sb.AppendLine("Assert.AreEqual(" + results[i].LsReq.ToString(ci) + ", list(" + i + ").LsReq , 0.0001) '[cm]");
                sb.AppendLine("Assert.AreEqual(" + results[i].U.ToString(ci) + ", list(" + i + ").U , 0.0001) '[cm]");
                sb.AppendLine("Assert.AreEqual(" + results[i].VEd.ToString(ci) + ", list(" + i + ").VEd , 0.0001) '[kN/m]");
                // IsMinAsw is written with plain ToString() and compared exactly, with no
                // tolerance argument.
                sb.AppendLine("Assert.AreEqual(" + results[i].IsMinAsw.ToString() + ", list(" + i + ").IsMinAsw) '[-]");
                sb.AppendLine("Assert.AreEqual(" + results[i].Asw.ToString(ci) + ", list(" + i + ").Asw , 0.0001) '[cm²/m]");
                sb.AppendLine("Assert.AreEqual(" + results[i].VEda.ToString(ci) + ", list(" + i + ").VEda , 0.0001) '[kN/m]");
                // BetaRed is asserted unless beta_From is LEF_Input and Abmin_ua is LEF_ua_NONE at
                // the same time; in that case the row gets no BetaRed line.
                if (cs.beta_From != SOLRITO.Calculation.Kernel.EnumDictionary.eLEF_InputCalculation.LEF_Input
                    || cs.Abmin_ua != SOLRITO.Calculation.Kernel.EnumDictionary.eLEF_Abmin_ua.LEF_ua_NONE)
                {
                    sb.AppendLine("Assert.AreEqual(" + results[i].BetaRed.ToString(ci) + ", list(" + i + ").BetaRed , 0.0001) '[-]");
                }
                sb.AppendLine("Assert.AreEqual(" + results[i].VRdCtA.ToString(ci) + ", list(" + i + ").VRdCtA , 0.0001) '[kN/m]");               
            }
            
            sb.AppendLine();
            // End Sub closes the emitted test method; the returned text is the whole content of
            // sb.
            sb.AppendLine("End Sub");
            
            return sb.ToString();
        }
    }

}
