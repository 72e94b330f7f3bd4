/*
 * Builds the text of a Visual Basic test routine from the current position and its SIA2622013
 * calculation result. The routine assigns the inputs to Pos, runs Calculation.Start(), then uses
 * Assert.AreEqual to check the results against the values the kernel produced in this process,
 * written in as literals. CreateTest drives the whole routine. It appends section strings to the
 * inherited builder sb in a fixed order, and that order is the order in which the script assigns
 * its inputs. Each section method fills its own local StringBuilder, some starting from the base
 * class's text for that section. All of them read the shared position and format numbers with ci.
 */
using System.Text;
using SOLRITO.Contracts;
using SOLRITO.Calculation.Kernel;
using SOLRITO.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Results;
using static SOLRITO.Calculation.Kernel.EnumDictionary;
using System;
using Pririra.Contracts;

namespace SOLRITO.TestWriter.Strategies
{
    /// <summary>
    /// Strategy for the SIA2622013 design code. It overrides the base sections whose inputs differ
    /// for this code and adds private sections for options that only this calculation reads.
    /// </summary>
    class TestWriterSIA2622013Strategy : TestWriterStrategyBase
    {
        public TestWriterSIA2622013Strategy(IApplicationService serviceContainer)
            : base(serviceContainer)
        {
        }

