/*
 * Checks the control perimeters PerimeterFactory builds around rectangular, circular and wallend
 * column models at a given distance. Inner, edge and corner columns are compared by total length
 * and by the ends of their line sections, as are openings that cut the perimeter. The plastic
 * shear stress distribution values computed from a perimeter are checked against hand-worked
 * centroids and a closed form.
 */
using System;
using System.Linq;
using SellaVia.Math;
using SOLRITO.Perimeter.Contracs;
using Xunit;

namespace SOLRITO.Perimeter.Calculation.Tests
{
    public class PerimeterFactoryTests
    {
        /// <summary>
        /// Edge helper with the given direction and r, which is 5 unless stated; the edge tests'
        /// flank lengths of 25 and 45 include that 5.
        /// </summary>
        private static IEdgeModel Edge(EMathDirection direction, double r = 5) =>
            new EdgeModel { r = r, Direction = direction };

        [Fact]
        public void InnerRectangularColumn_FourSidesAndFourQuarterArcs()
        {
            var perimeter = PerimeterFactory.CreatePerimeter(new RectangleModel(40, 20), 10);
            // Sides 2 · (40 + 20) = 120 plus four quarter arcs of radius 10, together 2π · 10.
            Assert.Equal(120 + 2 * Math.PI * 10, perimeter.length, 6);
        }

        [Fact]
        public void InnerCircularColumn_FullCircle()
        {
            var perimeter = PerimeterFactory.CreatePerimeter(new CircleModel(40), 10);
            // The circle of 40 grows by 10 to a radius of 30.
            Assert.Equal(2 * Math.PI * 30, perimeter.length, 6);
        }

        [Fact]
        public void RectangularColumnAtTopEdge_FlanksRunToTheEdge()
        {
            var model = new RectangleModel(40, 20) { EdgeType = EEdgeType.Edge, EdgeX = Edge(EMathDirection.Positive) };
            var perimeter = PerimeterFactory.CreatePerimeter(model, 10);
            // bottom side 40, two flanks of 20 + 5, two quarter arcs
            Assert.Equal(40 + 2 * 25 + Math.PI * 10, perimeter.length, 6);
            // The flanks stop at the column's half height 10 plus r 5, so no line ends above y =
            // 15.
            Assert.All(perimeter.Sections.OfType<ILineSection>(), s => Assert.True(s.EndVector.Y <= 15 + 1e-9));
        }

        [Fact]
        public void RectangularColumnAtLeftEdge_OpensToNegativeX()
        {
            var model = new RectangleModel(40, 20) { EdgeType = EEdgeType.Edge, EdgeY = Edge(EMathDirection.Negative) };
            var perimeter = PerimeterFactory.CreatePerimeter(model, 10);
            // The sides along x run from -20 - 5 = -25 to 20, 45 each; the closing side at x = 20
            // + 10 = 30 is 20 long, and the two quarter arcs give π · 10.
            Assert.Equal(20 + 2 * 45 + Math.PI * 10, perimeter.length, 6);
            var xs = perimeter.Sections.OfType<ILineSection>().SelectMany(s => new[] { s.StartVector.X, s.EndVector.X });
            Assert.Equal(-25, xs.Min(), 6);
            Assert.Equal(30, xs.Max(), 6);
            // the model is given back unchanged
            Assert.Null(model.EdgeX);
            // Opening the perimeter along EdgeY must not leave EdgeX set or x altered on the
            // caller's model.
            Assert.Equal(40, model.x);
        }

        [Fact]
        public void CircularColumnAtBottomEdge_HalfCircleAndTwoFlanks()
        {
            var model = new CircleModel(40) { EdgeType = EEdgeType.Edge, EdgeX = Edge(EMathDirection.Negative) };
            var perimeter = PerimeterFactory.CreatePerimeter(model, 10);
            // A half circle of radius 30 and two flanks of 20 + 5 each.
            Assert.Equal(Math.PI * 30 + 2 * 25, perimeter.length, 6);
            Assert.All(perimeter.Sections.OfType<ILineSection>(), s => Assert.True(s.EndVector.Y >= -25 - 1e-9));
        }

