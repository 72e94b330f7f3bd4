/*
 * Turns the current position and the results of its last calculation into the source text of a
 * regression test. CreateTest writes a VB-style test for a regular position, or hands over to
 * CreateHDBSTest, which writes C#-style text for an HDBS position. Both paths append to the shared
 * builder sb in a fixed order: a header, input setters from the section helpers, lines that assign
 * the model and start the calculation, then Assert lines. The expected values in those Assert
 * lines are read from CalculationService while the test is being written. Each section helper
 * builds and returns its own string, which the caller appends.
 */
using SOLRITO.Calculation.Kernel;
using SOLRITO.Calculation.Kernel.HDB974;
using static SOLRITO.Calculation.Kernel.EnumDictionary;
using SOLRITO.Calculation.Kernel.SOLMENIA;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.HDBS;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Text;
using System.Text.RegularExpressions;

namespace SOLRITO.TestWriter.Strategies
{
    /// <summary>
    /// Strategy for creating the test write out.
    /// </summary>
    class TestWriterSIA262Strategy : TestWriterStrategyBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TestWriterSIA262Strategy"/> class.
        /// </summary>
        /// <param name="serviceContainer">The container for the needed services.</param>
        public TestWriterSIA262Strategy(IApplicationService serviceContainer) : base(serviceContainer)
        {
        }