        /// <summary>
        /// Returns the complete script. It first writes the input assignments, then
        /// Calculation.Start(), then the assertions, and closes the routine with End Sub. The
        /// expected values come from CalculationService.CalculationStrategy as it stands when this
        /// method runs, so the calculation for the current position must already hold its results.
        /// </summary>
        protected override string CreateTest()
        {
            // SIA262
            sb.Append(Header($"{position.Common.DesignCode.Replace(":", "")}Test"));

            //Abmessungen
            sb.Append(Slab());
            // Column is overridden below, so this call also writes the penetration depth and, for
            // some unit cases, the influence flag.
            sb.Append(Column());
            // Single foundations take their plan size from the single-foundation dimensions. Every other
            // slab type writes the spans instead, so only one of the two pairs ever appears in a
            // script.
            if (position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                sb.AppendLine("'Fundamentabmessungen");
                // Single-foundation sizes are read through an indexer keyed by unit and written in
                // centimetres, matching the "(Linear.cm)" on the left side.
                sb.AppendLine("Pos.Geometry.Slab.SingleFoundationLX(Linear.cm) = " + position.Geometry.Slab.SingleFoundationLX[Linear.cm].ToString(ci));
                sb.AppendLine("Pos.Geometry.Slab.SingleFoundationLY(Linear.cm) = " + position.Geometry.Slab.SingleFoundationLY[Linear.cm].ToString(ci));
                sb.AppendLine();
            }
            else
            {
                sb.AppendLine("'Stützweiten");
                // Spans are read with the get_LX/get_LY accessor form in centimetres, so the
                // script assigns the same numbers in the same unit.
                sb.AppendLine("Pos.Geometry.Slab.lx(Linear.cm) = " + position.Geometry.Slab.get_LX(Linear.cm).ToString(ci));
                sb.AppendLine("Pos.Geometry.Slab.ly(Linear.cm) = " + position.Geometry.Slab.get_LY(Linear.cm).ToString(ci));
                sb.AppendLine();
            }

            // The order of these section calls fixes the order of assignments in the script. For
            // example, Loads runs after SlabType, and the calc options it sets belong to the slab
            // and load state established before it.
            sb.Append(SlabType());
            sb.Append(ApproximationLevel());
            sb.Append(TotalCollapseOption());
            sb.Append(Loads());
            sb.Append(Reinforcement());
            sb.Append(Concrete());
            sb.Append(StudRails());
            sb.Append(Openings());
            sb.Append(SteelShearHead());
            // The model must be handed to the view controller before Calculation.Start() so the
            // script calculates the Pos it has just filled.
            sb.AppendLine("ViewController.Model = Pos");
            sb.AppendLine("Calculation.Start()");
            sb.AppendLine();
            // The script repeats the same two-step cast as the C# code below. This lets the
            // assertions address the same selected variant by the name SIA262.
            sb.AppendLine(@"Dim SIA262 As SIA2622013Calculation = CType(CType(Calculation.CalculationStrategy, SIA2622013VariantsCalculation).SelectedVariant,SIA2622013Calculation)");
            sb.AppendLine();

            sb.AppendLine("'--------------------- Eingabewerte");

            // The selected variant must be an SIA2622013Calculation. With `as`, any other type
            // gives null, and the first member access below throws.
            var SIA262 = ((SIA2622013VariantsCalculation)CalculationService.CalculationStrategy).SelectedVariant as SIA2622013Calculation;

            // Both sides are divided by 1000 so the literal and the script value are compared at
            // the same scale. For example, a VEd of 250000 writes 250 and compares it with
            // SIA262.VEd / 1000 within 0.0001.
            sb.AppendLine("Assert.AreEqual(" + ((double)SIA262.VEd / 1000).ToString(ci) + ", SIA262.VEd / 1000, 0.0001) '[kN]");
            // SIGMA_0 is asserted here scaled by 1000 and again unscaled further down, so it is
            // checked at two scales. For example, 0.15 is written as 150.
            sb.AppendLine("Assert.AreEqual(" + ((double)SIA262.SIGMA_0 * 1000).ToString(ci) + ", SIA262.SIGMA_0 * 1000, 0.0001) '[kN/m²]");
            // Every numeric assertion uses an absolute tolerance of 0.0001. Values are formatted
            // with ci so the decimal separator in the literal matches what the script parses.
            sb.AppendLine("Assert.AreEqual(" + SIA262.ke.ToString(ci) + ", SIA262.ke, 0.0001)");
            sb.AppendLine("Assert.AreEqual(" + SIA262.h.ToString(ci) + ", SIA262.h, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.dm.ToString(ci) + ", SIA262.dm, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.dm_x.ToString(ci) + ", SIA262.dm_x, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.dm_y.ToString(ci) + ", SIA262.dm_y, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.a.ToString(ci) + ", SIA262.a, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.b.ToString(ci) + ", SIA262.b, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.c.ToString(ci) + ", SIA262.c, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.e.ToString(ci) + ", SIA262.e, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.co.ToString(ci) + ", SIA262.co, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.cu.ToString(ci) + ", SIA262.cu, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.lx.ToString(ci) + ", SIA262.lx, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.ly.ToString(ci) + ", SIA262.ly, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.hA_PenetrationDepth.ToString(ci) + ", SIA262.hA_PenetrationDepth, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.MostGrainSize.ToString(ci) + ", SIA262.MostGrainSize, 0.0001) '[mm]");
            // String results are written as quoted literals and compared without a tolerance, so
            // they must match exactly.
            sb.AppendLine("Assert.AreEqual(\"" + SIA262.Beton + "\", SIA262.Beton)");
            sb.AppendLine("Assert.AreEqual(" + SIA262.roh_x.ToString(ci) + ", SIA262.roh_x, 0.0001) '[%]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.roh_y.ToString(ci) + ", SIA262.roh_y, 0.0001) '[%]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.TauCd.ToString(ci) + ", SIA262.TauCd, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.fsd.ToString(ci) + ", SIA262.fsd, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.Dintx.ToString(ci) + ", SIA262.Dintx, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.Dinty.ToString(ci) + ", SIA262.Dinty, 0.0001) '[mm]");
            // The ductility class is compared as text, using the same quoting as the other string
            // results.
            sb.AppendLine("Assert.AreEqual(\"" + SIA262.DuctilityClass.ToString(ci) + "\", SIA262.DuctilityClass)");
            sb.AppendLine("Assert.AreEqual(" + SIA262.ReinforcementInclination.ToString(ci) + ", SIA262.ReinforcementInclination, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.Sintx.ToString(ci) + ", SIA262.Sintx, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.Sinty.ToString(ci) + ", SIA262.Sinty, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.k_beta.ToString(ci) + ", SIA262.k_beta, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.req_As.ToString(ci) + ", SIA262.req_As, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_10.ToString(ci) + ", SIA262.reqAs_10, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_12.ToString(ci) + ", SIA262.reqAs_12, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_14.ToString(ci) + ", SIA262.reqAs_14, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_16.ToString(ci) + ", SIA262.reqAs_16, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_18.ToString(ci) + ", SIA262.reqAs_18, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_20.ToString(ci) + ", SIA262.reqAs_20, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_24.ToString(ci) + ", SIA262.reqAs_24, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.reqAs_25.ToString(ci) + ", SIA262.reqAs_25, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.rsx_Input.ToString(ci) + ", SIA262.rsx_Input, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.rsy_Input.ToString(ci) + ", SIA262.rsy_Input, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.rs_x.ToString(ci) + ", SIA262.rs_x, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.rs_y.ToString(ci) + ", SIA262.rs_y, 0.0001) '[mm]");
            // This is the unscaled companion of the SIGMA_0 * 1000 assertion above.
            sb.AppendLine("Assert.AreEqual(" + SIA262.SIGMA_0.ToString(ci) + ", SIA262.SIGMA_0, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_10.ToString(ci) + ", SIA262.SigmaSd_10, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_12.ToString(ci) + ", SIA262.SigmaSd_12, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_14.ToString(ci) + ", SIA262.SigmaSd_14, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_16.ToString(ci) + ", SIA262.SigmaSd_16, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_18.ToString(ci) + ", SIA262.SigmaSd_18, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_20.ToString(ci) + ", SIA262.SigmaSd_20, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_24.ToString(ci) + ", SIA262.SigmaSd_24, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.SigmaSd_25.ToString(ci) + ", SIA262.SigmaSd_25, 0.0001) '[N/mm²]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.e_u.ToString(ci) + ", SIA262.e_u, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.e_ux.ToString(ci) + ", SIA262.e_ux, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.e_uy.ToString(ci) + ", SIA262.e_uy, 0.0001) '[mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.msdx_Input.ToString(ci) + ", SIA262.msdx_Input, 0.0001) '[Nmm_mm]");
            sb.AppendLine("Assert.AreEqual(" + SIA262.msdy_Input.ToString(ci) + ", SIA262.msdy_Input, 0.0001) '[Nmm_mm]");
            // The approximation level is compared numerically with the usual tolerance. The input
            // side of the script writes it as a whole number.
            sb.AppendLine("Assert.AreEqual(" + SIA262.ApproximationLevel.ToString(ci) + ", SIA262.ApproximationLevel, 0.0001)");
            sb.AppendLine();

            sb.AppendLine("'--------------------- Ergebnisse");
            sb.AppendLine("'Tabellenwerte");
            // With count 3, the loop runs i = 0, 1, 2, and each pass writes one heading, one
            // assertion and a blank line.
            int count = 3;           //Anzahl SIA-Werte
            for (int i = 0; i < count; i++)
            {
                // Enum.Parse on a numeric string returns the enum member with that underlying
                // value, so i maps to the SIA value in declaration order.
                eSIA262_Value eSIA262_Value = (eSIA262_Value)Enum.Parse(typeof(eSIA262_Value), i.ToString()); //SIA-Enum                
                switch (i)
                {
                    case 0: //VRd
                        sb.AppendLine("'---- VRd");
                        // The VRd and VRd,max blocks both check ucrit. The same assertion
                        // therefore appears twice in the script, under two headings.
                        sb.AppendLine("Assert.AreEqual(" + SIA262.ucrit.ToString(ci) + ", SIA262.ucrit, 0.0001) 'u crit[mm]");
                        break;
                    case 1: //VRdMax
                        sb.AppendLine("'---- VRd,max");
                        sb.AppendLine("Assert.AreEqual(" + SIA262.ucrit.ToString(ci) + ", SIA262.ucrit, 0.0001) 'u crit[mm]");
                        break;
                    case 2: //VRda
                        sb.AppendLine("'---- VRd,a");
                        // For VRd,a the perimeter checked is ua_HDB instead of ucrit.
                        sb.AppendLine("Assert.AreEqual(" + SIA262.ua_HDB.ToString(ci) + ", SIA262.ua_HDB, 0.0001) 'u crit[mm]");
                        break;
                    case 3: //vorh.VRda
                        sb.AppendLine("'---- vorh. VRd,a");
                        sb.AppendLine("Assert.AreEqual(" + SIA262.vorh_ua.ToString(ci) + ", SIA262.vorh_ua, 0.0001) 'ua[mm]");
                        break;
                    default: break;
                }
                sb.AppendLine();
            }

            sb.AppendLine("'Nachweis im äußeren Rundschnitt");
            // Both sides divide by 10 so the comparison happens at the same scale. For example,
            // 450 is written as 45 and checked against SIA262.erf_ls_HDB / 10.
            sb.AppendLine("Assert.AreEqual(" + (SIA262.erf_ls_HDB / 10).ToString(ci) + ", SIA262.erf_ls_HDB / 10, 0.0001) '[cm]");
            sb.AppendLine();

            sb.AppendLine("'Typen");
            // The element count is written without ci and without a tolerance, so the script
            // checks exact equality.
            sb.AppendLine("Assert.AreEqual(" + SIA262.Elementanzahl + ", SIA262.Elementanzahl)");
            sb.AppendLine("Assert.AreEqual(\"" + SIA262.TypInnen + "\", SIA262.TypInnen)");
            sb.AppendLine("Assert.AreEqual(\"" + SIA262.TypAussen + "\", SIA262.TypAussen)");
            // VRd,sy is the only numeric value in this block that uses the tolerance.
            sb.AppendLine("Assert.AreEqual(" + SIA262.VRd_sy.ToString(ci) + ", SIA262.VRd_sy, 0.0001) 'VRd,sy [kN]");
            sb.AppendLine();

            sb.AppendLine("End Sub");
            return sb.ToString();
        }