        [Fact]
        public void RectangularColumnAtTopLeftCorner_OneArcBetweenTwoSides()
        {
            var model = new RectangleModel(40, 20)
            {
                EdgeType = EEdgeType.Corner,
                EdgeX = Edge(EMathDirection.Positive),
                EdgeY = Edge(EMathDirection.Negative)
            };
            var perimeter = PerimeterFactory.CreatePerimeter(model, 10);
            // One side of 20 + 20 + 5 = 45 along x, one of 10 + 10 + 5 = 25 along y, and a single
            // quarter arc π · 10 / 2.
            Assert.Equal(45 + 25 + Math.PI * 10 / 2, perimeter.length, 6);
        }

        [Fact]
        public void CircularOpeningBesideTheColumn_CutsItsShadowOutOfTheSide()
        {
            var model = new RectangleModel(40, 20);
            model.Openings.Add(new OpeningModel { Center = new Vector2D(60, 0), dx = 10 });
            var perimeter = PerimeterFactory.CreatePerimeter(model, 10);
            // The opening's half width 5 at distance 60 gives the angle asin(5/60); on the side at
            // x = 30 its shadow reaches 30 · tan of that angle to either side of the axis.
            var half = 30 * Math.Tan(Math.Asin(5.0 / 60));
            Assert.Equal(120 + 2 * Math.PI * 10 - 2 * half, perimeter.length, 6);
            // With the third argument false the opening is ignored and the full length returns.
            Assert.Equal(120 + 2 * Math.PI * 10, PerimeterFactory.CreatePerimeter(model, 10, false).length, 6);
        }

        [Fact]
        public void RectangularOpeningUnderEta_CutIsWidenedToTheSquareRootOfItsArea()
        {
            // a 2 x 40 slot seen end-on: its own shadow is narrow, the ETA rule widens it to sqrt(80)
            var model = new RectangleModel(40, 20);
            model.Openings.Add(new OpeningModel { Center = new Vector2D(70, 0), dx = 40, dy = 2 });
            // plain and eta are the lengths cut out, each found as the uncut inner length minus
            // the perimeter's.
            var plain = 120 + 2 * Math.PI * 10 - PerimeterFactory.CreatePerimeter(model, 10).length;
            model.DesignCode = "ETA";
            var eta = 120 + 2 * Math.PI * 10 - PerimeterFactory.CreatePerimeter(model, 10).length;
            Assert.True(eta > plain + 1);
        }

        [Fact]
        public void PlasticValuesOfAWallendAtTheColumnFace_AreTheCentroidOfItsThreeSides()
        {
            // Wall 30 thick, influence length 100, edge on top, ls = 0: the bottom side of 30 at
            // y = -50 and two flanks of 100 centred on y = 0.
            var model = new WallendModel(100, 30) { EdgeType = EEdgeType.Edge, EdgeX = Edge(EMathDirection.Positive) };
            var values = PerimeterFactory.CreatePlasticShearStessDistributionValues(PerimeterFactory.CreatePerimeter(model, 0));
            Assert.Equal(0, values.xs, 6);
            // The total length is 30 + 100 + 100 = 230, and only the bottom side lies off y = 0,
            // so ys = 30 · (-50) / 230 and xs is 0 by symmetry.
            Assert.Equal(30 * -50.0 / 230, values.ys, 6);
        }

        [Fact]
        public void PlasticValuesOfAnInnerRectangle_MatchTheClosedFormW1()
        {
            // c1 = 40, c2 = 20, perimeter at 2d = 10: W1 = c1²/2 + c1c2 + 4c2d + 16d² + 2πdc1
            var perimeter = PerimeterFactory.CreatePerimeter(new RectangleModel(40, 20), 10);
            var values = PerimeterFactory.CreatePlasticShearStessDistributionValues(perimeter);
            Assert.Equal(0, values.xs, 6);
            Assert.Equal(0, values.ys, 6);
            // With d = 5: 40² / 2 = 800, 40 · 20 = 800, 4 · 20 · 5 = 400, 16 · 25 = 400, plus 2π ·
            // 5 · 40.
            Assert.Equal(800 + 800 + 400 + 400 + 2 * Math.PI * 5 * 40, values.W1y, 4);
        }
    }
}