        /// <summary>
        /// Builds the whole test for the current position and returns the shared builder's text.
        /// HDBS positions leave early through CreateHDBSTest. For the others, the order of appends
        /// is the order of statements in the generated test, so the inputs come before
        /// Calculation.Start() and the assertions come after it.
        /// </summary>
        protected override string CreateTest()
        {
            if (position.IsHDBS)
                return CreateHDBSTest();
            // The test name joins the design code with "Test", so a design code X yields XTest.
            sb.Append(Header(string.Format("{0}Test", position.Common.DesignCode)));
            sb.Append(Slab());
            sb.Append(Column());
            sb.AppendLine("'Stützweiten");
            // Spans are read through the Linear.cm getters, matching the cm unit named in the
            // generated setter.
            sb.AppendLine("Pos.Geometry.Slab.lx(Linear.cm) = " + position.Geometry.Slab.get_LX(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.ly(Linear.cm) = " + position.Geometry.Slab.get_LY(Linear.cm).ToString(ci));
            sb.AppendLine("");
            sb.Append(SlabType());
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());
            sb.Append(StudRails());
            sb.Append(Openings());
            sb.Append(SteelShearHead());
            // Assigning the model and starting the calculation only after every setter means the
            // generated test computes with the full input, and the asserts below then check that
            // run.
            sb.AppendLine("ViewController.Model = Pos");
            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();
            // In the generated test this reads the selected variant of the variants strategy as
            // SIA262Calculation; the writer reads its expected values the same way just below.
            sb.AppendLine("Dim SIA262 As SIA262Calculation = CType(CType(Calculation.CalculationStrategy, SIA262VariantsCalculation).SelectedVariant,SIA262Calculation)");
            sb.AppendLine();
            sb.AppendLine("'--------------------- Eingabewerte");
            // Expected values come from the calculation currently held by CalculationService, so
            // they describe the written inputs only if that calculation was run on this position.
            // The direct cast throws InvalidCastException if the strategy is not a
            // SIA262VariantsCalculation. If the selected variant is not a SIA262Calculation,
            // sia262v is null and the first access throws NullReferenceException.
            SIA262Calculation sia262v = ((SIA262VariantsCalculation)CalculationService.CalculationStrategy).SelectedVariant as SIA262Calculation;
            // Both sides of the assertion are scaled the same way, so the 0.0001 tolerance applies
            // in kN. For example, a VEd of 250000 is written as 250 and compared with SIA262.VEd /
            // 1000.
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.VEd / 1000, 0.0001) '[kN]",
                (sia262v.VEd / 1000).ToString(ci)));
            // SIGMA_0 is multiplied by 1000 on both sides, so the written literal and the
            // tolerance are in the kN/m² named in the trailing comment.
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.SIGMA_0 * 1000, 0.0001) '[kN/m²]",
                (sia262v.SIGMA_0 * 1000).ToString(ci)));
            // Unscaled values are written as read; the trailing VB comment only labels the unit.
            sb.AppendLine("Assert.AreEqual(" + sia262v.ke.ToString(ci) + ", SIA262.ke, 0.0001)");
            sb.AppendLine("Assert.AreEqual(" + sia262v.h.ToString(ci) + ", SIA262.h, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.dm.ToString(ci) + ", SIA262.dm, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.dm_x.ToString(ci) + ", SIA262.dm_x, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.dm_y.ToString(ci) + ", SIA262.dm_y, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.a.ToString(ci) + ", SIA262.a, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.b.ToString(ci) + ", SIA262.b, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.c.ToString(ci) + ", SIA262.c, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.e.ToString(ci) + ", SIA262.e, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.co.ToString(ci) + ", SIA262.co, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.cu.ToString(ci) + ", SIA262.cu, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.lx.ToString(ci) + ", SIA262.lx, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.ly.ToString(ci) + ", SIA262.ly, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.hA_PenetrationDepth.ToString(ci) + ", SIA262.hA_PenetrationDepth, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.MostGrainSize.ToString(ci) + ", SIA262.MostGrainSize, 0.0001) '[mm]");
            // Text values are wrapped in double quotes so the generated assertion compares
            // strings; the value itself is inserted as is.
            sb.AppendLine("Assert.AreEqual(\"" + sia262v.Beton + "\", SIA262.Beton)");
            sb.AppendLine("Assert.AreEqual(" + sia262v.roh_x.ToString(ci) + ", SIA262.roh_x, 0.0001) '[%]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.roh_y.ToString(ci) + ", SIA262.roh_y, 0.0001) '[%]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.tau_cd.ToString(ci) + ", SIA262.tau_cd, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + sia262v.fsd.ToString(ci) + ", SIA262.fsd, 0.0001) '[N/mm²]");
            sb.AppendLine();
            sb.AppendLine("'--------------------- Ergebnisse");
            sb.AppendLine("'Tabellenwerte");
            // Writes one block per table row, for i = 0, 1 and 2. Each block starts with a
            // row-specific perimeter assertion, followed by the same per-index moments, ratios and
            // resistances.
            for (int i = 0; i < 3; i++)
            {
                // Parsing the index string turns i into the enum value with that underlying
                // number. That value only labels the trailing comments of the asserts; the
                // generated calls themselves use the plain index i.
                var value = (eSIA262_Value)Enum.Parse(typeof(eSIA262_Value), i.ToString());
                switch (i)
                {
                    // Rows 0 and 1 both assert ucrit, while row 2 asserts ua_HDB instead.
                    case 0:
                        sb.AppendLine("'---- VRd");
                        sb.AppendLine("Assert.AreEqual(" + sia262v.ucrit.ToString(ci) + ", SIA262.ucrit, 0.0001) 'u crit[mm]");
                        break;
                    case 1:
                        sb.AppendLine("'---- VRd,max");
                        sb.AppendLine("Assert.AreEqual(" + sia262v.ucrit.ToString(ci) + ", SIA262.ucrit, 0.0001) 'u crit[mm]");
                        break;
                    case 2:
                        sb.AppendLine("'---- VRd,a");
                        sb.AppendLine("Assert.AreEqual(" + sia262v.ua_HDB.ToString(ci) + ", SIA262.ua_HDB, 0.0001) 'u crit[mm]");
                        break;
                    case 3:
                        sb.AppendLine("'---- vorh. VRd,a");
                        sb.AppendLine("Assert.AreEqual(" + sia262v.vorh_ua.ToString(ci) + ", SIA262.vorh_ua, 0.0001) 'ua[mm]");
                        break;
                }

                // Each line puts the expected value first and the index into the generated call.
                // For i = 1, the line calls SIA262.m0d_x(1) and labels it with the enum value for
                // 1. The expected m0d_x value is read through the calculation's indexer.
                sb.AppendLine("Assert.AreEqual(" + (sia262v[i] / 1000).ToString(ci) + string.Format(", SIA262.m0d_x({1}) / 1000, 0.0001) 'm0d_x({0}) [kNm]", value, i));
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_m0d_y(i) / 1000).ToString(ci) + string.Format(", SIA262.m0d_y({1}) / 1000, 0.0001) 'm0d_y({0}) [kNm]", value, i));
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_mRd_x(i) / 1000).ToString(ci) + string.Format(", SIA262.mRd_x({1}) / 1000, 0.0001) 'mRd_x({0}) [kNm]", value, i));
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_mRd_y(i) / 1000).ToString(ci) + string.Format(", SIA262.mRd_y({1}) / 1000, 0.0001) 'mRd_y({0}) [kNm]", value, i));
                // Ratios without a unit are compared unscaled.
                sb.AppendLine("Assert.AreEqual(" + sia262v.get_ry_x(i).ToString(ci) + string.Format(", SIA262.ry_x({1}), 0.0001) 'ry_x({0})", value, i));
                sb.AppendLine("Assert.AreEqual(" + sia262v.get_ry_y(i).ToString(ci) + string.Format(", SIA262.ry_y({1}), 0.0001) 'ry_y({0})", value, i));
                sb.AppendLine("Assert.AreEqual(" + sia262v.get_kr(i).ToString(ci) + string.Format(", SIA262.kr({1}), 0.0001) 'kr({0})", value, i));

                // Resistances are divided by 1000 on both sides, as with VEd, so the literals are
                // in kN.
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_VRd_x(i) / 1000).ToString(ci) + string.Format(", SIA262.VRd_x({1}) / 1000, 0.0001) 'VRd_x({0}) [kN]", value, i));
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_VRd_y(i) / 1000).ToString(ci) + string.Format(", SIA262.VRd_y({1}) / 1000, 0.0001) 'VRd_y({0}) [kN]", value, i));
                sb.AppendLine("Assert.AreEqual(" + (sia262v.get_V_Rd(i) / 1000).ToString(ci) + string.Format(", SIA262.V_Rd({1}) / 1000, 0.0001) 'V_Rd({0}) [kN]", value, i));

                sb.AppendLine();
            }

            sb.AppendLine("'Nachweis im äußeren Rundschnitt");
            // erf_ls_HDB is divided by 10 on both sides and labelled cm, so for example 450 is
            // written as 45.
            sb.AppendLine("Assert.AreEqual(" + (sia262v.erf_ls_HDB / 10).ToString(ci) + ", SIA262.erf_ls_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine();
            sb.AppendLine("'Typen");
            // Elementanzahl is written with plain ToString and compared without a tolerance.
            sb.AppendLine("Assert.AreEqual(" + sia262v.Elementanzahl.ToString() + ", SIA262.Elementanzahl)");
            sb.AppendLine("Assert.AreEqual(\"" + sia262v.TypInnen + "\", SIA262.TypInnen)");
            sb.AppendLine("Assert.AreEqual(\"" + sia262v.TypAussen + "\", SIA262.TypAussen)");
            sb.AppendLine("Assert.AreEqual(" + sia262v.VRd_sy.ToString(ci) + ", SIA262.VRd_sy, 0.0001) 'VRd,sy [kN]");
            sb.AppendLine();

            // Ends the generated method with End Sub, matching the VB syntax used throughout this
            // branch.
            sb.AppendLine("End Sub");
            return sb.ToString();
        }

        /// <summary>
        /// Extends the base column section with the column penetration depth in cm. The local sb
        /// shadows the shared builder, so this method only returns text and the caller decides
        /// where it goes.
        /// </summary>
        protected override string Column()
        {
            StringBuilder sb = new StringBuilder(base.Column());
            sb.AppendLine("'Stützeneindringtiefe");
            sb.AppendLine("Pos.Geometry.Column.PenetrationDepth(Linear.cm) = " + position.Geometry.Column.get_PenetrationDepth(Linear.cm).ToString(ci));
            sb.AppendLine();
            return sb.ToString();
        }
        /// <summary>
        /// Replaces the base slab section entirely, since it does not call base.Slab(); it writes
        /// h, dm and DmY in cm.
        /// </summary>
        protected override string Slab()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Plattenabmessung");
            sb.AppendLine("Pos.Geometry.Slab.h(Linear.cm) = " + position.Geometry.Slab.h[Linear.cm].ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.dm(Linear.cm) = " + position.Geometry.Slab.dm[Linear.cm].ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.DmY(Linear.cm) = " + position.Geometry.Slab.DmY[Linear.cm].ToString(ci));
            sb.AppendLine();
            return sb.ToString();
        }
        /// <summary>
        /// Writes the static load VEd in kN and its load increase percentage, then Sigma0 in kN/m²
        /// under a heading that depends on the slab type.
        /// </summary>
        protected override string Loads()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Belastung und Lasterhöhung");
            sb.AppendLine("'-statisch");
            sb.AppendLine("Pos.Loads.StaticLoad.VEd(PointLoad.kN) = " + position.Loads.StaticLoad.get_VEd(Pointload.kN).ToString(ci));
            sb.AppendLine("Pos.Loads.StaticLoad.LoadIncreasePercent = " + position.Loads.StaticLoad.LoadIncreasePercent.ToString(ci));
            sb.AppendLine("");
            // Only the heading differs between the branches. Both write the same Sigma0 setter,
            // labelled as ground pressure for bottom plates and single foundations and as live load otherwise.
            if (position.Geometry.Slab.SlabType == SlabTyp.BottomPlate ||
                position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                sb.AppendLine("'Bodenpressung");
            }
            else
            {
                sb.AppendLine("'Verkehrslast");
            }
            sb.AppendLine("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = " + position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2).ToString(ci));
            sb.AppendLine();
            return sb.ToString();
        }
        /// <summary>
        /// Writes the reinforcement input in one of two forms chosen by
        /// ReinforcementInputOptionIndex. Any other option value produces only the heading and a
        /// blank line.
        /// </summary>
        protected override string Reinforcement()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Bewehrungsgrad");
            switch (position.Geometry.Slab.ReinforcementInputOptionIndex)
            {
                case EInputOptionsReinforcement.Area:
                    // For the area option, RhoProvider must be a reinfArea; otherwise rhoInput is
                    // null and the asX access throws NullReferenceException. The depths dm and DmY
                    // are repeated here in mm, alongside the areas in mm².
                    var rhoInput = position.Geometry.Slab.RhoProvider as reinfArea;
                    sb.AppendLine("Pos.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area");
                    sb.AppendLine("Dim roh As reinfArea = CType(Pos.Geometry.Slab.RhoProvider, reinfArea)");
                    sb.AppendLine("roh.dm(Linear.mm) = " + position.Geometry.Slab.dm[Linear.mm].ToString(ci));
                    sb.AppendLine("roh.DmY(Linear.mm) = " + position.Geometry.Slab.DmY[Linear.mm].ToString(ci));
                    sb.AppendLine("roh.asX(Surface.mm2) = " + rhoInput.get_asX(Surface.mm2).ToString(ci));
                    sb.AppendLine("roh.asY(Surface.mm2) = " + rhoInput.get_asY(Surface.mm2).ToString(ci));
                    break;
                // Ratio, bar count and bar distance input are all written as the ratio option,
                // using the ratios the provider computes. A test generated from bar input
                // therefore sets Rho and RhoY directly rather than the bars.
                case EInputOptionsReinforcement.Ratio: case EInputOptionsReinforcement.BarCountAndDiameter: case EInputOptionsReinforcement.BarDistanceAndDiameter:
                    sb.AppendLine("Pos.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio");
                    sb.AppendLine("Dim roh As rhoSimple = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple)");
                    sb.AppendLine("roh.Rho = " + position.Geometry.Slab.RhoProvider.GetRohX().ToString(ci));
                    sb.AppendLine("roh.RhoY = " + position.Geometry.Slab.RhoProvider.GetRohY().ToString(ci));
                    break;
            }
            sb.AppendLine();
            return sb.ToString();
        }
        /// <summary>
        /// Extends the base concrete section with the largest grain size in mm.
        /// </summary>
        protected override string Concrete()
        {
            StringBuilder sb = new StringBuilder(base.Concrete());
            sb.AppendLine("'Größtkorn");
            sb.AppendLine("Pos.Geometry.Slab.GrainSize(Linear.mm) = " + position.Geometry.Slab.get_GrainSize(Linear.mm).ToString(ci));
            sb.AppendLine();
            return sb.ToString();
        }
        /// <summary>
        /// Writes the steel shear head size in mm and its four opening flags. bool.ToString yields
        /// True or False, which the generated VB reads as Boolean literals.
        /// </summary>
        private string SteelShearHead()
        {
            StringBuilder sb = new StringBuilder(base.Concrete());
            sb.AppendLine("'Stahlpilz");
            // The shear head's own indexer in mm supplies the value written to the generated c
            // property.
            sb.AppendLine("Pos.StealShearHead.c(Linear.mm) = " + position.StealShearHead[Linear.mm].ToString(ci));
            sb.AppendLine("Pos.StealShearHead.IsOpeningBottom = " + position.StealShearHead.IsOpeningBottom.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningLeft = " + position.StealShearHead.IsOpeningLeft.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningRight = " + position.StealShearHead.IsOpeningRight.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningTop = " + position.StealShearHead.IsOpeningTop.ToString());
            sb.AppendLine();
            return sb.ToString();
        }


        /// <summary>
        /// Writes a C#-style test for an HDBS position into the shared builder: options, input
        /// sections, calculation start, then assertions per side. Left-side results are written
        /// only for intermediate supports, while the right side is written for every support type.
        /// </summary>
        protected string CreateHDBSTest()
        {
            sb.Append(HeaderCSharp(string.Format("{0}Test", position.Common.DesignCode)));
            // Rewrites every occurrence of the text "HDBPosition Pos" already in the builder, so
            // the generated variable is declared with the interface type. If the header lacks that
            // exact text, nothing changes.
            sb.Replace("HDBPosition Pos", "IPositionHDBS Pos");
            sb.AppendLine("//Optionen");
            // Enum values are written by name behind their type, for example
            // EShearReinforcementInputType.Calculation. The trailing \n in the next line adds a
            // blank line after the options.
            sb.AppendLine(string.Format("Pos.Common.ShearReinforcementInputType = EShearReinforcementInputType.{0};", positionHDBS.Common.ShearReinforcementInputType));
            sb.AppendLine(string.Format("Pos.Common.SupportType = ESupportType.{0};\n", positionHDBS.Common.SupportType));

            sb.Append(AnchorHDBS());
            sb.Append(SlabHDBS());
            sb.Append(ColumnHDBS());
            sb.Append(MaterialHDBS());
            sb.Append(LoadsHDBS());
            sb.AppendLine("ViewController.Model = Pos;");
            sb.AppendLine("Calculation.Start();");
            sb.AppendLine();
            sb.AppendLine("//--------------------- Ergebnisse\n");
            // The generated test reads the strategy with as, so a different strategy type gives
            // null there as well.
            sb.AppendLine("SOLMENIACalculationSIA262 SIA262 = Calculation.CalculationStrategy as SOLMENIACalculationSIA262;");
            sb.AppendLine("ISIA262ResultHDBSValues results;");
            sb.AppendLine();

            // The writer reads the same strategy. If it is not a SOLMENIACalculationSIA262, sia262
            // is null and the first Left or Right access throws NullReferenceException.
            SOLMENIACalculationSIA262 sia262 = CalculationService.CalculationStrategy as SOLMENIACalculationSIA262;
            ISIA262ResultHDBSValues svalues;

            // Only intermediate supports have a left side; for other support types, only the
            // right-side results below are written.
            if (positionHDBS.Common.SupportType == ESupportType.IntermediatesSupports)
            {
                sb.AppendLine("//Ergebnisse auf der linken Seite");
                svalues = sia262.Left;

                // results is reassigned per side so that the shared SumElements and
                // IsShearReinforcementRequiredOutsideOfTheArea assertions target the current side.
                // svalues mirrors this assignment in the writer.
                sb.AppendLine("results = SIA262.Left as ISIA262ResultHDBSValues;");

                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.kd, 0.0001);", sia262.Left.kd.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.kg, 0.0001);", sia262.Left.kg.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.kv, 0.0001);", sia262.Left.kv.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.VRdc_max, 0.0001);", sia262.Left.VRdc_max.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.VRdc, 0.0001);", sia262.Left.VRdc.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.VRds, 0.0001);", sia262.Left.VRds.ToString(ci)));
                // The input type decides which extra results are asserted. Calculation adds Vd,
                // req_As_sw_m2 and AsVd, InputVd adds only the last two, and any other type adds
                // none of them.
                switch (positionHDBS.Common.ShearReinforcementInputType)
                {
                    case EShearReinforcementInputType.Calculation:
                        sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.Vd, 0.0001);", sia262.Left.Vd.ToString(ci)));
                        sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.req_As_sw_m2, 0.0001);", sia262.Left.req_As_sw_m2.ToString(ci)));
                        sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.AsVd, 0.0001);", sia262.Left.AsVd.ToString(ci)));
                        break;

                    case EShearReinforcementInputType.InputVd:
                        sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.req_As_sw_m2, 0.0001);", sia262.Left.req_As_sw_m2.ToString(ci)));
                        sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.AsVd, 0.0001);", sia262.Left.AsVd.ToString(ci)));

                        break;
                }
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.sa, 0.0001);", sia262.Left.sa.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.sb, 0.0001);", sia262.Left.sb.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.dA, 0.0001);", sia262.Left.dA.ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.lA, 0.0001);", sia262.Left.lA.ToString(ci)));

                // SumElements is compared as a quoted string, and SumElementsCount is written with
                // default formatting.
                sb.AppendLine(string.Format("Assert.AreEqual(\"{0}\", results.SumElements);", svalues.SumElements));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, results.SumElementsCount, 0.0001);", svalues.SumElementsCount));


                // The current flag picks Assert.IsTrue or Assert.IsFalse, so the generated line
                // needs no Boolean literal.
                sb.AppendLine(string.Format("{0}(results.IsShearReinforcementRequiredOutsideOfTheArea);", svalues.IsShearReinforcementRequiredOutsideOfTheArea ? "Assert.IsTrue" : "Assert.IsFalse"));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Left.Vda, 0.0001);", sia262.Left.Vda.ToString(ci)));

                // The leading \n leaves a blank line between the two sides.
                sb.AppendLine("\n//Ergebnisse auf der rechten Seite");
            }
            // The right side is asserted for every support type, in the same sequence as the left.
            svalues = sia262.Right;
            sb.AppendLine("results = SIA262.Right as ISIA262ResultHDBSValues;");

            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.kd, 0.0001);", sia262.Right.kd.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.kg, 0.0001);", sia262.Right.kg.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.kv, 0.0001);", sia262.Right.kv.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.VRdc_max, 0.0001);", sia262.Right.VRdc_max.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.VRdc, 0.0001);", sia262.Right.VRdc.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.VRds, 0.0001);", sia262.Right.VRds.ToString(ci)));
            // Uses the same input-type choice as for the left side.
            switch (positionHDBS.Common.ShearReinforcementInputType)
            {
                case EShearReinforcementInputType.Calculation:
                    sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.Vd, 0.0001);", sia262.Right.Vd.ToString(ci)));
                    sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.req_As_sw_m2, 0.0001);", sia262.Right.req_As_sw_m2.ToString(ci)));
                    sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.AsVd, 0.0001);", sia262.Right.AsVd.ToString(ci)));
                    break;

                case EShearReinforcementInputType.InputVd:
                    sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.req_As_sw_m2, 0.0001);", sia262.Right.req_As_sw_m2.ToString(ci)));
                    sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.AsVd, 0.0001);", sia262.Right.AsVd.ToString(ci)));

                    break;
            }
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.sa, 0.0001);", sia262.Right.sa.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.sb, 0.0001);", sia262.Right.sb.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.dA, 0.0001);", sia262.Right.dA.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.lA, 0.0001);", sia262.Right.lA.ToString(ci)));
            sb.AppendLine(string.Format("Assert.AreEqual(\"{0}\", results.SumElements);", svalues.SumElements));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, results.SumElementsCount, 0.0001);", svalues.SumElementsCount));


            sb.AppendLine(string.Format("{0}(results.IsShearReinforcementRequiredOutsideOfTheArea);", svalues.IsShearReinforcementRequiredOutsideOfTheArea ? "Assert.IsTrue" : "Assert.IsFalse"));
            sb.AppendLine(string.Format("Assert.AreEqual({0}, SIA262.Right.Vda, 0.0001);", sia262.Right.Vda.ToString(ci)));


            // Closes the generated C# method body with a brace.
            sb.AppendLine("}");
            return sb.ToString();
        }

        /// <summary>
        /// Writes the anchor configuration. Alignment and input options are written as enum names,
        /// followed by the diameter, the maximum count and the spacings Sa and Sb in mm.
        /// </summary>
        protected string AnchorHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Anker");
            sb.AppendLine(string.Format("Pos.AnchorConfig.Alignment = EAnchorAlignment.{0};", positionHDBS.AnchorConfig.Alignment.ToString()));
            // NaN is written as double.NaN so the generated line compiles. Any other diameter is
            // rounded to a whole millimetre by the "0" format, so for example 12.6 becomes 13.
            sb.AppendLine(string.Format("Pos.AnchorConfig.Da[Linear.mm] = {0};", double.IsNaN(positionHDBS.AnchorConfig.Da[Linear.mm]) ? "double.NaN" : positionHDBS.AnchorConfig.Da[Linear.mm].ToString("0")));
            // A flags value prints its members as "A, B". The regex takes the first two names and
            // rejoins them with | so the generated line compiles as a combined flag; a single
            // flag is written alone.
            var anchorAlign = Regex.Match(positionHDBS.AnchorConfig.InputOptions.ToString(), @"(\w+)(?:, ?(\w+))?");
            // When InputOptions prints as "A, B", group 2 succeeds and the line reads
            // EAnchorInputOption.A|EAnchorInputOption.B. When it prints as "A", only
            // EAnchorInputOption.A is written.
            sb.AppendLine(string.Format("Pos.AnchorConfig.InputOptions = EAnchorInputOption.{0}{1};",
                anchorAlign.Groups[1].Value, anchorAlign.Groups[2].Success ? "|EAnchorInputOption." + anchorAlign.Groups[2].Value : ""));
            // The anchor count is written with default formatting.
            sb.AppendLine(string.Format("Pos.AnchorConfig.MaxAnchorCount = {0};", positionHDBS.AnchorConfig.MaxAnchorCount));
            sb.AppendLine(string.Format("Pos.AnchorConfig.Sa[Linear.mm] = {0};", positionHDBS.AnchorConfig.Sa[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.AnchorConfig.Sb[Linear.mm] = {0};", positionHDBS.AnchorConfig.Sb[Linear.mm].ToString(ci)));
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the slab geometry in mm and its three option enums. SlabType and SlabWidthOption
        /// are fully qualified in the generated code.
        /// </summary>
        protected string SlabHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Plattengeometrie");
            sb.AppendLine(string.Format("Pos.Geometry.Slab.H[Linear.mm] = {0};", positionHDBS.Geometry.Slab.H[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.D[Linear.mm] = {0};", positionHDBS.Geometry.Slab.D[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.Beff[Linear.mm] = {0};", positionHDBS.Geometry.Slab.Beff[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.Co[Linear.mm] = {0};", positionHDBS.Geometry.Slab.Co[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.Cu[Linear.mm] = {0};", positionHDBS.Geometry.Slab.Cu[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.InputOptions = ESlabInputOption.{0};", positionHDBS.Geometry.Slab.InputOptions.ToString()));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.Z[Linear.mm] = {0};", positionHDBS.Geometry.Slab.Z[Linear.mm].ToString(ci)));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.{0};", positionHDBS.Geometry.Slab.SlabType));
            sb.AppendLine(string.Format("Pos.Geometry.Slab.SlabWidthOption = SOLRITO.Contracts.ESlabWidthOption.{0};", positionHDBS.Geometry.Slab.SlabWidthOption));
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes only the support dimension T in mm.
        /// </summary>
        protected string ColumnHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Auflagerabmessung");
            sb.AppendLine(string.Format("Pos.Geometry.Support.T[Linear.mm] = {0};", positionHDBS.Geometry.Support.T[Linear.mm].ToString(ci)));
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the concrete name as a quoted string, the grain size rounded to a whole
        /// millimetre by the "0" format, Md_MRd, and Alpha in degrees.
        /// </summary>
        protected string MaterialHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Material");
            sb.AppendLine(string.Format("Pos.Material.Concrete = \"{0}\";", positionHDBS.Material.Concrete));
            sb.AppendLine(string.Format("Pos.Material.GrainSize[Linear.mm] = {0};", positionHDBS.Material.GrainSize[Linear.mm].ToString("0")));
            sb.AppendLine(string.Format("Pos.Material.Md_MRd = {0};", positionHDBS.Material.Md_MRd.ToString(ci)));
            sb.AppendLine(string.Format("Pos.Material.Alpha[Degree.DEG] = {0};", positionHDBS.Material.Alpha[Degree.DEG].ToString(ci)));
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the load input in the same side order in which CreateHDBSTest asserts results:
        /// the left side only for intermediate supports, then the right side. Within each side, the
        /// input type decides which loads are written.
        /// </summary>
        protected string LoadsHDBS()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("//Belastung");
            if (positionHDBS.Common.SupportType == ESupportType.IntermediatesSupports)
            {
                sb.AppendLine("//Belastung auf der linken Seite");
                switch (positionHDBS.Common.ShearReinforcementInputType)
                {
                    // Calculation writes the support load and the area load, then a line or point
                    // load chosen by LoadOption. For any other LoadOption, no LoadOption line is
                    // written, so the generated test does not set that property.
                    case EShearReinforcementInputType.Calculation:
                        {
                            sb.AppendLine(string.Format("Pos.Loads.Left.VEd[Lineload.kN_m] = {0}; //Auflagerlast",
                                positionHDBS.Loads.Left.VEd[Lineload.kN_m].ToString(ci)));
                            sb.AppendLine(string.Format("Pos.Loads.Left.DistributedGdQd[Distributedload.kN_m2] = {0}; //Flächenlast",
                                positionHDBS.Loads.Left.DistributedGdQd[Distributedload.kN_m2].ToString(ci)));
                            switch (positionHDBS.Loads.Left.LoadOption)
                            {
                                case ELoadOption.LineLoad:
                                    sb.AppendLine("//Linienlast");
                                    // LoadOption is written inside each load case, so it always
                                    // matches the load values that follow it.
                                    sb.AppendLine(string.Format("Pos.Loads.Left.LoadOption = Contracts.ELoadOption.{0};", positionHDBS.Loads.Left.LoadOption));
                                    sb.AppendLine(string.Format("Pos.Loads.Left.LineA[Linear.mm] = {0}; //Abstand vom Auflager",
                                        positionHDBS.Loads.Left.LineA[Linear.mm].ToString(ci)));
                                    sb.AppendLine(string.Format("Pos.Loads.Left.LineGdQd[Lineload.kN_m] = {0}; //Linienlast",
                                        positionHDBS.Loads.Left.LineGdQd[Lineload.kN_m].ToString(ci)));
                                    break;
                                case ELoadOption.PointLoad:
                                    sb.AppendLine("//Punktlast");
                                    sb.AppendLine(string.Format("Pos.Loads.Left.LoadOption = Contracts.ELoadOption.{0};", positionHDBS.Loads.Left.LoadOption));
                                    sb.AppendLine(string.Format("Pos.Loads.Left.PointA[Linear.mm] = {0}; //Abstand vom Auflager",
                                        positionHDBS.Loads.Left.PointA[Linear.mm].ToString(ci)));
                                    sb.AppendLine(string.Format("Pos.Loads.Left.PointB[Linear.mm] = {0}; //Lastbreite",
                                        positionHDBS.Loads.Left.PointB[Linear.mm].ToString(ci)));
                                    sb.AppendLine(string.Format("Pos.Loads.Left.PointGdQd[Pointload.kN] = {0}; //Punktlast",
                                        positionHDBS.Loads.Left.PointGdQd[Pointload.kN].ToString(ci)));
                                    break;
                            }
                            break;
                        }

                    // InputAswReq writes the required shear reinforcement in mm² and the area
                    // length in mm, instead of loads.
                    case EShearReinforcementInputType.InputAswReq:
                        {
                            sb.AppendLine(string.Format("Pos.Loads.Left.RequiredShearReinforcement[Surface.mm2] = {0};",
                                positionHDBS.Loads.Left.RequiredShearReinforcement[Surface.mm2].ToString(ci)));
                            sb.AppendLine(string.Format("Pos.Loads.Left.AreaLength[Linear.mm] = {0};",
                                positionHDBS.Loads.Left.AreaLength[Linear.mm].ToString(ci)));
                            break;
                        }

                    // InputVd writes VEd in kN/m together with the area length in mm.
                    case EShearReinforcementInputType.InputVd:
                        {
                            sb.AppendLine(string.Format("Pos.Loads.Left.VEd[Lineload.kN_m] = {0};",
                                positionHDBS.Loads.Left.VEd[Lineload.kN_m].ToString(ci)));
                            sb.AppendLine(string.Format("Pos.Loads.Left.AreaLength[Linear.mm] = {0};",
                                positionHDBS.Loads.Left.AreaLength[Linear.mm].ToString(ci)));
                            break;
                        }
                }
                // Heading that separates the sides; the leading \n adds a blank line.
                sb.AppendLine("\n//Belastung auf der rechten Seite");
            }
            // The right side uses the same branches as the left and is written for every support
            // type.
            switch (positionHDBS.Common.ShearReinforcementInputType)
            {
                case EShearReinforcementInputType.Calculation:
                    {
                        sb.AppendLine(string.Format("Pos.Loads.Right.VEd[Lineload.kN_m] = {0}; //Auflagerlast",
                            positionHDBS.Loads.Right.VEd[Lineload.kN_m].ToString(ci)));
                        sb.AppendLine(string.Format("Pos.Loads.Right.DistributedGdQd[Distributedload.kN_m2] = {0}; //Flächenlast",
                            positionHDBS.Loads.Right.DistributedGdQd[Distributedload.kN_m2].ToString(ci)));
                        switch (positionHDBS.Loads.Right.LoadOption)
                        {
                            case ELoadOption.LineLoad:
                                sb.AppendLine("//Linienlast");
                                sb.AppendLine(string.Format("Pos.Loads.Right.LoadOption = Contracts.ELoadOption.{0};", positionHDBS.Loads.Right.LoadOption));
                                sb.AppendLine(string.Format("Pos.Loads.Right.LineA[Linear.mm] = {0}; //Abstand vom Auflager",
                                    positionHDBS.Loads.Right.LineA[Linear.mm].ToString(ci)));
                                sb.AppendLine(string.Format("Pos.Loads.Right.LineGdQd[Lineload.kN_m] = {0}; //Linienlast",
                                    positionHDBS.Loads.Right.LineGdQd[Lineload.kN_m].ToString(ci)));
                                break;
                            case ELoadOption.PointLoad:
                                sb.AppendLine("//Punktlast");
                                sb.AppendLine(string.Format("Pos.Loads.Right.LoadOption = Contracts.ELoadOption.{0};", positionHDBS.Loads.Right.LoadOption));
                                sb.AppendLine(string.Format("Pos.Loads.Right.PointA[Linear.mm] = {0}; //Abstand vom Auflager",
                                    positionHDBS.Loads.Right.PointA[Linear.mm].ToString(ci)));
                                sb.AppendLine(string.Format("Pos.Loads.Right.PointB[Linear.mm] = {0}; //Lastbreite",
                                    positionHDBS.Loads.Right.PointB[Linear.mm].ToString(ci)));
                                sb.AppendLine(string.Format("Pos.Loads.Right.PointGdQd[Pointload.kN] = {0}; //Punktlast",
                                    positionHDBS.Loads.Right.PointGdQd[Pointload.kN].ToString(ci)));
                                break;
                        }
                        break;
                    }

                case EShearReinforcementInputType.InputAswReq:
                    {
                        sb.AppendLine(string.Format("Pos.Loads.Right.RequiredShearReinforcement[Surface.mm2] = {0};",
                            positionHDBS.Loads.Right.RequiredShearReinforcement[Surface.mm2].ToString(ci)));
                        sb.AppendLine(string.Format("Pos.Loads.Right.AreaLength[Linear.mm] = {0};",
                            positionHDBS.Loads.Right.AreaLength[Linear.mm].ToString(ci)));
                        break;
                    }

                case EShearReinforcementInputType.InputVd:
                    {
                        sb.AppendLine(string.Format("Pos.Loads.Right.VEd[Lineload.kN_m] = {0};",
                            positionHDBS.Loads.Right.VEd[Lineload.kN_m].ToString(ci)));
                        sb.AppendLine(string.Format("Pos.Loads.Right.AreaLength[Linear.mm] = {0};",
                            positionHDBS.Loads.Right.AreaLength[Linear.mm].ToString(ci)));
                        break;
                    }
            }
            sb.AppendLine();
            return sb.ToString();
        }
    }
}
