/*
 * Generates the source text of a regression test from the position that is loaded now and from the
 * results that the calculation service already holds. Inputs are written as assignments to Pos.
 * The script then starts the calculation and asserts each result against the value read at
 * generation time, with a 0.0001 tolerance for most numbers. CreateTest emits VB-style text with
 * Dim, CType, apostrophe comments and End Sub. CreateHDBSTest, chosen for HDBS positions, emits
 * C#-style text instead. Input writers return strings from their own StringBuilder, while the
 * result writers append straight into sb, so the call order in CreateTest and CreateHDBSTest is
 * the order of the generated test.
 */
using SOLRITO.Calculation.Kernel;
using SOLRITO.Calculation.Kernel.ETA;
using ETADCalculation = SOLRITO.Calculation.Kernel.ETA.ETADCalculation;
using SOLRITO.Calculation.Kernel.SOLMENIA;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SOLRITO.Project.HDBS;
using Pririra.Calculation.ETA;
using Pririra.Calculation.Contracts;
using IDesignCodeMultipleCalculation = Pririra.Calculation.Contracts.IDesignCodeMultipleCalculation;
using Pririra.Contracts;
using ASFrame.Extensions;
using SellaVia.Measurement;
using System;
using System.Linq;
using System.Text;

namespace SOLRITO.TestWriter.Strategies
{
    /// <summary>
    /// Adds ETA-specific test text on top of TestWriterEC2Strategy by overriding CreateTest, Loads
    /// and Column and adding writers for steel shear heads, HDB, HDB-Z and HDBS results. Slab,
    /// SlabType, Reinforcement, Concrete, StudRails, BondProof, Openings, Header and HeaderCSharp
    /// are called but not defined here, so they resolve to the base type. The members position,
    /// positionHDBS and CalculationService are read but never assigned in this class. Their values
    /// at call time decide the whole output.
    /// </summary>
    internal class TestWriterETAStrategy : TestWriterEC2Strategy
    {
        /// <summary>
        /// Only forwards the service container to the base constructor; no state of its own is set
        /// up here.
        /// </summary>
        public TestWriterETAStrategy(IApplicationService serviceContainer) : base(serviceContainer)
        {
        }

        /// <summary>
        /// Builds the complete VB-style test for a non-HDBS position in a fixed sequence. First
        /// come the header and the input sections, then the SetModel and Start calls, then the
        /// result assertions that fit the product and arrangement, and finally End Sub. Everything
        /// is appended to sb and the whole text is returned.
        /// </summary>
        [Obsolete]
        protected override string CreateTest()
        {
            // The early return means none of the VB sections below are written for HDBS.
            // CreateHDBSTest produces its own header, inputs, results and closing brace.
            if (position.IsHDBS)
                return CreateHDBSTest();

            // The header name is the design code followed by Test, so a design code X gives XTest;
            // every later section is appended after this header.
            sb.Append(Header($"{position.Common.DesignCode}Test"));

            sb.Append(Slab());

            // Only the DURA steel shear head arrangement writes the shear head block. For any
            // other arrangement the generated test sets no shear head values at all.
            if (position.Arrangement.Art.Equals(SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead)) //DURA-Stahlpilz
            {
                sb.AppendLine("'DURA Stahlpilz");
                // The indexer with Linear.cm reads the value in centimetres, and the generated
                // line assigns it through the same unit, so the number round-trips without
                // conversion.
                sb.AppendLine($"Pos.StealShearHead.c(Linear.cm) = {position.StealShearHead[Linear.cm].ToString(ci)}"); //Abstand von Kolumnenkante zu FRB, maximaler
                sb.AppendLine($"Pos.StealShearHead.IsWithFailureReinforcement = {position.StealShearHead.IsWithFailureReinforcement.ToString(ci)}"); //Pilzart 
                sb.AppendLine($"Pos.StealShearHead.Marking = \"{position.StealShearHead.Marking.ToString(ci)}\"");  //Stahlpilzgröße

                // SteelShearHeadType builds its own StringBuilder and returns text, so its result
                // has to be appended here rather than being written into sb by the helper.
                sb.Append(SteelShearHeadType());

                sb.AppendLine();
            }

            // Column is the override further below; it appends the edge slope lines after the base
            // column text.
            sb.Append(Column());

            sb.AppendLine("'Stützweiten");
            // get_LX(Linear.cm) is how C# reaches the parameterised LX property. The generated VB
            // calls it as lx(Linear.cm), and VB matches identifiers regardless of letter case.
            sb.AppendLine($"Pos.Geometry.Slab.lx(Linear.cm) = {position.Geometry.Slab.get_LX(Linear.cm).ToString(ci)}");
            sb.AppendLine($"Pos.Geometry.Slab.ly(Linear.cm) = {position.Geometry.Slab.get_LY(Linear.cm).ToString(ci)}");
            sb.AppendLine();

            // The remaining input sections keep this order in the generated script. Loads is
            // overridden in this class; the other sections come from the base type.
            sb.Append(SlabType());

            sb.Append(Loads());

            sb.Append(Reinforcement());

            sb.Append(Concrete());

            sb.Append(StudRails());

            // Bond proof input exists only for prefabricated slabs; the matching results block further down
            // uses the same condition, so both must change together.
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab)
                sb.Append(BondProof());

            sb.Append(Openings());