        /// <summary>
        /// Extends the base column section instead of replacing it. The base text comes first and
        /// the SIA-specific inputs are appended after it.
        /// </summary>
        protected override string Column()
        {
            var sb = new StringBuilder(base.Column());
            sb.AppendLine("'Stützeneindringtiefe");
            // The penetration depth is written in centimetres, matching the unit named on the left
            // side of the assignment.
            sb.AppendLine("Pos.Geometry.Column.PenetrationDepth(Linear.cm) = " + position.Geometry.Column.get_PenetrationDepth(Linear.cm).ToString(ci));
            sb.AppendLine();
            // Only unit cases 8 and 9 write the automatic influence flag. Every other unit case
            // leaves it at whatever Pos already holds.
            switch (position.Common.UnitCase)
            {
                case 8:
                case 9:
                    sb.AppendLine("'automatische Einflußbreite");
                    // Boolean.ToString() yields "True" or "False", and both are valid Visual Basic
                    // literals.
                    sb.AppendLine("Pos.Geometry.Column.IsAutoInfluence = " + position.Geometry.Column.IsAutoInfluence.ToString());
                    sb.AppendLine();
                    break;
                default: break;
            }
            return sb.ToString();
        }

        /// <summary>
        /// Replaces the base slab section entirely, because no base text is used. It writes the
        /// thickness and both effective depths in centimetres.
        /// </summary>
        protected override string Slab()
        {
            var sb = new StringBuilder();
            sb.AppendLine("'Plattenabmessung");
            sb.AppendLine("Pos.Geometry.Slab.h(Linear.cm) = " + position.Geometry.Slab.h.get_Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.dm(Linear.cm) = " + position.Geometry.Slab.dm.get_Value(Linear.cm).ToString(ci));
            // DmY is written next to dm so the script sets the effective depths for both
            // directions, not just one.
            sb.AppendLine("Pos.Geometry.Slab.DmY(Linear.cm) = " + position.Geometry.Slab.DmY.get_Value(Linear.cm).ToString(ci));
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the static load, the soil pressure or traffic load input, and the load increase
        /// options. Which option-dependent values are added depends on the perimeter option.
        /// </summary>
        protected override string Loads()
        {
            var sb = new StringBuilder();
            sb.AppendLine("'Belastung");
            sb.AppendLine("'-statisch");
            // The load is taken in kN and assigned with the kN unit, so the script receives the
            // same number the position holds.
            sb.AppendLine("Pos.Loads.StaticLoad.VEd(PointLoad.kN) = " + position.Loads.StaticLoad.get_VEd(Pointload.kN).ToString(ci));
            sb.AppendLine();
            // Only bottom plates and single foundations carry the automatic soil pressure flag. Other slab
            // types get just a label. Sigma0 itself is written for every slab type.
            if (position.Geometry.Slab.SlabType == SlabTyp.BottomPlate || position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                sb.AppendLine("'Bodenpressung");
                sb.AppendLine("Pos.Loads.StaticLoad.IsSigma0Auto = " + position.Loads.StaticLoad.IsSigma0Auto.ToString());
            }
            else
            {
                sb.AppendLine("'Verkehrslast");
            }
            // Sigma0 is written in kN/m², the same scale as the SIGMA_0 * 1000 assertion.
            sb.AppendLine("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = " + position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2).ToString(ci));
            sb.AppendLine();

            sb.AppendLine("'Optionen Lasterhöhungsfaktor");
            // The script fetches the calc option under the name PerimeterOptions so the next line
            // can set it. The C# side reads the same option to decide what follows.
            sb.AppendLine("Dim PerimeterOptions As IPerimeterOption = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of IPerimeterOption)()");
            var PerimeterOptions = position.Loads.StaticLoad.CalcOptions.GetCalcOption<IPerimeterOption>();
            // InnerOptions is interpolated with default formatting. Because the switch below
            // compares it with enum values cast to int, it is written as a plain integer.
            sb.AppendLine($"PerimeterOptions.InnerOptions = {PerimeterOptions.InnerOptions}");
            sb.AppendLine("Pos.Loads.StaticLoad.LoadIncreasePercent = " + position.Loads.StaticLoad.LoadIncreasePercent.ToString(ci));

            switch (PerimeterOptions.InnerOptions)
            {
                // With the load increase factor ke as entered (options 0 and 1, as the kernel takes
                // them), only the spread lengths LA to LD and the column type drive the calculation.
                // Moments and eccentricities are written only for the eccentric load (2 and 3).
                case (int)SIA2622013CalcOption.InnerPerimeterOptions.AreaLoad:
                case (int)SIA2622013CalcOption.InnerPerimeterOptions.Shearheads:

                    // The spread option is read only in these two cases, and its values are
                    // assigned through the same option interface in the script.
                    var spread = position.Loads.StaticLoad.CalcOptions.GetCalcOption<ISIA262WithSpreadCalculation>();

                    sb.AppendLine("Dim CalcOption As ISIA262WithSpreadCalculation = Pos.Loads.StaticLoad.CalcOptions.GetCalcOption(Of ISIA262WithSpreadCalculation)()");
                    // LA to LD are written in millimetres, matching the "(Linear.mm)" on the left
                    // side of each assignment.
                    sb.AppendLine("CalcOption.LA(Linear.mm) = " + spread.get_LA(Linear.mm).ToString(ci));
                    sb.AppendLine("CalcOption.LB(Linear.mm) = " + spread.get_LB(Linear.mm).ToString(ci));
                    sb.AppendLine("CalcOption.LC(Linear.mm) = " + spread.get_LC(Linear.mm).ToString(ci));
                    sb.AppendLine("CalcOption.LD(Linear.mm) = " + spread.get_LD(Linear.mm).ToString(ci));
                    // The enum member name is appended to the fully qualified ColumnTypeKeSIA
                    // path, so the script assigns the same member by name.
                    sb.AppendLine("CalcOption.ColumnType = Contracts.EnumDictionary.ColumnTypeKeSIA." + spread.ColumnType.ToString());
                    break;

                case (int)SIA2622013CalcOption.InnerPerimeterOptions.ExactDeterminedLoad:
                case (int)SIA2622013CalcOption.InnerPerimeterOptions.Momentenschwerpunkt:
                    // Both moments are written in kNm, and the eccentricities in millimetres.
                    sb.AppendLine("Pos.Loads.StaticLoad.Mx(PointMoment.kNm) = " + position.Loads.StaticLoad.get_Mx(PointMoment.kNm).ToString(ci));
                    sb.AppendLine("Pos.Loads.StaticLoad.M_Y(PointMoment.kNm) = " + position.Loads.StaticLoad.get_M_Y(PointMoment.kNm).ToString(ci));
                    sb.AppendLine("Pos.Loads.StaticLoad.eOutOfCenter(Linear.mm) = " + position.Loads.StaticLoad.get_eOutOfCenter(Linear.mm).ToString(ci));
                    sb.AppendLine("Pos.Loads.StaticLoad.eOutOfCenterY(Linear.mm) = " + position.Loads.StaticLoad.get_eOutOfCenterY(Linear.mm).ToString(ci));
                    // IsMoment is written last in this group, after the moment and eccentricity
                    // values it accompanies.
                    sb.AppendLine("Pos.Loads.StaticLoad.IsMoment = " + position.Loads.StaticLoad.IsMoment.ToString());
                    break;

                // Any other option writes no further load option values.
                default:
                    break;
            }
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Writes the reinforcement ratio inputs. Area input is reproduced as areas, and every
        /// other listed input mode is reduced to a ratio.
        /// </summary>
        protected override string Reinforcement()
        {
            var sb = new StringBuilder();

            sb.AppendLine("'Bewehrungsgrad");

            // An input option other than the four listed writes only the heading and a blank line.
            switch (position.Geometry.Slab.ReinforcementInputOptionIndex)
            {
                case EInputOptionsReinforcement.Area:
                    // For Area input, RhoProvider must be a reinfArea. Otherwise `as` gives null
                    // and the first get_asX call throws.
                    var roh = position.Geometry.Slab.RhoProvider as reinfArea;

                    sb.AppendLine("Pos.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area");
                    sb.AppendLine("Dim roh As reinfArea = CType(Pos.Geometry.Slab.RhoProvider, reinfArea)");
                    // The script sets dm and DmY on the area provider in millimetres, the same
                    // values the slab section wrote in centimetres.
                    sb.AppendLine("roh.dm(Linear.mm) = " + position.Geometry.Slab.dm.get_Value(Linear.mm).ToString(ci));
                    sb.AppendLine("roh.DmY(Linear.mm) = " + position.Geometry.Slab.DmY.get_Value(Linear.mm).ToString(ci));
                    // Reinforcement areas are written in mm², matching the Surface.mm2 unit named
                    // in the script.
                    sb.AppendLine("roh.asX(Surface.mm2) = " + roh.get_asX(Surface.mm2).ToString(ci));
                    sb.AppendLine("roh.asY(Surface.mm2) = " + roh.get_asY(Surface.mm2).ToString(ci));
                    break;
                case EInputOptionsReinforcement.Ratio:
                case EInputOptionsReinforcement.BarCountAndDiameter:
                case EInputOptionsReinforcement.BarDistanceAndDiameter:
                    // Bar count and bar distance inputs are also written as Ratio. The script
                    // therefore always switches to ratio mode and assigns the ratios the current
                    // provider computes through GetRohX and GetRohY.
                    sb.AppendLine("Pos.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio");
                    sb.AppendLine("Dim roh As rhoSimple = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple)");
                    sb.AppendLine("roh.Rho = " + position.Geometry.Slab.RhoProvider.GetRohX().ToString(ci));
                    sb.AppendLine("roh.RhoY = " + position.Geometry.Slab.RhoProvider.GetRohY().ToString(ci));
                    break;
                default: break;
            }
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Extends the base concrete section with the aggregate size and the steel grade.
        /// </summary>
        protected override string Concrete()
        {
            var sb = new StringBuilder(base.Concrete());
            sb.AppendLine("'Größtkorn");
            sb.AppendLine("Pos.Geometry.Slab.GrainSize(Linear.mm) = " + position.Geometry.Slab.get_GrainSize(Linear.mm).ToString(ci));
            sb.AppendLine();

            sb.AppendLine("'Stahl");
            // The steel grade enum name is appended to "ESteelGrad." so the script assigns the
            // same member by name.
            sb.AppendLine("Pos.Geometry.Slab.Steel = ESteelGrad." + position.Geometry.Slab.Steel.ToString());
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the steel shear head input: one dimension c in millimetres and four opening
        /// flags, each one a True/False literal.
        /// </summary>
        private string SteelShearHead()
        {
            var sb = new StringBuilder(base.Concrete());
            sb.AppendLine("'Stahlpilz");
            // c is read through the shear head's indexer in millimetres, matching the
            // "(Linear.mm)" on the left side.
            sb.AppendLine("Pos.StealShearHead.c(Linear.mm) = " + position.StealShearHead[Linear.mm].ToString(ci));
            sb.AppendLine("Pos.StealShearHead.IsOpeningBottom = " + position.StealShearHead.IsOpeningBottom.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningLeft = " + position.StealShearHead.IsOpeningLeft.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningRight = " + position.StealShearHead.IsOpeningRight.ToString());
            sb.AppendLine("Pos.StealShearHead.IsOpeningTop = " + position.StealShearHead.IsOpeningTop.ToString());
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes two options of the current SIA262_2013Option. Options.Current must be of that
        /// type, or the `as` casts give null and the calls throw.
        /// </summary>
        private string ApproximationLevel()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Näherungsstufe für die Berechnung des Abstands des Momentennullpunktes");
            // Format "0" writes the level without decimals. For example, a level of 2 becomes "2".
            sb.AppendLine("CType(Pos.Options.Current, SIA262_2013Option).ApproximationLevel = " + (position.Options.Current as SIA262_2013Option).ApproximationLevel.ToString("0"));
            sb.AppendLine();
            sb.AppendLine("'Durchstanzbewehrung zur Sicherstellung des Verformungsvermögens");
            sb.AppendLine("CType(Pos.Options.Current, SIA262_2013Option).IsReinforcementToEnsureTheDeformationCapacity = " + (position.Options.Current as SIA262_2013Option).IsReinforcementToEnsureTheDeformationCapacity.ToString());
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the total-collapse inputs held in the slab's SIA2622013MaterialOption. The script
        /// fetches the same option under the same variable name before assigning its members.
        /// </summary>
        private string TotalCollapseOption()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("'Einsturzsicherung gemäss SIA 262, Abs. 4.3.6.7");
            var SIA2622013MaterialOption = position.Geometry.Slab.MaterialOptions.GetMaterialOption<SIA2622013MaterialOption>();
            sb.AppendLine("Dim SIA2622013MaterialOption As SIA2622013MaterialOption = Pos.Geometry.Slab.MaterialOptions.GetMaterialOption(Of SIA2622013MaterialOption)()");
            // Internal spacings and diameters are written in centimetres, matching "(Linear.cm)"
            // on each left side.
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.SintX(Linear.cm) = " + SIA2622013MaterialOption.TotalCollapseOption.SintX.get_Value(Linear.cm).ToString(ci));
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.SintY(Linear.cm) = " + SIA2622013MaterialOption.TotalCollapseOption.SintY.get_Value(Linear.cm).ToString(ci));
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.DintX(Linear.cm) = " + SIA2622013MaterialOption.TotalCollapseOption.DintX.get_Value(Linear.cm).ToString(ci));
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.DintY(Linear.cm) = " + SIA2622013MaterialOption.TotalCollapseOption.DintY.get_Value(Linear.cm).ToString(ci));
            // The ductility class is assigned as a quoted string, the same form the DuctilityClass
            // assertion in CreateTest compares against.
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.DuctilityClass = \"" + SIA2622013MaterialOption.TotalCollapseOption.DuctilityClass.ToString() + "\"");
            // Format "0" writes the inclination without decimals, so a fractional value would be
            // rounded in the script.
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.ReinforcementInclination = " + SIA2622013MaterialOption.TotalCollapseOption.ReinforcementInclination.ToString("0"));
            // Both flags are written as True/False literals and close the total-collapse block.
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.IsAsres_necessary = " + SIA2622013MaterialOption.TotalCollapseOption.IsAsres_necessary.ToString());
            sb.AppendLine("SIA2622013MaterialOption.TotalCollapseOption.IsReinforcementInsteadSecuring = " + SIA2622013MaterialOption.TotalCollapseOption.IsReinforcementInsteadSecuring.ToString());
            sb.AppendLine();
            return sb.ToString();
        }
    }
}
