/*
 * Turns the HDBPosition held by the view controller's model into source text for a unit test.
 * GetTest captures the model into position and creates a fresh sb, then calls the abstract
 * CreateTest that derived classes implement. Each protected helper reads position and returns one
 * section of Visual Basic script that rebuilds the input on a new Pos object, or, for
 * BondProofResults, asserts its bond proof results. HeaderCSharp writes the opening of a C# test
 * instead. Numbers are converted to fixed units and written in the invariant culture, and the
 * helpers depend on GetTest having set position first.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Project;
using SellaVia.Common;
using SellaVia.Measurement;
using SellaVia.TestWriter.Contracts;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using ASFrame.Extensions;

namespace SOLRITO.TestWriter.Strategies
{
    internal abstract class TestWriterStrategyBase : ITestWriterStrategy
    {
        /// <summary>
        /// Filled on every GetTest call from ViewController.Model; the helpers below read it and
        /// throw if the model is not a HDBPosition.
        /// </summary>
        protected HDBPosition position;
        /// <summary>
        /// Same object as position, seen through IPositionHDBS. The assignment in GetTest compiles
        /// only because HDBPosition converts implicitly to that interface.
        /// </summary>
        protected SOLRITO.Contracts.HDBS.IPositionHDBS positionHDBS;

        /// <summary>
        /// A fresh builder is created on each GetTest call for CreateTest to use; the helpers below
        /// build their own local builders and return their text instead.
        /// </summary>
        protected StringBuilder sb;

        /// <summary>
        /// Resolves the view controller and calculation service once. A later change of model is
        /// still picked up, because GetTest reads ViewController.Model on each call.
        /// </summary>
        public TestWriterStrategyBase(IApplicationService serviceContainer)
        {
            ServiceContainer = serviceContainer;
            ViewController = serviceContainer.GetService<IViewController>();
            CalculationService = serviceContainer.GetService<ICalculationService>();
        }

        protected IApplicationService ServiceContainer { get; private set; }
        protected ICalculationService CalculationService { get; private set; }
        protected IViewController ViewController { get; private set; }

        /// <summary>
        /// An empty culture name gives the invariant culture. Under a German culture 1.5 would
        /// print as "1,5"; here it is written as "1.5", which matches the literal syntax of the
        /// generated script.
        /// </summary>
        protected CultureInfo ci = new CultureInfo("");

        /// <summary>
        /// Resets position, positionHDBS and sb before CreateTest, so no state from an earlier call
        /// carries into the new test. Position is null when the model is not an HDBPosition.
        /// </summary>
        public string GetTest()
        {
            position = ViewController.Model as HDBPosition;
            positionHDBS = position;
            sb = new StringBuilder();

            return CreateTest();
        }

        protected abstract string CreateTest();

        /// <summary>
        /// Writes the Visual Basic test method signature and the common input lines. The method
        /// name joins the sanitised test name and position name: testName "DIN 1045-1" and position
        /// name "Pos 1.2" give "Public Sub DIN_1045_1_Pos_1_2()". The position-name pattern also
        /// replaces °, ( and ).
        /// </summary>
        protected string Header(string testName)
        {
            // This local builder hides the sb field, so its text reaches the test only through the
            // return value; the other helpers follow the same pattern.
            StringBuilder sb = new StringBuilder();

            sb.AppendLine(string.Format("<TestMethod()> Public Sub {0}_{1}()",
                                        Regex.Replace(testName, @"(\#|\=|\+|\-|\*|\/| |\.)", "_"),
                                        Regex.Replace(position.Name, @"(\#|\=|\+|\-|\*|\/| |\.|\°|\(|\))", "_")));
            sb.AppendLine("Dim Pos As HDBPosition = New HDBPosition");
            sb.AppendLine();
            sb.AppendLine("'Norm");
            sb.AppendLine(string.Format("Pos.Common.DesignCode = \"{0}\"", position.Common.DesignCode));
            sb.AppendLine();
            sb.AppendLine("'Fall");
            // UnitCase and Product are written through their ToString values. Product gets the
            // EProduct prefix so the generated line reads as EProduct.<value>.
            sb.AppendLine("Pos.Common.UnitCase = " + position.Common.UnitCase);
            sb.AppendLine();
            sb.AppendLine("'Produkt");
            sb.AppendLine("Pos.Common.Product = EProduct." + position.Common.Product);
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// C# counterpart of Header. The format string puts a bare '\n' between "[TestMethod()]"
        /// and the signature, and the method then opens the body with '{'. Its patterns leave #, °,
        /// ( and ) unchanged, and it writes no Product line.
        /// </summary>
        protected string HeaderCSharp(string testName)
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine(string.Format("[TestMethod()]\npublic void {0}_{1}()",
                                        Regex.Replace(testName, @"(\=|\+|\-|\*|\/| |\.)", "_"),
                                        Regex.Replace(position.Name, @"(\=|\+|\-|\*|\/| |\.)", "_")));
            sb.AppendLine("{");
            sb.AppendLine("HDBPosition Pos = new HDBPosition();");
            sb.AppendLine();
            sb.AppendLine("//Norm");
            sb.AppendLine(string.Format("Pos.Common.DesignCode = \"{0}\";", position.Common.DesignCode));
            sb.AppendLine();
            sb.AppendLine("//Fall");
            sb.AppendLine(string.Format("Pos.Common.UnitCase = {0};", position.Common.UnitCase));
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Slab thickness h and dm are converted to centimetres before formatting, so the values
        /// match the (Linear.cm) unit in the generated assignments.
        /// </summary>
        protected virtual string Slab()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Plattenabmessung");
            sb.AppendLine("Pos.Geometry.Slab.h(Linear.cm) = " + position.Geometry.Slab.h.Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.dm(Linear.cm) = " + position.Geometry.Slab.dm.Value(Linear.cm).ToString(ci));
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Column dimensions a, B, c and e are written in centimetres, followed by the edge flags.
        /// The flags' ToString gives True or False, which are valid Visual Basic literals.
        /// </summary>
        protected virtual string Column()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Stützenabmessung");
            sb.AppendLine("Pos.Geometry.Column.a(Linear.cm) = " + position.Geometry.Column.get_a(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Column.B(Linear.cm) = " + position.Geometry.Column[Linear.cm].ToString(ci));
            sb.AppendLine("Pos.Geometry.Column.c(Linear.cm) = " + position.Geometry.Column.get_c(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Column.e(Linear.cm) = " + position.Geometry.Column.get_e(Linear.cm).ToString(ci));
            sb.AppendLine();

            sb.AppendLine("'Rand");
            sb.AppendLine("Pos.Geometry.Column.IsEdgeLeft = " + position.Geometry.Column.IsEdgeLeft.ToString());
            sb.AppendLine("Pos.Geometry.Column.IsEdgeRight = " + position.Geometry.Column.IsEdgeRight.ToString());
            sb.AppendLine("Pos.Geometry.Column.IsEdgeUp = " + position.Geometry.Column.IsEdgeUp.ToString());
            sb.AppendLine("Pos.Geometry.Column.IsEdgeDown = " + position.Geometry.Column.IsEdgeDown.ToString());
            sb.AppendLine("Pos.Geometry.Column.IsAutoInfluence = " + position.Geometry.Column.IsAutoInfluence.ToString());
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Only the four listed slab types produce an assignment line; any other value yields just
        /// the heading and an empty line.
        /// </summary>
        protected string SlabType()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Art der Platte");

            switch (position.Geometry.Slab.SlabType)
            {
                case SlabTyp.BottomPlate:
                    sb.AppendLine("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate 'Bodenplatte");
                    break;
                case SlabTyp.CastInSituSlab:
                    sb.AppendLine("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.CastInSituSlab 'Ortbetonplatte");
                    break;
                case SlabTyp.PrefabricatedSlab:
                    sb.AppendLine("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.PrefabricatedSlab 'Pririraplatte");
                    break;
                case SlabTyp.SingleFoundation:
                    sb.AppendLine("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.SingleFoundation 'Einzelfundament");
                    break;
            }

            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Writes static and dynamic loads in kN with their increase percentages. The soil pressure
        /// Sigma0 is added only for a bottom plate or a single foundation, so a CastInSituSlab gets
        /// no Bodenpressung block.
        /// </summary>
        protected virtual string Loads()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Belastung und Lasterhöhung");
            sb.AppendLine("'-statisch");
            sb.AppendLine("Pos.Loads.StaticLoad.VEd(PointLoad.kN) = " + position.Loads.StaticLoad.get_VEd(Pointload.kN).ToString(ci));
            sb.AppendLine("Pos.Loads.StaticLoad.LoadIncreasePercent = " + position.Loads.StaticLoad.LoadIncreasePercent.ToString(ci));
            sb.AppendLine("'-dynamisch");
            sb.AppendLine("Pos.Loads.DynamicLoad.VEdMin(PointLoad.kN) = " + position.Loads.DynamicLoad.get_VEdMin(Pointload.kN).ToString(ci));
            sb.AppendLine("Pos.Loads.DynamicLoad.VEdMax(PointLoad.kN) = " + position.Loads.DynamicLoad.get_VEdMax(Pointload.kN).ToString(ci));
            sb.AppendLine("Pos.Loads.DynamicLoad.dynLoadIncreasePercent = " + position.Loads.DynamicLoad.dynLoadIncreasePercent.ToString(ci));
            sb.AppendLine();

            if (position.Geometry.Slab.SlabType == SlabTyp.BottomPlate ||
                position.Geometry.Slab.SlabType == SlabTyp.SingleFoundation)
            {
                sb.AppendLine("'Bodenpressung");
                sb.AppendLine("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = " + position.Loads.StaticLoad.get_Sigma0(Distributedload.kN_m2).ToString(ci));
                sb.AppendLine();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Always emits input option index 0 and casts the script's RhoProvider to rhoSimple. It
        /// then assigns the value of GetRoh, whatever provider type the source position uses.
        /// </summary>
        protected virtual string Reinforcement()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Bewehrungsgrad");
            sb.AppendLine("Pos.Geometry.Slab.ReinforcementInputOptionIndex = 0");
            sb.AppendLine("Dim roh As rhoSimple = CType(Pos.Geometry.Slab.RhoProvider, rhoSimple)");
            sb.AppendLine("roh.Rho = " + position.Geometry.Slab.RhoProvider.GetRoh().ToString(ci));
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Writes top and bottom cover in centimetres, then the concrete as a quoted string.
        /// </summary>
        protected virtual string Concrete()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Betondeckung");
            sb.AppendLine("Pos.Geometry.Slab.co(Linear.cm) = " + position.Geometry.Slab.Co.Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Geometry.Slab.cu(Linear.cm) = " + position.Geometry.Slab.Cu.Value(Linear.cm).ToString(ci));
            sb.AppendLine();

            sb.AppendLine("'Beton");
            sb.AppendLine(string.Format("Pos.Geometry.Slab.Concrete = \"{0}\"", position.Geometry.Slab.Concrete));
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// IsSpecialArrangement decides which line follows: true writes ElementCount, false writes
        /// ElementsArrangement as a quoted string. HdbZArrangement is written only when Art is
        /// HDBZ.
        /// </summary>
        protected string StudRails()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Ankerauswahl");
            sb.AppendLine(string.Format("Pos.Arrangement.AnchorChoice = \"{0}\"", position.Arrangement.AnchorChoice));
            sb.AppendLine();
            sb.AppendLine("'Anordnung");
            sb.AppendLine(string.Format("Pos.Arrangement.Combinations.IsSpecialArrangement = {0}", position.Arrangement.Combinations.IsSpecialArrangement));

            if (position.Arrangement.Combinations.IsSpecialArrangement)
            {
                sb.AppendLine(string.Format("Pos.Arrangement.Combinations.ElementCount = {0}", position.Arrangement.Combinations.ElementCount));
            }
            else
            {
                sb.AppendLine(string.Format("Pos.Arrangement.Combinations.ElementsArrangement = \"{0}\"", position.Arrangement.Combinations.ElementsArrangement));
            }

            sb.AppendLine();
            sb.AppendLine("'Elementart");
            sb.AppendLine(string.Format("Pos.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.{0}", position.Arrangement.Art.ToString()));

            if (position.Arrangement.Art == HDBArt.HDBZ)
            {
                sb.AppendLine(string.Format("Pos.Arrangement.HdbZArrangement = SOLRITO.Contracts.EHdbZArrangement.{0}", position.Arrangement.HdbZArrangement.ToString()));
            }

            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Returns an empty string when there are no openings. Otherwise the script first clears
        /// its list, so only the listed openings remain, then adds each opening with its position
        /// and size in centimetres.
        /// </summary>
        protected string Openings()
        {
            StringBuilder sb = new StringBuilder();

            if (position.Geometry.OpeningsList.Count > 0)
            {
                sb.AppendLine("'Öffnungen");
                sb.AppendLine("Pos.Geometry.OpeningsList.Clear()");

                for (int i = 0; i < position.Geometry.OpeningsList.Count; i++)
                {
                    Opening o = position.Geometry.OpeningsList[i];

                    sb.AppendLine(string.Format("'{0}. Öffnung", i + 1));

                    // The variable is declared with Dim only for the first opening and reassigned
                    // afterwards, since a second Dim of the same name in one method would not
                    // compile. With two openings: '1. Öffnung, Dim opening As New opening, then
                    // '2. Öffnung, opening = New Opening.
                    if (i == 0)
                    {
                        sb.AppendLine("Dim opening As New opening");
                    }
                    else
                    {
                        sb.AppendLine("opening = New Opening");
                    }
                    
                    sb.AppendLine("opening.xs(Linear.cm) = " + o.get_xs(Linear.cm).ToString(ci));
                    sb.AppendLine("opening.ys(Linear.cm) = " + o.get_ys(Linear.cm).ToString(ci));
                    sb.AppendLine("opening.dx(Linear.cm) = " + o.get_dx(Linear.cm).ToString(ci));
                    sb.AppendLine("opening.dy(Linear.cm) = " + o.get_dy(Linear.cm).ToString(ci));
                    sb.AppendLine("pos.Geometry.OpeningsList.add (opening)");
                }

                sb.AppendLine();
            }

            return sb.ToString();
        }

        /// <summary>
        /// Settings for the Pririra reinforcement. Enum values are written with their type prefix,
        /// and lengths in centimetres.
        /// </summary>
        protected string Pririra()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendLine("'Einstellungen für Pririra-Bewehrung");
            sb.AppendLine("Pos.Pririra.DirectionOfFDB = ELatticeGirderDirection." + position.Pririra.DirectionOfFDB.ToString());
            sb.AppendLine("Pos.Pririra.DirectionOfLoad = EDirectionOfLoad." + position.Pririra.DirectionOfLoad.ToString());
            sb.AppendLine("Pos.Pririra.JointParallelToFDB = " + position.Pririra.JointParallelToFDB.ToString());
            sb.AppendLine("Pos.Pririra.JointPerpendicularToFDB = " + position.Pririra.JointPerpendicularToFDB.ToString());
            sb.AppendLine("Pos.Pririra.UpperLoopOfDiagonals(Linear.cm) = " + position.Pririra.UpperLoopOfDiagonals.Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Pririra.VerificationOfShear = " + position.Pririra.VerificationOfShear.ToString());
            sb.AppendLine("Pos.Pririra.DistanceBesideColumn(Linear.cm) = " + position.Pririra.DistanceBesideColumn.Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Pririra.DistanceToFaceOfColumn(Linear.cm) = " + position.Pririra.DistanceToFaceOfColumn.Value(Linear.cm).ToString(ci));
            sb.AppendLine("Pos.Pririra.MaxLatticeGirderLength(Linear.cm) = " + position.Pririra.MaxLatticeGirderLength.Value(Linear.cm).ToString(ci));
            sb.AppendLine();

            return sb.ToString();
        }

        /// <summary>
        /// Writes one block of bond assertions per entry of the results' bond proof list, numbered from
        /// 1 in the comment and indexed from 0 in the script.
        /// </summary>
        protected string BondProofResults()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine();
            sb.AppendLine("'Ergebisse - Verbundnachweis");

            // Stays null unless Results implements IBondProofResults. In that case the early
            // return below discards the heading line already written to this builder.
            IList<IBondProofValues> boundProofList = null;
            if (position.Results is IBondProofResults)
            {
                boundProofList = ((IBondProofResults)position.Results).BoundProofList;
                sb.AppendLine("Dim BondProofValues as IList(Of IBondProofValues) = CType(Pos.Results, IBondProofResults).BoundProofList");
            }

            // Gives an empty string when the results hold no bond proof or the list is null, so
            // the caller adds just an empty line.
            if (boundProofList == null)
                return string.Empty;

            sb.AppendLine("Dim values as IBondProofValues");
            // An empty list still returns the heading and the two Dim lines, with no assertion
            // blocks. Entry i = 0 gives "'----- 1" and "values = BondProofValues(0)".
            for (int i = 0; i < boundProofList.Count; i++)
            {
                IBondProofValues values = boundProofList[i];
                sb.AppendLine();
                sb.AppendLine(string.Format("'----- {0}", (i + 1).ToString()));
                sb.AppendLine(string.Format("values = BondProofValues({0})", i));
                // Each assertion compares against the current value with a tolerance of 0.0001,
                // after converting lengths to mm, areas to m2 and stresses to N/mm2.
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.lu(Linear.mm), 0.0001)", values.lu.get_Value(Linear.mm).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.b(Linear.mm), 0.0001)", values.b.get_Value(Linear.mm).ToString(ci)));

                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.u(Linear.mm), 0.0001)", values.u.get_Value(Linear.mm).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.uStart(Linear.mm), 0.0001)", values.uStart.get_Value(Linear.mm).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.uEnd(Linear.mm), 0.0001)", values.uEnd.get_Value(Linear.mm).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.Au(Surface.m2), 0.0001)", values.Au.get_Value(Surface.m2).ToString(ci)));

                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.veda(Distributedload.N_mm2), 0.0001)", values.veda.get_Value(Distributedload.N_mm2).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.ved(Distributedload.N_mm2), 0.0001)", values.ved.get_Value(Distributedload.N_mm2).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.vede(Distributedload.N_mm2), 0.0001)", values.vede.get_Value(Distributedload.N_mm2).ToString(ci)));

                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.vRd_c(Distributedload.N_mm2), 0.0001)", values.vRd_c.get_Value(Distributedload.N_mm2).ToString(ci)));

                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.vRd_sy_HDB(Distributedload.N_mm2), 0.0001)", values.vRd_sy_HDB.get_Value(Distributedload.N_mm2).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.vRd_sy_MT(Distributedload.N_mm2), 0.0001)", values.vRd_sy_MT.get_Value(Distributedload.N_mm2).ToString(ci)));

                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.vRd_sy_ZT_1m(Distributedload.N_mm2), 0.0001)", values.vRd_sy_ZT_1m.get_Value(Distributedload.N_mm2).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.req_vRd_sy_ZT(Distributedload.N_mm2), 0.0001)", values.req_vRd_sy_ZT.get_Value(Distributedload.N_mm2).ToString(ci)));
                sb.AppendLine(string.Format("Assert.AreEqual({0}, values.req_Distance_ZT(Linear.mm), 0.0001)", values.req_Distance_ZT.get_Value(Linear.mm).ToString(ci)));
            }
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