            sb.AppendLine("'Optionen Lasterhöhungsfaktor");
            // The emitted Dim fetches the same IPerimeterOption from the script's Pos. The next
            // line copies the current InnerOptions value into it, written with its default
            // ToString form.
            sb.AppendLine("Dim PerimeterOptions As IPerimeterOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            var perimeterOptions = position.Loads.StaticLoad.CalcOptions.GetCalcOption<IPerimeterOption>();
            sb.AppendLine($"PerimeterOptions.InnerOptions = {perimeterOptions.InnerOptions}");
            sb.AppendLine();

            // The model is handed to the view controller before Calculation.Start. Every assertion
            // below reads results, so this pair has to stay between the input sections and the
            // result blocks.
            sb.AppendLine("ViewController.SetModel(Pos, True)");
            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();

            // The HDB-Z arrangement of the HDB product uses a different calculation
            // type, so it is excluded here and handled by HdbZResults below.
            if (position.Common.Product.Equals(EProduct.HDB) && position.Arrangement.Art != SOLRITO.Contracts.EnumDictionary.HDBArt.HDBZ)
                HdbResults();
            // The Pririra result block is written inline. The expected values come from the
            // calculation object that CalculationService holds at generation time, and the
            // generated script compares them with what its own Calculation.Start produces.
            if (position.Common.Product.Equals(EProduct.Pririra))
            {
                // The Pririra strategy is either a CalculationEU itself or a wrapper that holds
                // one as BaseCalculation; the generated Dim line has to mirror whichever case was
                // found.
                var strategy = CalculationService.PririraCalculationStrategy as CalculationEU;
                if (strategy == null)
                {
                    strategy = (CalculationService.PririraCalculationStrategy as IDesignCodeMultipleCalculation).BaseCalculation as CalculationEU;
                    // Every assertion below refers to the name strategy, so both branches declare
                    // the same name with the same CalculationEU type.
                    sb.AppendLine(
               "Dim strategy As Pririra.Calculation.ETA.CalculationEU = CType(Calculation.PririraCalculationStrategy, Pririra.Calculation.ETA.CalculationDE).BaseCalculation");
                }
                else
                {
                    sb.AppendLine(
                  "Dim strategy As Pririra.Calculation.ETA.CalculationEU = CType(Calculation.PririraCalculationStrategy,  Pririra.Calculation.ETA.CalculationEU)");
                }
                sb.AppendLine();

                sb.AppendLine("'Eingabewerte");
                // Forces are divided by 1000 on both sides of the assertion, so the literal and
                // the recomputed value share one scale. For example, a VEd of 452300 is written as
                // 452.3 and compared with strategy.VEd / 1000 at an absolute tolerance of 0.0001.
                sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
                sb.AppendLine($"Assert.AreEqual({strategy.BetaFactor.ToString(ci)}, strategy.BetaFactor, 0.0001)");

                // The geometry values are written unscaled. The trailing '[mm]' is only a VB
                // comment in the generated line and converts nothing.
                sb.AppendLine($"Assert.AreEqual({strategy.h.ToString(ci)}, strategy.h, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.d.ToString(ci)}, strategy.d, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.a.ToString(ci)}, strategy.a, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.b.ToString(ci)}, strategy.b, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.c.ToString(ci)}, strategy.c, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.e.ToString(ci)}, strategy.e, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.co.ToString(ci)}, strategy.co, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.cu.ToString(ci)}, strategy.cu, 0.0001) '[mm]");
                // Concrete is placed inside quotes, so the generated test compares it as a string
                // and not as a number.
                sb.AppendLine($"Assert.AreEqual(\"{strategy.Concrete}\", strategy.Concrete)");
                sb.AppendLine($"Assert.AreEqual({strategy.roh.ToString(ci)}, strategy.roh, 0.0001) '[%]");
                sb.AppendLine();

                // The load increase service is looked up from the application services at
                // generation time. The block is written only when that service exists and its
                // provider implements ILoadIncreaseETA; otherwise the generated test has no load
                // increase checks.
                var loadIncreaseSerivce = ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
                if (loadIncreaseSerivce != null && loadIncreaseSerivce.LoadIncreaseProvider != null && loadIncreaseSerivce.LoadIncreaseProvider is ILoadIncreaseETA)
                {
                    var loadIncreaseCalcualtion = loadIncreaseSerivce.LoadIncreaseProvider as ILoadIncreaseETA;
                    sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                    sb.AppendLine("Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService)");
                    sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseETA = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseETA)");
                    // The generated script calls Refresh before it reads kx, ky, W1x, W1y and
                    // LoadIncrease, so the recorded values are compared with the provider state
                    // recomputed in the script.
                    sb.AppendLine("loadIncreaseCalcualtion.Refresh()");
                    // The moments are asserted after Refresh and read back from Pos. Loads writes
                    // Mx and M_Y as inputs only for an ILoadIncreaseEC2 provider, so with an ETA
                    // provider these lines check whatever moments the script's Pos holds after
                    // Refresh.
                    sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                    sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");
                    sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.kx.ToString(ci)}, loadIncreaseCalcualtion.kx, 0.0001)");
                    sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.ky.ToString(ci)}, loadIncreaseCalcualtion.ky, 0.0001)");
                    sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1x(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1x(Surface.cm2), 0.0001)");
                    sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1y(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1y(Surface.cm2), 0.0001)");
                    sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.LoadIncrease.ToString(ci)}, loadIncreaseCalcualtion.LoadIncrease, 0.0001)");
                    sb.AppendLine("");
                }

                sb.AppendLine("'Ergebisse");
                // ACrit appears only for bottom plates and single foundations, where the soil pressure
                // reduces the punching load.
                if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
                {
                    // ACrit is divided by 100 on both sides. For example, an ACrit of 2500000
                    // becomes 25000, which the generated comment labels cm².
                    sb.AppendLine($"Assert.AreEqual({(strategy.ACrit / 100).ToString(ci)}, strategy.ACrit / 100, 0.0001) '[cm²]");
                    sb.AppendLine();
                }

                sb.AppendLine("'innerer Rundschnitt");
                // u0, u1, kappa and the resistance values per length are asserted in the
                // calculation's own units. In this section only VEd, VRdc and VRdmax are scaled by
                // 1000.
                sb.AppendLine($"Assert.AreEqual({strategy.u0.ToString(ci)}, strategy.u0, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.u1.ToString(ci)}, strategy.u1, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.kappa.ToString(ci)}, strategy.kappa, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({(strategy.CRdc).ToString(ci)}, strategy.CRdc, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({(strategy.vRdc1_m2).ToString(ci)}, strategy.vRdc1_m2, 0.0001) '[kN/m2]");
                sb.AppendLine($"Assert.AreEqual({(strategy.min_vRdc_m_crit).ToString(ci)}, strategy.min_vRdc_m_crit, 0.0001) '[kN/m2]");

                // VEd is asserted a second time here with the same scaling, so a change in it
                // fails in both the input and the result section.
                sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
                // VRdc is asserted only for bottom plates and single foundations.
                if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
                    sb.AppendLine($"Assert.AreEqual({(strategy.VRdc / 1000).ToString(ci)}, strategy.VRdc / 1000, 0.0001) '[kN]");
                sb.AppendLine($"Assert.AreEqual({(strategy.VRdmax / 1000.0).ToString(ci)}, strategy.VRdmax / 1000, 0.0001) '[kN]");
                sb.AppendLine($"Assert.AreEqual({strategy.vmin_m2.ToString(ci)}, strategy.vmin_m2, 0.0001)");

                sb.AppendLine("");

                sb.AppendLine("'äußerer Rundschnitt");
                // The outer perimeter block is written for every Pririra test, unlike ACrit and
                // VRdc, which depend on the slab type.
                sb.AppendLine($"Assert.AreEqual({strategy.ua_req.ToString(ci)}, strategy.ua_req, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.ls_req.ToString(ci)}, strategy.ls_req, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.ls_prov.ToString(ci)}, strategy.ls_prov, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.CRdc_a.ToString(ci)}, strategy.CRdc_a, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({strategy.vRdc_a_m2.ToString(ci)}, strategy.vRdc_a_m2, 0.0001) '[kN/m2]");
                sb.AppendLine($"Assert.AreEqual({strategy.min_vRdc_m_a.ToString(ci)}, strategy.min_vRdc_m_a, 0.0001) '[kN/m2]");
                sb.AppendLine($"Assert.AreEqual({(strategy.VRdc_a / 1000).ToString(ci)}, strategy.VRdc_a / 1000, 0.0001) '[kN]");
                sb.AppendLine($"Assert.AreEqual({strategy.vmin_a_m2.ToString(ci)}, strategy.vmin_a_m2, 0.0001)");
                sb.AppendLine("");

                sb.AppendLine("'Mindestmomente");
                // The three minimum-reinforcement moment values are compared unscaled with the
                // same 0.0001 tolerance.
                sb.AppendLine($"Assert.AreEqual({strategy.MinRhoMoments.ToString(ci)}, strategy.MinRhoMoments, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({strategy.MinRhoMomentsX.ToString(ci)}, strategy.MinRhoMomentsX, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({strategy.MinRhoMomentsY.ToString(ci)}, strategy.MinRhoMomentsY, 0.0001)");
                sb.AppendLine("");

                // The required reinforcement lists are written only when the calculation reports
                // reinforcement as necessary and As_Req exists. Otherwise the generated test
                // checks none of the three lists.
                if (strategy.Is_As_necessary)
                {
                    sb.AppendLine("'erforderliche Bewehrung");
                    if (strategy.As_Req != null)
                    {
                        // Each list gets a count assertion before its element assertions. A length
                        // change in the script therefore fails on the count first, before any
                        // element line runs.
                        sb.AppendLine($"Assert.AreEqual({strategy.As_Req.Count.ToString()}, strategy.As_Req.Count)");
                        for (int i = 0; i < strategy.As_Req.Count; i++)
                            sb.AppendLine($"Assert.AreEqual({strategy.As_Req[i].ToString(ci)}, strategy.As_Req({i}), 0.0001)");

                        sb.AppendLine($"Assert.AreEqual({strategy.AsReq.Count.ToString()}, strategy.AsReq.Count)");
                        for (int i = 0; i < strategy.AsReq.Count; i++)
                            sb.AppendLine($"Assert.AreEqual({strategy.AsReq[i].ToString(ci)}, strategy.AsReq({i}), 0.0001)");
                        sb.AppendLine($"Assert.AreEqual({strategy.AsReqUaDelta1cm.Count.ToString()}, strategy.AsReqUaDelta1cm.Count)");
                        for (int i = 0; i < strategy.AsReqUaDelta1cm.Count; i++)
                            sb.AppendLine($"Assert.AreEqual({strategy.AsReqUaDelta1cm[i].ToString(ci)}, strategy.AsReqUaDelta1cm({i}), 0.0001)");
                    }
                }

                sb.AppendLine("");
                // The arrangement block needs both an Arrangement and at least one lattice girder.
                // Without them, only the blank line above is written.
                if (strategy.Arrangement != null && strategy.Arrangement.LatticeGirders.Count > 0)
                {
                    sb.AppendLine("'Anordnung");
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders.Count.ToString()}, strategy.Arrangement.LatticeGirders.Count)");
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.AsProv.Count.ToString()}, strategy.Arrangement.AsProv.Count)");
                    for (int j = 0; j < strategy.Arrangement.AsProv.Count; j++)
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.AsProv[j].ToString(ci)}, strategy.Arrangement.AsProv({j}), 0.0001)");

                    // Booleans are written with ToString(), which gives True or False. These are
                    // valid VB literals, so these assertions compare booleans without a tolerance.
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.IsAllowableDistanceMaintained.ToString()},strategy.Arrangement.IsAllowableDistanceMaintained)");
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.IsSuccess.ToString()},strategy.Arrangement.IsSuccess)");
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.IsSufficientReinforcement.ToString()},strategy.Arrangement.IsSufficientReinforcement)");
                    // ls_prov and the zone distances are measures read with Value(Linear.mm). The
                    // generated side calls the same property with Linear.mm, so both sides are in
                    // millimetres.
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.ls_prov.Value(Linear.mm).ToString(ci)},strategy.Arrangement.ls_prov(Linear.mm), 0.0001)"); //[mm]
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.MaxDistanceZoneC.Value(Linear.mm).ToString(ci)},strategy.Arrangement.MaxDistanceZoneC(Linear.mm), 0.0001)"); //[mm]
                    sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.MaxDistanceZoneD.Value(Linear.mm).ToString(ci)},strategy.Arrangement.MaxDistanceZoneD(Linear.mm), 0.0001)"); //[mm]
                    // Enum results are written as the full enum path plus the member name from
                    // ToString(), which makes the generated line a typed enum comparison and not a
                    // string comparison.
                    sb.AppendLine($"Assert.AreEqual(SOLRITO.Contracts.EnumDictionary.PerimeterType.{strategy.InnerPerimeterType.ToString()}, strategy.InnerPerimeterType)");
                    sb.AppendLine($"Assert.AreEqual(SOLRITO.Contracts.EnumDictionary.PerimeterType.{strategy.OuterPerimeterType.ToString()}, strategy.OuterPerimeterType)");
                    sb.AppendLine("");

                    // Girder headings count from 1 while the indices count from 0. For example,
                    // the first pass writes '1. Gitterträger' and asserts LatticeGirders(0).
                    for (int i = 0; i < strategy.Arrangement.LatticeGirders.Count; i++)
                    {
                        sb.AppendLine($"'{(i + 1)}. Gitterträger");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].BasePoint.X.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).BasePoint.X, 0.0001) '[mm]");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].BasePoint.Y.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).BasePoint.Y, 0.0001) '[mm]");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].Direction.X.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).Direction.X, 0.0001) '[mm]");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].Direction.Y.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).Direction.Y, 0.0001) '[mm]");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].Height.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).Height, 0.0001) '[mm]");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].IsFrontOfColumn.ToString()}, strategy.Arrangement.LatticeGirders({i}).IsFrontOfColumn)");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].IsIncludingDiagonals.ToString()}, strategy.Arrangement.LatticeGirders({i}).IsIncludingDiagonals)");
                        sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.LatticeGirders[i].Length.ToString(ci)}, strategy.Arrangement.LatticeGirders({i}).Length, 0.0001) '[mm]");
                        // The girder name is quoted and compared as text. The other girder values
                        // are positions, directions and sizes compared with 0.0001.
                        sb.AppendLine($"Assert.AreEqual(\"{strategy.Arrangement.LatticeGirders[i].Name.ToString(ci)}\", strategy.Arrangement.LatticeGirders({i}).Name)");
                    }
                    sb.AppendLine("");
                }
            }
            // This is the counterpart to the exclusion above: HDB-Z results go
            // through the HdbZ calculation.
            if (position.Common.Product.Equals(EProduct.HDB) && position.Arrangement.Art == SOLRITO.Contracts.EnumDictionary.HDBArt.HDBZ)
                HdbZResults();
            // Prefabricated-slab bond results follow the same condition as the bond input above.
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab)
                sb.AppendLine(BondProofResults());


            // End Sub ends the generated VB procedure; the HDBS path writes a closing brace
            // instead.
            sb.AppendLine();
            sb.AppendLine("End Sub");

            // The returned text is the whole content of sb, header included.
            return sb.ToString();
        }

        /// <summary>
        /// Writes the shear head type line for the DURA block in CreateTest. Each listed enum value
        /// maps to one assignment line with the enum's full path. A value not listed in the switch
        /// writes only the heading and the blank line, so the generated script assigns no type.
        /// </summary>
        protected string SteelShearHeadType()
        {
            var sb = new StringBuilder();

            sb.AppendLine("'Art des Stahlpilzes");
            switch (position.StealShearHead.Type)
            {
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbAN:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbAN 'AN");
                    break;
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.Auto:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.Auto 'Auto");
                    break;
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbDN:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbDN 'DN");
                    break;
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbHN:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.hdbHN 'HN");
                    break;
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.DURA:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.DURA 'DURA");
                    break;
                case SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.HSP:
                    sb.AppendLine("Pos.StealShearHead.Type = SOLRITO.Contracts.EnumDictionary.ESteelShearHeadType.HSP 'HSP");
                    break;
            }
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Replaces the base load section. VEd and the load increase percentage are always written,
        /// the moments only for an EC2 load increase provider, and the soil pressure block only for
        /// bottom plates and single foundations. The text is built locally and returned for
        /// CreateTest to append.
        /// </summary>
        protected override string Loads()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Belastung und Lasterhöhung");
            // The C# side uses Pointload.kN while the generated text writes PointLoad.kN. VB
            // ignores identifier case, so the generated line compiles regardless of that casing.
            sb.AppendLine($"Pos.Loads.StaticLoad.VEd(PointLoad.kN) = {position.Loads.StaticLoad.get_VEd(Pointload.kN).ToString(ci)}");
            sb.AppendLine($"Pos.Loads.StaticLoad.LoadIncreasePercent = {position.Loads.StaticLoad.LoadIncreasePercent.ToString(ci)}");
            var loadIncreaseSerivce = ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
            // Mx and M_Y are set as inputs only when the provider implements ILoadIncreaseEC2.
            // With an ETA provider the moments are not written here and are instead asserted after
            // Refresh in the result blocks.
            if (loadIncreaseSerivce != null && loadIncreaseSerivce.LoadIncreaseProvider != null && loadIncreaseSerivce.LoadIncreaseProvider is ILoadIncreaseEC2)
            {
                sb.AppendLine($"Pos.Loads.StaticLoad.Mx(PointMoment.kNm) = {position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci)}");
                sb.AppendLine($"Pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = {position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci)}");
            }
            sb.AppendLine();

            // Soil pressure input exists only for bottom plates and single foundations.
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
            {
                sb.AppendLine("'Bodenpressung");
                sb.AppendLine($"Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = {position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2).ToString(ci)}");
                // IsLoadDin4149 is written with ToString(), giving True or False, which the
                // generated VB accepts as a boolean literal.
                sb.AppendLine($"Pos.Loads.StaticLoad.IsLoadDin4149 = {position.Loads.StaticLoad.IsLoadDin4149.ToString()}");
                if (position.Loads.StaticLoad.IsLoadDin4149)
                {
                    // The earthquake punching force is emitted only when the DIN 4149 flag is set.
                    // Value(Pointload.kN) gives kN, which matches the unit named in the generated
                    // assignment.
                    sb.AppendLine($"Pos.Loads.StaticLoad.PunchingShearforceEarthquake(PointLoad.kN) = {position.Loads.StaticLoad.PunchingShearforceEarthquake.Value(Pointload.kN).ToString(ci)}");
                    // Because && binds tighter than ||, a bottom plate always gets Sigma0Earthquake,
                    // while a single foundation gets it only when IsSigma0Auto is set.
                    if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation && position.Loads.StaticLoad.IsSigma0Auto)
                        sb.AppendLine($"Pos.Loads.StaticLoad.Sigma0Earthquake(Distributedload.kN_m2) = {position.Loads.StaticLoad.get_Sigma0Earthquake(Distributedload.kN_m2).ToString(ci)}");
                }
                sb.AppendLine();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Extends the base column text with the edge slope inputs. The builder starts with
        /// base.Column(), so the base lines stay first. The heading is appended even when no edge
        /// flag is set.
        /// </summary>
        protected override string Column()
        {
            StringBuilder sb = new StringBuilder(base.Column());
            sb.AppendLine("'Randneigung");
            // Left or right edges use c_Angle, and upper or lower edges use e_Angle. For example,
            // a column with both a left and an upper edge writes both angles.
            if (position.Geometry.Column.IsEdgeLeft || position.Geometry.Column.IsEdgeRight)
                sb.AppendLine($"Pos.Geometry.Column.c_Angle(Degree.DEG) = {position.Geometry.Column.get_c_Angle(SellaVia.Measurement.Degree.DEG).ToString(ci)}");
            if (position.Geometry.Column.IsEdgeUp || position.Geometry.Column.IsEdgeDown)
                sb.AppendLine($"Pos.Geometry.Column.e_Angle(Degree.DEG) = {position.Geometry.Column.get_e_Angle(SellaVia.Measurement.Degree.DEG).ToString(ci)}");
            // The blank separator is written only when at least one edge flag is set, so a column
            // with no edge flags ends right after the heading.
            if (position.Geometry.Column.IsEdgeLeft || position.Geometry.Column.IsEdgeRight || position.Geometry.Column.IsEdgeUp || position.Geometry.Column.IsEdgeDown)
                sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Picks the HDB-Z calculation to assert. A plain CalculationEU is used as it is. Otherwise
        /// the strategy is taken as a CalculationDE whose BaseCalculation holds the static result
        /// and whose SeismicResults may hold a second one. The generated lines mirror each choice,
        /// so the script reaches the same object.
        /// </summary>
        protected void HdbZResults()
        {
            HdbZ.Calculation.ETA.CalculationEU strategy = CalculationService.CalculationStrategy as HdbZ.Calculation.ETA.CalculationEU;
            if (strategy != null)
            {
                // In the plain case the script casts Calculation.CalculationStrategy directly,
                // matching the C# cast above.
                sb.AppendLine("Dim strategy = CType(Calculation.CalculationStrategy, HdbZ.Calculation.ETA.CalculationEU)");
                sb.AppendLine();
                HdbZResults(strategy);
            }
            else
            {
                var ETAStrategy = (CalculationService.CalculationStrategy as HdbZ.Calculation.ETA.CalculationDE).BaseCalculation as HdbZ.Calculation.ETA.CalculationEU;
                // The 'statische Werte' heading is written only when a seismic result follows, so
                // a test without seismic data has no split headings.
                if ((CalculationService.CalculationStrategy as HdbZ.Calculation.ETA.CalculationDE).SeismicResults != null)
                    sb.AppendLine("'--- statische Werte");
                sb.AppendLine("Dim strategy = CType((CType(Calculation.CalculationStrategy, HdbZ.Calculation.ETA.CalculationDE)).BaseCalculation, HdbZ.Calculation.ETA.CalculationEU)");
                sb.AppendLine();
                HdbZResults(ETAStrategy);
                var hdbzSeismic = (CalculationService.CalculationStrategy as HdbZ.Calculation.ETA.CalculationDE).SeismicResults as HdbZ.Calculation.ETA.CalculationEU;
                if (hdbzSeismic != null)
                {
                    sb.AppendLine();
                    sb.AppendLine("'--- Werte aus der Erdbebenberechnung");
                    // The seismic block reassigns strategy instead of declaring it again, because
                    // VB rejects a second Dim of the same name in one scope. Every assertion
                    // written next refers to the seismic object.
                    sb.AppendLine("strategy = CType((CType(Calculation.CalculationStrategy, HdbZ.Calculation.ETA.CalculationDE)).SeismicResults, HdbZ.Calculation.ETA.CalculationEU)");
                    sb.AppendLine();
                    // Passing false skips the load increase block, so Refresh and its assertions
                    // appear only once, in the static part.
                    HdbZResults(hdbzSeismic, false);
                }
            }
        }

        /// <summary>
        /// Writes the HDB-Z assertions for one calculation object into sb. The caller has already
        /// emitted a line that points the script's strategy at the matching object, so every line
        /// here uses the name strategy.
        /// </summary>
        protected void HdbZResults(HdbZ.Calculation.ETA.CalculationEU strategy, bool withLoadIncrease = true)
        {
            sb.AppendLine("'Eingabewerte");
            sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
            // For foundations, SIGMA_0 is multiplied by 1000 on both sides. For example, a SIGMA_0
            // of 0.15 is written as 150 and labelled kN/m².
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
                sb.AppendLine($"Assert.AreEqual({(strategy.SIGMA_0 * 1000).ToString(ci)}, strategy.SIGMA_0 * 1000, 0.0001) '[kN/m²]");
            sb.AppendLine($"Assert.AreEqual({strategy.BetaFactor.ToString(ci)}, strategy.BetaFactor, 0.0001)");
            sb.AppendLine($"Assert.AreEqual({strategy.h.ToString(ci)}, strategy.h, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.d.ToString(ci)}, strategy.d, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.a.ToString(ci)}, strategy.a, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.b.ToString(ci)}, strategy.b, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.c.ToString(ci)}, strategy.c, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.e.ToString(ci)}, strategy.e, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.co.ToString(ci)}, strategy.co, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.cu.ToString(ci)}, strategy.cu, 0.0001) '[mm]");
            // Unlike the Pririra block, this block also asserts lx and ly of the calculation among
            // the input values.
            sb.AppendLine($"Assert.AreEqual({strategy.lx.ToString(ci)}, strategy.lx, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.ly.ToString(ci)}, strategy.ly, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual(\"{strategy.Concrete}\", strategy.Concrete)");
            sb.AppendLine($"Assert.AreEqual({strategy.roh.ToString(ci)}, strategy.roh, 0.0001) '[%]");
            sb.AppendLine();

            var loadIncreaseSerivce = ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
            // This is the same service check as in CreateTest, with withLoadIncrease added so that
            // the seismic pass can leave the block out.
            if (loadIncreaseSerivce != null && loadIncreaseSerivce.LoadIncreaseProvider != null && loadIncreaseSerivce.LoadIncreaseProvider is ILoadIncreaseETA && withLoadIncrease)
            {
                var loadIncreaseCalcualtion = loadIncreaseSerivce.LoadIncreaseProvider as ILoadIncreaseETA;
                sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                sb.AppendLine("Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService)");
                sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseETA = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseETA)");
                sb.AppendLine("loadIncreaseCalcualtion.Refresh()");
                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.kx.ToString(ci)}, loadIncreaseCalcualtion.kx, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.ky.ToString(ci)}, loadIncreaseCalcualtion.ky, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1x(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1x(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1y(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1y(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.LoadIncrease.ToString(ci)}, loadIncreaseCalcualtion.LoadIncrease, 0.0001)");
                sb.AppendLine("");
            }

            sb.AppendLine("'Ergebisse");
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
            {
                // The C# side reads ACrit while the generated side names Acrit. VB ignores case,
                // so the generated line compiles regardless of that casing.
                sb.AppendLine($"Assert.AreEqual({(strategy.ACrit / 100).ToString(ci)}, strategy.Acrit / 100, 0.0001) '[cm²]");
                sb.AppendLine();
            }

            sb.AppendLine("'innerer Rundschnitt");
            sb.AppendLine($"Assert.AreEqual({strategy.u0.ToString(ci)}, strategy.u0, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.u1.ToString(ci)}, strategy.u1, 0.0001) '[mm]");
            // ls_ACrit is compared unscaled. The next line asserts ACrit again divided by 1000000,
            // so an ACrit of 2500000 gives 2.5 here and 25000 in the foundation block above.
            sb.AppendLine($"Assert.AreEqual({strategy.ls_ACrit.ToString(ci)}, strategy.ls_ACrit, 0.0001) '[m2]");
            sb.AppendLine($"Assert.AreEqual({(strategy.ACrit / 1000000).ToString(ci)}, strategy.ACrit / 1E+6, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.kappa.ToString(ci)}, strategy.kappa, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRdc / 1000).ToString(ci)}, strategy.VRdc / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRdmax / 1000.0).ToString(ci)}, strategy.VRdmax / 1000, 0.0001) '[kN]");
            sb.AppendLine();

            sb.AppendLine("'äußerer Rundschnitt");
            // vRdc_a_m2 is multiplied by 1000 on both sides, while UReq and LsReq are divided by
            // 10. For example, a UReq of 2350 appears as 235, labelled cm.
            sb.AppendLine($"Assert.AreEqual({(strategy.vRdc_a_m2 * 1000).ToString(ci)}, strategy.vRdc_a_m2 * 1000, 0.0001) '[kN/m2]");
            sb.AppendLine($"Assert.AreEqual({(strategy.UReq / 10.0).ToString(ci)}, strategy.UReq / 10, 0.0001) '[cm]");
            sb.AppendLine($"Assert.AreEqual({(strategy.LsReq / 10.0).ToString(ci)}, strategy.LsReq / 10, 0.0001) '[cm]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRdc_a / 1000).ToString(ci)}, strategy.VRdc_a / 1000, 0.0001) '[kN]");
            sb.AppendLine();
            // VRdcs and VRdcs_total follow after a blank line and are scaled by 1000 like the
            // other forces.
            sb.AppendLine($"Assert.AreEqual({(strategy.VRdcs / 1000.0).ToString(ci)}, strategy.VRdcs / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRdcs_total / 1000.0).ToString(ci)}, strategy.VRdcs_total / 1000, 0.0001) '[kN]");
            sb.AppendLine();

            // Element checks run only when an arrangement with at least one element exists. The
            // count and the name of the first element are the only values asserted.
            if (strategy.Arrangement != null && strategy.Arrangement.Elements.Count > 0)
            {
                sb.AppendLine("'Typen");
                sb.AppendLine($"Assert.AreEqual({strategy.Arrangement.Elements.Count.ToString()}, strategy.Arrangement.Elements.Count)");
                sb.AppendLine($"Assert.AreEqual(\"{strategy.Arrangement.Elements[0].ElementName}\", strategy.Arrangement.Elements(0).ElementName)");
            }
        }

        /// <summary>
        /// Picks the HDB calculation to assert by trying three shapes in order. The first is a
        /// plain ETACalculation, the second the SelectedVariant of an ETAVariantsCalculation.
        /// Otherwise it takes the BaseCalculation and the optional SeismicCalculation of an
        /// ETADCalculation. Each branch writes a script line that reaches the same object before
        /// HdbResults writes the assertions.
        /// </summary>
        protected void HdbResults()
        {
            ETACalculation strategy;
            strategy = CalculationService.CalculationStrategy as ETACalculation;
            if (strategy != null)
            {
                sb.AppendLine("Dim strategy = CType(Calculation.CalculationStrategy, ETACalculation)");
                sb.AppendLine();
                HdbResults(strategy);
            }
            //Parameterstudie
            else if ((CalculationService.CalculationStrategy as ETAVariantsCalculation) != null)
            {
                // For the variants calculation only the selected variant is asserted; the other
                // variants get no lines.
                strategy = (CalculationService.CalculationStrategy as ETAVariantsCalculation).SelectedVariant as ETACalculation;
                sb.AppendLine("Dim strategy = CType((CType(Calculation.CalculationStrategy, ETAVariantsCalculation)).SelectedVariant, ETACalculation)");
                sb.AppendLine();
                HdbResults(strategy);
            }
            //ETACalculation
            else
            {
                ETACalculation ETAStrategy = (CalculationService.CalculationStrategy as ETADCalculation).BaseCalculation as ETACalculation;
                // As in the HDB-Z writer, the static heading appears only when a seismic
                // calculation is present to follow it.
                if ((CalculationService.CalculationStrategy as ETADCalculation).SeismicCalculation != null)
                    sb.AppendLine("'--- statische Werte");
                sb.AppendLine("Dim strategy = CType((CType(Calculation.CalculationStrategy, Calculation.Kernel.ETA.ETADCalculation)).BaseCalculation, ETACalculation)");
                sb.AppendLine();
                HdbResults(ETAStrategy);
                ETACalculation hdbSeismic = (CalculationService.CalculationStrategy as ETADCalculation).SeismicCalculation as ETACalculation;
                if (hdbSeismic != null)
                {
                    sb.AppendLine();
                    sb.AppendLine("'--- Werte aus der Erdbebenberechnung");
                    // Reassigning strategy instead of declaring it again keeps the generated VB
                    // valid, and it points the seismic assertions at SeismicCalculation.
                    sb.AppendLine("strategy = CType((CType(Calculation.CalculationStrategy, Calculation.Kernel.ETA.ETADCalculation)).SeismicCalculation, ETACalculation)");
                    sb.AppendLine();
                    // With false, the seismic pass writes no load increase block; Refresh and its
                    // checks stay in the static part only.
                    HdbResults(hdbSeismic, false);
                }
            }
        }

        /// <summary>
        /// Writes the HDB assertions for one ETACalculation into sb, using the script name
        /// strategy. Steel shear head values appear in four places, only when WithSteelShearHead is
        /// set. Without a shear head, the same calculation type yields a shorter test.
        /// </summary>
        protected void HdbResults(ETACalculation strategy, bool withLoadIncrease = true)
        {
            sb.AppendLine("'Eingabewerte");
            sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
                sb.AppendLine($"Assert.AreEqual({(strategy.SIGMA_0 * 1000).ToString(ci)}, strategy.SIGMA_0 * 1000, 0.0001) '[kN/m²]");
            // ETACalculation exposes BetaFak, dm and Beton where the Pririra and HDB-Z blocks use
            // BetaFactor, d and Concrete. The generated lines use these names so that they match
            // ETACalculation.
            sb.AppendLine($"Assert.AreEqual({strategy.BetaFak.ToString(ci)}, strategy.BetaFak, 0.0001)");
            sb.AppendLine($"Assert.AreEqual({strategy.h.ToString(ci)}, strategy.h, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.dm.ToString(ci)}, strategy.dm, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.a.ToString(ci)}, strategy.a, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.b.ToString(ci)}, strategy.b, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.c.ToString(ci)}, strategy.c, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.e.ToString(ci)}, strategy.e, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.co.ToString(ci)}, strategy.co, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.cu.ToString(ci)}, strategy.cu, 0.0001) '[mm]");

            if (strategy.WithSteelShearHead)
            {
                // cSSH is a plain number, while A, B and h of the shear head are measures read in
                // mm. The generated side calls them with Linear.mm.
                sb.AppendLine($"Assert.AreEqual({strategy.cSSH.ToString(ci)}, strategy.cSSH, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.SteelShearHead.A.Value(Linear.mm).ToString(ci)}, strategy.SteelShearHead.A(Linear.mm), 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.SteelShearHead.B.Value(Linear.mm).ToString(ci)}, strategy.SteelShearHead.B(Linear.mm), 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.SteelShearHead.h.Value(Linear.mm).ToString(ci)}, strategy.SteelShearHead.h(Linear.mm), 0.0001) '[mm]");
            }
            sb.AppendLine($"Assert.AreEqual({strategy.lx.ToString(ci)}, strategy.lx, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.ly.ToString(ci)}, strategy.ly, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual(\"{strategy.Beton}\", strategy.Beton)");

            sb.AppendLine($"Assert.AreEqual({strategy.roh.ToString(ci)}, strategy.roh, 0.0001) '[%]");
            sb.AppendLine();

            var loadIncreaseSerivce = ApplicationServices.GetInstance().GetService(typeof(ILoadIncreaseService)) as ILoadIncreaseService;
            // The load increase block is written only for an ETA provider and only when
            // withLoadIncrease is true, so the seismic pass leaves it out.
            if (loadIncreaseSerivce != null && loadIncreaseSerivce.LoadIncreaseProvider != null && loadIncreaseSerivce.LoadIncreaseProvider is ILoadIncreaseETA && withLoadIncrease)
            {
                var loadIncreaseCalcualtion = loadIncreaseSerivce.LoadIncreaseProvider as ILoadIncreaseETA;
                sb.AppendLine("'Berechnen Lasterhöhungsfaktor");
                sb.AppendLine("Dim LoadIncreaseService As ILoadIncreaseService = CType(ApplicationServices.GetInstance().GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService)");
                sb.AppendLine("Dim loadIncreaseCalcualtion As ILoadIncreaseETA = CType(LoadIncreaseService.LoadIncreaseProvider, ILoadIncreaseETA)");
                sb.AppendLine("loadIncreaseCalcualtion.Refresh()");
                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.Mx(PointMoment.kNm), 0.0001) '[kNm]");
                sb.AppendLine($"Assert.AreEqual({position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci)}, Pos.Loads.StaticLoad.M_Y(PointMoment.kNm), 0.0001) '[kNm]");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.kx.ToString(ci)}, loadIncreaseCalcualtion.kx, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.ky.ToString(ci)}, loadIncreaseCalcualtion.ky, 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1x(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1x(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.get_W1y(Surface.cm2).ToString(ci)}, loadIncreaseCalcualtion.W1y(Surface.cm2), 0.0001)");
                sb.AppendLine($"Assert.AreEqual({loadIncreaseCalcualtion.LoadIncrease.ToString(ci)}, loadIncreaseCalcualtion.LoadIncrease, 0.0001)");
                sb.AppendLine("");
            }

            sb.AppendLine("'Ergebisse");
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
            {
                // For foundations, Acrit is divided by 100 on both sides, as in the other result
                // writers.
                sb.AppendLine($"Assert.AreEqual({(strategy.Acrit / 100).ToString(ci)}, strategy.Acrit / 100, 0.0001) '[cm²]");
                sb.AppendLine();
            }

            sb.AppendLine("'innerer Rundschnitt");
            sb.AppendLine($"Assert.AreEqual({strategy.u0.ToString(ci)}, strategy.u0, 0.0001) '[mm]");
            // This calculation reports the critical perimeter as ucrit, where the Pririra and
            // HDB-Z blocks assert u1.
            sb.AppendLine($"Assert.AreEqual({strategy.ucrit.ToString(ci)}, strategy.ucrit, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({strategy.kappa.ToString(ci)}, strategy.kappa, 0.0001) '[mm]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VEd / 1000).ToString(ci)}, strategy.VEd / 1000, 0.0001) '[kN]");
            if (strategy.WithSteelShearHead)
            {
                sb.AppendLine($"Assert.AreEqual({strategy.kpu_sl.ToString(ci)}, strategy.kpu_sl, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.kpu_fo.ToString(ci)}, strategy.kpu_fo, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.max_u0_d.ToString(ci)}, strategy.max_u0_d, 0.0001) "); //Ausgabe in m, da Projektwert
            }
            // VRdC11 is asserted only for bottom plates and single foundations, while VRd_max_HDB
            // follows for every slab type.
            if (position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation)
                sb.AppendLine($"Assert.AreEqual({(strategy.VRdC11 / 1000).ToString(ci)}, strategy.VRdC11 / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRd_max_HDB / 1000.0).ToString(ci)}, strategy.VRd_max_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine();

            sb.AppendLine("'äußerer Rundschnitt");
            sb.AppendLine($"Assert.AreEqual({strategy.vRd_ct_m_crit.ToString(ci)}, strategy.vRd_ct_m_crit, 0.0001) '[kN]");
            // ua_HDB and erf_ls_HDB are divided by 10 for the cm label. For example, a ua_HDB of
            // 1800 is written as 180.
            sb.AppendLine($"Assert.AreEqual({(strategy.ua_HDB / 10.0).ToString(ci)}, strategy.ua_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine($"Assert.AreEqual({(strategy.erf_ls_HDB / 10.0).ToString(ci)}, strategy.erf_ls_HDB / 10, 0.0001) '[cm]");
            if (strategy.WithSteelShearHead)
            {
                // With a shear head, the provided and required outer radius and the critical
                // distance to u1 are added in mm.
                sb.AppendLine($"Assert.AreEqual({strategy.r_out_prov.ToString(ci)}, strategy.r_out_prov, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.r_out_req.ToString(ci)}, strategy.r_out_req, 0.0001) '[mm]");
                sb.AppendLine($"Assert.AreEqual({strategy.a_crit_Distance_Column_u1.ToString(ci)}, strategy.a_crit_Distance_Column_u1, 0.0001) '[mm]");
            }
            sb.AppendLine();
            // VRd_ct_a_HDB and VRd_sy are forces divided by 1000 like VEd.
            sb.AppendLine($"Assert.AreEqual({(strategy.VRd_ct_a_HDB / 1000.0).ToString(ci)}, strategy.VRd_ct_a_HDB / 1000, 0.0001) '[kN]");
            sb.AppendLine($"Assert.AreEqual({(strategy.VRd_sy / 1000).ToString(ci)}, strategy.VRd_sy / 1000, 0.0001) '[kN]");
            sb.AppendLine();

            sb.AppendLine("'Typen");
            // Elementanzahl is written with ToString() and compared without a tolerance. The inner
            // and outer type names are compared as quoted strings.
            sb.AppendLine($"Assert.AreEqual({strategy.Elementanzahl.ToString()}, strategy.Elementanzahl)");
            sb.AppendLine($"Assert.AreEqual(\"{strategy.TypInnen}\", strategy.TypInnen)");
            sb.AppendLine($"Assert.AreEqual(\"{strategy.TypAussen}\", strategy.TypAussen)");

            if (strategy.WithSteelShearHead)
            {
                // With a shear head, its name, the required bar area and the cost value close the
                // block, each under the usual tolerance except the name.
                sb.AppendLine($"Assert.AreEqual(\"{strategy.SteelShearHead.Name}\", strategy.SteelShearHead.Name)");
                sb.AppendLine($"Assert.AreEqual({strategy.Asw_bu_bars_req.ToString(ci)}, strategy.Asw_bu_bars_req, 0.0001) '[mm²]");
                sb.AppendLine($"Assert.AreEqual({strategy.Costs.ToString(ci)}, strategy.Costs, 0.0001)");
            }
        }

        /// <summary>
        /// Builds the C#-style test for an HDBS position. It writes the header, options, anchor,
        /// slab, support, material and loads, then the model hand-over and Calculation.Start. Then
        /// come the assertions for the left side on intermediate supports and for the right side
        /// always. Input sections return their own text, while the results are appended straight
        /// into sb, which is returned after a closing brace.
        /// </summary>
        protected string CreateHDBSTest()
        {
            sb.Append(HeaderCSharp($"{position.Common.DesignCode}Test"));
            // Replace rewrites every occurrence of HDBPosition Pos in sb into IPositionHDBS Pos.
            // If that exact phrase is not present, sb stays unchanged.
            sb.Replace("HDBPosition Pos", "IPositionHDBS Pos");

            //options
            sb.AppendLine("//Optionen");
            // Enum values are written as the type name plus the member name from ToString(), which
            // gives valid C# enum expressions. The embedded newline after SupportType adds a blank
            // line after AppendLine's own line break.
            sb.AppendLine($"Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.{positionHDBS.Common.ShearReinforcementInputType};");
            sb.AppendLine($"Pos.Common.SupportType = ESupportType.{positionHDBS.Common.SupportType};\n");

            sb.Append(AnchorHDBS());

            sb.Append(SlabHDBS());

            sb.Append(ColumnHDBS());

            sb.Append(MaterialHDBS());

            sb.Append(LoadsHDBS());

            // In C# form the model is assigned as a property and Start is a statement ending in a
            // semicolon, unlike the VB calls in CreateTest.
            sb.AppendLine("ViewController.Model = Pos;");
            sb.AppendLine("Calculation.Start();");
            sb.AppendLine();

            sb.AppendLine("//--------------------- Ergebnisse\n");

            // The generated test declares EC2 once and a results variable that each side assigns.
            // The assertions themselves go through EC2.Left and EC2.Right.
            sb.AppendLine("HDBSCalculationEC2 EC2 = Calculation.CalculationStrategy as HDBSCalculationEC2;");
            sb.AppendLine("IEC2ResultHDBSValues results;");
            sb.AppendLine();

            // Expected values are read from the HDBSCalculationEC2 that CalculationService holds
            // now, so its calculation has to have run before the test is generated.
            var strategy = CalculationService.CalculationStrategy as HDBSCalculationEC2;
            // The left side is written only for intermediate supports. For any other support type
            // the test contains right-side results only, with no heading for them.
            if (positionHDBS.Common.SupportType == ESupportType.IntermediatesSupports)
            {
                sb.AppendLine("//Ergebnisse auf der linken Seite");
                var calculation = strategy.Left;
                sb.AppendLine("results = EC2.Left as IEC2ResultHDBSValues;");
                sb.AppendLine($"Assert.AreEqual({calculation.a_sw_prov.ToString(ci)}, EC2.Left.a_sw_prov, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.Ad.ToString(ci)}, EC2.Left.Ad, 0.0001);");
                // Enum results carry their type name, for example EAnchorAlignment followed by the
                // member name, so the comparison is between enum values.
                sb.AppendLine($"Assert.AreEqual(EAnchorAlignment.{calculation.Alignment.ToString()}, EC2.Left.Alignment);");
                sb.AppendLine($"Assert.AreEqual({calculation.Alpha.ToString(ci)}, EC2.Left.Alpha, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.AsVd.ToString(ci)}, EC2.Left.AsVd, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.beff.ToString(ci)}, EC2.Left.beff, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.co.ToString(ci)}, EC2.Left.co, 0.0001);");
                sb.AppendLine($"Assert.AreEqual(\"{calculation.Concrete.ToString(ci)}\", EC2.Left.Concrete);");
                sb.AppendLine($"Assert.AreEqual({calculation.cotTheta.ToString(ci)}, EC2.Left.cotTheta, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.cu.ToString(ci)}, EC2.Left.cu, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.dA.ToString(ci)}, EC2.Left.dA, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.DistributedGdQd.ToString(ci)}, EC2.Left.DistributedGdQd, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.dm.ToString(ci)}, EC2.Left.dm, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.Dmax.ToString(ci)}, EC2.Left.Dmax, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.ElementsOnRail.Count.ToString(ci)}, EC2.Left.ElementsOnRail.Count);");
                sb.AppendLine($"Assert.AreEqual({calculation.h.ToString(ci)}, EC2.Left.h, 0.0001);");
                sb.AppendLine($"Assert.AreEqual(HDB.Calculation.Kernel.EnumDictionary.eHDBArt.{calculation.HDBArt.ToString()}, EC2.Left.HDBArt);");
                // Booleans go through ToLower because bool.ToString gives True or False, while C#
                // needs true and false.
                sb.AppendLine($"Assert.AreEqual({calculation.IsdAauto.ToString(ci).ToLower()}, EC2.Left.IsdAauto);");
                sb.AppendLine($"Assert.AreEqual({calculation.IsDataWritingBack.ToString(ci).ToLower()}, EC2.Left.IsDataWritingBack);");
                sb.AppendLine($"Assert.AreEqual({calculation.IsReinforcementNessessary.ToString(ci).ToLower()}, EC2.Left.IsReinforcementNessessary);");
                sb.AppendLine($"Assert.AreEqual({calculation.IsRepeated.ToString(ci).ToLower()}, EC2.Left.IsRepeated);");
                // lA, LineA, LineGdQd and max_nL are asserted without a tolerance, so the
                // generated test expects exact equality for them.
                sb.AppendLine($"Assert.AreEqual({calculation.lA.ToString(ci)}, EC2.Left.lA);");
                sb.AppendLine($"Assert.AreEqual({calculation.LineA.ToString(ci)}, EC2.Left.LineA);");
                sb.AppendLine($"Assert.AreEqual({calculation.LineGdQd.ToString(ci)}, EC2.Left.LineGdQd);");
                sb.AppendLine($"Assert.AreEqual(ELoadOption.{calculation.LoadOption.ToString()}, EC2.Left.LoadOption);");
                sb.AppendLine($"Assert.AreEqual({calculation.max_nL.ToString(ci)}, EC2.Left.max_nL);");
                sb.AppendLine($"Assert.AreEqual({calculation.md_mRd.ToString(ci)}, EC2.Left.md_mRd, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.PointA.ToString(ci)}, EC2.Left.PointA, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.PointB.ToString(ci)}, EC2.Left.PointB, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.PointGdQd.ToString(ci)}, EC2.Left.PointGdQd, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.req_As_sw.ToString(ci)}, EC2.Left.req_As_sw, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.req_As_sw_m2.ToString(ci)}, EC2.Left.req_As_sw_m2, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.req_dA.ToString(ci)}, EC2.Left.req_dA, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.RhoL.ToString(ci)}, EC2.Left.RhoL, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.sa.ToString(ci)}, EC2.Left.sa, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.sb.ToString(ci)}, EC2.Left.sb, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.SbLikeSa.ToString(ci).ToLower()}, EC2.Left.SbLikeSa);");
                sb.AppendLine($"Assert.AreEqual(EShearReinforcementInputType.{calculation.ShearReinforcementInputType.ToString()}, EC2.Left.ShearReinforcementInputType);");
                sb.AppendLine($"Assert.AreEqual(ESlabWidthOption.{calculation.SlabWidthOption.ToString()}, EC2.Left.SlabWidthOption);");
                // A StudrailPositions of null is asserted as null. Otherwise only the number of
                // positions in PositionList is checked.
                if (calculation.StudrailPositions == null)
                    sb.AppendLine("Assert.AreEqual(null, EC2.Left.StudrailPositions);");
                else
                    sb.AppendLine($"Assert.AreEqual({calculation.StudrailPositions.PositionList.Count.ToString(ci)}, EC2.Left.StudrailPositions.PositionList.Count, 0.0001);");
                sb.AppendLine($"Assert.AreEqual(\"{calculation.StudrailType.ToString(ci)}\", EC2.Left.StudrailType);");
                sb.AppendLine($"Assert.AreEqual(ESupportType.{calculation.SupportType.ToString()}, EC2.Left.SupportType);");
                sb.AppendLine($"Assert.AreEqual({calculation.t.ToString(ci)}, EC2.Left.t, 0.0001);");
                sb.AppendLine($"Assert.AreEqual(EMaterialTransversReinforcement.{calculation.TransversReinforcementOption.ToString()}, EC2.Left.TransversReinforcementOption);");
                sb.AppendLine($"Assert.AreEqual({calculation.Vda.ToString(ci)}, EC2.Left.Vda, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.VEdc.ToString(ci)}, EC2.Left.VEdc, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.VEdmax.ToString(ci)}, EC2.Left.VEdmax, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.VRdc.ToString(ci)}, EC2.Left.VRdc, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.VRdc_max.ToString(ci)}, EC2.Left.VRdc_max, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.VRds.ToString(ci)}, EC2.Left.VRds, 0.0001);");
                sb.AppendLine($"Assert.AreEqual({calculation.z.ToString(ci)}, EC2.Left.z, 0.0001);");
                sb.AppendLine("\n//Ergebnisse auf der rechten Seite");
            }
            // The right side is written for every support type. Its lines mirror the left block
            // one for one, with Left replaced by Right.
            var calculation1 = strategy.Right;
            sb.AppendLine("results = EC2.Right as IEC2ResultHDBSValues;");
            sb.AppendLine($"Assert.AreEqual({calculation1.a_sw_prov.ToString(ci)}, EC2.Right.a_sw_prov, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.Ad.ToString(ci)}, EC2.Right.Ad, 0.0001);");
            sb.AppendLine($"Assert.AreEqual(EAnchorAlignment.{calculation1.Alignment.ToString()}, EC2.Right.Alignment);");
            sb.AppendLine($"Assert.AreEqual({calculation1.Alpha.ToString(ci)}, EC2.Right.Alpha, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.AsVd.ToString(ci)}, EC2.Right.AsVd, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.beff.ToString(ci)}, EC2.Right.beff, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.co.ToString(ci)}, EC2.Right.co, 0.0001);");
            sb.AppendLine($"Assert.AreEqual(\"{calculation1.Concrete.ToString(ci)}\", EC2.Right.Concrete);");
            sb.AppendLine($"Assert.AreEqual({calculation1.cotTheta.ToString(ci)}, EC2.Right.cotTheta, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.cu.ToString(ci)}, EC2.Right.cu, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.dA.ToString(ci)}, EC2.Right.dA, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.DistributedGdQd.ToString(ci)}, EC2.Right.DistributedGdQd, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.dm.ToString(ci)}, EC2.Right.dm, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.Dmax.ToString(ci)}, EC2.Right.Dmax, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.ElementsOnRail.Count.ToString(ci)}, EC2.Right.ElementsOnRail.Count);");
            sb.AppendLine($"Assert.AreEqual({calculation1.h.ToString(ci)}, EC2.Right.h, 0.0001);");
            sb.AppendLine($"Assert.AreEqual(HDB.Calculation.Kernel.EnumDictionary.eHDBArt.{calculation1.HDBArt.ToString()}, EC2.Right.HDBArt);");
            sb.AppendLine($"Assert.AreEqual({calculation1.IsdAauto.ToString(ci).ToLower()}, EC2.Right.IsdAauto);");
            sb.AppendLine($"Assert.AreEqual({calculation1.IsDataWritingBack.ToString(ci).ToLower()}, EC2.Right.IsDataWritingBack);");
            sb.AppendLine($"Assert.AreEqual({calculation1.IsReinforcementNessessary.ToString(ci).ToLower()}, EC2.Right.IsReinforcementNessessary);");
            sb.AppendLine($"Assert.AreEqual({calculation1.IsRepeated.ToString(ci).ToLower()}, EC2.Right.IsRepeated);");
            sb.AppendLine($"Assert.AreEqual({calculation1.lA.ToString(ci)}, EC2.Right.lA);");
            sb.AppendLine($"Assert.AreEqual({calculation1.LineA.ToString(ci)}, EC2.Right.LineA);");
            sb.AppendLine($"Assert.AreEqual({calculation1.LineGdQd.ToString(ci)}, EC2.Right.LineGdQd);");
            sb.AppendLine($"Assert.AreEqual(ELoadOption.{calculation1.LoadOption.ToString()}, EC2.Right.LoadOption);");
            sb.AppendLine($"Assert.AreEqual({calculation1.max_nL.ToString(ci)}, EC2.Right.max_nL);");
            sb.AppendLine($"Assert.AreEqual({calculation1.md_mRd.ToString(ci)}, EC2.Right.md_mRd, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.PointA.ToString(ci)}, EC2.Right.PointA, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.PointB.ToString(ci)}, EC2.Right.PointB, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.PointGdQd.ToString(ci)}, EC2.Right.PointGdQd, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.req_As_sw.ToString(ci)}, EC2.Right.req_As_sw, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.req_As_sw_m2.ToString(ci)}, EC2.Right.req_As_sw_m2, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.req_dA.ToString(ci)}, EC2.Right.req_dA, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.RhoL.ToString(ci)}, EC2.Right.RhoL, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.sa.ToString(ci)}, EC2.Right.sa, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.sb.ToString(ci)}, EC2.Right.sb, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.SbLikeSa.ToString(ci).ToLower()}, EC2.Right.SbLikeSa);");
            sb.AppendLine($"Assert.AreEqual(EShearReinforcementInputType.{calculation1.ShearReinforcementInputType.ToString()}, EC2.Right.ShearReinforcementInputType);");
            sb.AppendLine($"Assert.AreEqual(ESlabWidthOption.{calculation1.SlabWidthOption.ToString()}, EC2.Right.SlabWidthOption);");
            if (calculation1.StudrailPositions == null)
                sb.AppendLine("Assert.AreEqual(null, EC2.Right.StudrailPositions);");
            else
                sb.AppendLine($"Assert.AreEqual({calculation1.StudrailPositions.PositionList.Count.ToString(ci)}, EC2.Right.StudrailPositions.PositionList.Count, 0.0001);");
            sb.AppendLine($"Assert.AreEqual(\"{calculation1.StudrailType.ToString(ci)}\", EC2.Right.StudrailType);");
            sb.AppendLine($"Assert.AreEqual(ESupportType.{calculation1.SupportType.ToString()}, EC2.Right.SupportType);");
            sb.AppendLine($"Assert.AreEqual({calculation1.t.ToString(ci)}, EC2.Right.t, 0.0001);");
            sb.AppendLine($"Assert.AreEqual(EMaterialTransversReinforcement.{calculation1.TransversReinforcementOption.ToString()}, EC2.Right.TransversReinforcementOption);");
            sb.AppendLine($"Assert.AreEqual({calculation1.Vda.ToString(ci)}, EC2.Right.Vda, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.VEdc.ToString(ci)}, EC2.Right.VEdc, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.VEdmax.ToString(ci)}, EC2.Right.VEdmax, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.VRdc.ToString(ci)}, EC2.Right.VRdc, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.VRdc_max.ToString(ci)}, EC2.Right.VRdc_max, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.VRds.ToString(ci)}, EC2.Right.VRds, 0.0001);");
            sb.AppendLine($"Assert.AreEqual({calculation1.z.ToString(ci)}, EC2.Right.z, 0.0001);");
            // The closing brace ends the generated C# body, where the VB path ends with End Sub.
            sb.AppendLine("}");

            return sb.ToString();
        }
        /// <summary>
        /// Writes the anchor inputs as C# statements that index each measure by its unit, such as
        /// Pos.AnchorConfig.Sa[Linear.mm] = value;.
        /// </summary>
        protected string AnchorHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Anker");
            sb.AppendLine($"Pos.AnchorConfig.Alignment = EAnchorAlignment.{positionHDBS.AnchorConfig.Alignment.ToString()};");
            // When Da is NaN, the C# expression double.NaN is written, because a bare NaN would
            // not compile. Otherwise ToString("0") rounds to whole millimetres, so 12.6 becomes
            // 13.
            sb.AppendLine($"Pos.AnchorConfig.Da[Linear.mm] = {(double.IsNaN(positionHDBS.AnchorConfig.Da.Value(Linear.mm)) ? "double.NaN" : positionHDBS.AnchorConfig.Da.Value(Linear.mm).ToString("0"))};");
            // The regex takes the first two words of the flags text, for example
            // "WithSteelShearHead, WithoutSteelShearHead"; if only one flag is set, only that
            // flag is emitted.
            System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(positionHDBS.AnchorConfig.InputOptions.ToString(), @"(\w+)(?:, ?(\w+))?"); //find EAnchorInputOptions in string --> Example: WithSteelShearHead, WithoutSteelShearHead
            // Group 1 becomes the first EAnchorInputOption member. Group 2 succeeds only when a
            // second name follows the comma, and it is then joined with |, giving a bitwise OR of
            // the two flags in C#.
            sb.AppendLine($"Pos.AnchorConfig.InputOptions = EAnchorInputOption.{match.Groups[1].Value}{(match.Groups[2].Success ? "|EAnchorInputOption." + match.Groups[2].Value : "")};");
            sb.AppendLine($"Pos.AnchorConfig.MaxAnchorCount = {positionHDBS.AnchorConfig.MaxAnchorCount.ToString()};");
            sb.AppendLine($"Pos.AnchorConfig.Sa[Linear.mm] = {positionHDBS.AnchorConfig.Sa.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.AnchorConfig.Sb[Linear.mm] = {positionHDBS.AnchorConfig.Sb.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine();

            return sb.ToString();
        }
        /// <summary>
        /// Writes the slab inputs in millimetres through Value(Linear.mm), together with the input
        /// option, slab type and slab width option as fully qualified enum members.
        /// </summary>
        protected string SlabHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Plattengeometrie");
            sb.AppendLine($"Pos.Geometry.Slab.H[Linear.mm] = {positionHDBS.Geometry.Slab.H.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.D[Linear.mm] = {positionHDBS.Geometry.Slab.D.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.Beff[Linear.mm] = {positionHDBS.Geometry.Slab.Beff.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.Co[Linear.mm] = {positionHDBS.Geometry.Slab.Co.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.Cu[Linear.mm] = {positionHDBS.Geometry.Slab.Cu.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.InputOptions = ESlabInputOption.{positionHDBS.Geometry.Slab.InputOptions.ToString()};");
            sb.AppendLine($"Pos.Geometry.Slab.Z[Linear.mm] = {positionHDBS.Geometry.Slab.Z.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine($"Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.{positionHDBS.Geometry.Slab.SlabType.ToString()};");
            sb.AppendLine($"Pos.Geometry.Slab.SlabWidthOption = SOLRITO.Contracts.ESlabWidthOption.{positionHDBS.Geometry.Slab.SlabWidthOption.ToString()};");
            sb.AppendLine();

            return sb.ToString();
        }
        /// <summary>
        /// For the support geometry only the width T is written, in millimetres.
        /// </summary>
        protected string ColumnHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Auflagerabmessung");
            sb.AppendLine($"Pos.Geometry.Support.T[Linear.mm] = {positionHDBS.Geometry.Support.T.Value(Linear.mm).ToString(ci)};");
            sb.AppendLine();

            return sb.ToString();
        }
        /// <summary>
        /// Concrete is emitted as a quoted C# string. GrainSize uses ToString("0") and is rounded
        /// to whole millimetres, so 15.7 gives 16, while Md_MRd and Alpha keep their decimals.
        /// </summary>
        protected string MaterialHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Material");
            sb.AppendLine($"Pos.Material.Concrete = \"{positionHDBS.Material.Concrete}\";");
            sb.AppendLine($"Pos.Material.GrainSize[Linear.mm] = {positionHDBS.Material.GrainSize.Value(Linear.mm).ToString("0")};");
            sb.AppendLine($"Pos.Material.Md_MRd = {positionHDBS.Material.Md_MRd.ToString(ci)};");
            sb.AppendLine($"Pos.Material.Alpha[Degree.DEG] = {positionHDBS.Material.Alpha.Value(Degree.DEG).ToString(ci)};");
            sb.AppendLine();

            return sb.ToString();
        }
        /// <summary>
        /// Writes the load inputs for one or two sides. On intermediate supports the left side
        /// comes first under its own heading, and then the right side is written for every support
        /// type. What each side contains depends on ShearReinforcementInputType.
        /// </summary>
        protected string LoadsHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Belastung");
            //IntermediateSupport
            if (positionHDBS.Common.SupportType == ESupportType.IntermediatesSupports)
            {
                sb.AppendLine("//Belastung auf der linken Seite");
                //Shear Input Type
                switch (positionHDBS.Common.ShearReinforcementInputType)
                {
                    // With Calculation input, the support load and the area load are written, and
                    // the LoadOption switch then adds either line-load or point-load values. Any
                    // other load option writes no LoadOption assignment.
                    case EShearReinforcementInputType.Calculation:
                        sb.AppendLine($"Pos.Loads.Left.VEd[Lineload.kN_m] = {positionHDBS.Loads.Left.VEd.Value(Lineload.kN_m).ToString(ci)}; //Auflagerlast");
                        sb.AppendLine($"Pos.Loads.Left.DistributedGdQd[Distributedload.kN_m2] = {positionHDBS.Loads.Left.DistributedGdQd.Value(Distributedload.kN_m2).ToString(ci)}; //Flächenlast");
                        switch (positionHDBS.Loads.Left.LoadOption)
                        {
                            case ELoadOption.LineLoad:
                                sb.AppendLine("//Linienlast");
                                sb.AppendLine($"Pos.Loads.Left.LoadOption = Contracts.ELoadOption.{positionHDBS.Loads.Left.LoadOption.ToString()};");
                                sb.AppendLine($"Pos.Loads.Left.LineA[Linear.mm] = {positionHDBS.Loads.Left.LineA.Value(Linear.mm).ToString(ci)}; //Abstand vom Auflager");
                                sb.AppendLine($"Pos.Loads.Left.LineGdQd[Lineload.kN_m] = {positionHDBS.Loads.Left.LineGdQd.Value(Lineload.kN_m).ToString(ci)}; //Linienlast");
                                break;
                            case ELoadOption.PointLoad:
                                sb.AppendLine("//Punktlast");
                                sb.AppendLine($"Pos.Loads.Left.LoadOption = Contracts.ELoadOption.{positionHDBS.Loads.Left.LoadOption.ToString()};");
                                sb.AppendLine($"Pos.Loads.Left.PointA[Linear.mm] = {positionHDBS.Loads.Left.PointA.Value(Linear.mm).ToString(ci)}; //Abstand vom Auflager");
                                sb.AppendLine($"Pos.Loads.Left.PointB[Linear.mm] = {positionHDBS.Loads.Left.PointB.Value(Linear.mm).ToString(ci)}; //Lastbreite");
                                sb.AppendLine($"Pos.Loads.Left.PointGdQd[Pointload.kN] = {positionHDBS.Loads.Left.PointGdQd.Value(Pointload.kN).ToString(ci)}; //Punktlast");
                                break;
                        }
                        break;
                    // InputAswReq sets the required shear reinforcement in mm² and the length it
                    // applies over, without any load values.
                    case EShearReinforcementInputType.InputAswReq:
                        sb.AppendLine($"Pos.Loads.Left.RequiredShearReinforcement[Surface.mm2] = {positionHDBS.Loads.Left.RequiredShearReinforcement.Value(Surface.mm2).ToString(ci)};");
                        sb.AppendLine($"Pos.Loads.Left.AreaLength[Linear.mm] = {positionHDBS.Loads.Left.AreaLength.Value(Linear.mm).ToString(ci)};");
                        break;
                    // InputVd sets only the support load and the area length; no area load or load
                    // option is written.
                    case EShearReinforcementInputType.InputVd:
                        sb.AppendLine($"Pos.Loads.Left.VEd[Lineload.kN_m] = {positionHDBS.Loads.Left.VEd.Value(Lineload.kN_m).ToString(ci)};");
                        sb.AppendLine($"Pos.Loads.Left.AreaLength[Linear.mm] = {positionHDBS.Loads.Left.AreaLength.Value(Linear.mm).ToString(ci)};");
                        break;
                }
                // The embedded newline puts a blank line before the right-side heading, which
                // appears only when a left side precedes it.
                sb.AppendLine("\n//Belastung auf der rechten Seite");
            }
            //Shear Input Type 
            switch (positionHDBS.Common.ShearReinforcementInputType)
            {
                // The right side uses the same three cases as the left but reads Loads.Right.
                case EShearReinforcementInputType.Calculation:
                    sb.AppendLine($"Pos.Loads.Right.VEd[Lineload.kN_m] = {positionHDBS.Loads.Right.VEd.Value(Lineload.kN_m).ToString(ci)}; //Auflagerlast");
                    sb.AppendLine($"Pos.Loads.Right.DistributedGdQd[Distributedload.kN_m2] = {positionHDBS.Loads.Right.DistributedGdQd.Value(Distributedload.kN_m2).ToString(ci)}; //Flächenlast");
                    switch (positionHDBS.Loads.Right.LoadOption)
                    {
                        case ELoadOption.LineLoad:
                            sb.AppendLine("//Linienlast");
                            sb.AppendLine($"Pos.Loads.Right.LoadOption = Contracts.ELoadOption.{positionHDBS.Loads.Right.LoadOption.ToString()};");
                            sb.AppendLine($"Pos.Loads.Right.LineA[Linear.mm] = {positionHDBS.Loads.Right.LineA.Value(Linear.mm).ToString(ci)}; //Abstand vom Auflager");
                            sb.AppendLine($"Pos.Loads.Right.LineGdQd[Lineload.kN_m] = {positionHDBS.Loads.Right.LineGdQd.Value(Lineload.kN_m).ToString(ci)}; //Linienlast");
                            break;
                        case ELoadOption.PointLoad:
                            sb.AppendLine("//Punktlast");
                            sb.AppendLine($"Pos.Loads.Right.LoadOption = Contracts.ELoadOption.{positionHDBS.Loads.Right.LoadOption.ToString()};");
                            sb.AppendLine($"Pos.Loads.Right.PointA[Linear.mm] = {positionHDBS.Loads.Right.PointA.Value(Linear.mm).ToString(ci)}; //Abstand vom Auflager");
                            sb.AppendLine($"Pos.Loads.Right.PointB[Linear.mm] = {positionHDBS.Loads.Right.PointB.Value(Linear.mm).ToString(ci)}; //Lastbreite");
                            sb.AppendLine($"Pos.Loads.Right.PointGdQd[Pointload.kN] = {positionHDBS.Loads.Right.PointGdQd.Value(Pointload.kN).ToString(ci)}; //Punktlast");
                            break;
                    }
                    break;
                case EShearReinforcementInputType.InputAswReq:
                    sb.AppendLine($"Pos.Loads.Right.RequiredShearReinforcement[Surface.mm2] = {positionHDBS.Loads.Right.RequiredShearReinforcement.Value(Surface.mm2).ToString(ci)};");
                    sb.AppendLine($"Pos.Loads.Right.AreaLength[Linear.mm] = {positionHDBS.Loads.Right.AreaLength.Value(Linear.mm).ToString(ci)};");
                    break;
                case EShearReinforcementInputType.InputVd:
                    sb.AppendLine($"Pos.Loads.Right.VEd[Lineload.kN_m] = {positionHDBS.Loads.Right.VEd.Value(Lineload.kN_m).ToString(ci)};");
                    sb.AppendLine($"Pos.Loads.Right.AreaLength[Linear.mm] = {positionHDBS.Loads.Right.AreaLength.Value(Linear.mm).ToString(ci)};");
                    break;
            }
            // A blank line ends the load section before CreateHDBSTest appends the model
            // hand-over.
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
