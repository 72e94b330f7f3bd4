/*
 * Checks VectorGeo and Vector2D on cases worked by hand: rotation, angle and normal, mirroring,
 * side of a line, line and circle intersections, plumb points and tangents. It also covers wedge
 * containment, trimming segments and arcs by lines and wedges, and transforming a vector with a
 * WPF Matrix. Many helpers change the vector passed in or fill arrays with the end points of the
 * pieces, returning null or false where no result exists. Near compares to nine decimal places, so
 * rounding noise in the results still passes.
 */
using System.Linq;
using System.Windows.Media;
using SellaVia.Math;
using Xunit;

namespace SellaVia.Math.Tests
{
    public class VectorGeoTests
    {
        private static Vector2D V(double x, double y) => new Vector2D(x, y);

        /// <summary>
        /// Fails on a null result first, so a missing result is reported as such rather than as a
        /// NullReferenceException.
        /// </summary>
        private static void Near(Vector2D expected, Vector2D actual)
        {
            Assert.NotNull(actual);
            Assert.Equal(expected.X, actual.X, 9);
            Assert.Equal(expected.Y, actual.Y, 9);
        }

        [Fact]
        public void RotationIsCounterClockwiseInDegreesAndAngleRunsFrom0To360()
        {
            var v = V(1, 0);
            // Rotate changes v itself: (1, 0) turned 90 degrees counter-clockwise becomes (0, 1).
            v.Rotate(90);
            Near(V(0, 1), v);
            // Relative to (1, 1), (0, 1) sits at (-1, 0); a quarter turn makes that (0, -1), which
            // is (1, 0) in absolute terms.
            v.RotateAt(90, V(1, 1));
            Near(V(1, 0), v);
            // The angle is measured counter-clockwise from +x within 0 to 360, so (1, -1) gives
            // 315 rather than -45; the normal of (2, 0) has length 1 and points to its right.
            Assert.Equal(315, V(1, -1).Angle, 9);
            Near(V(0, -1), V(2, 0).Normal);
        }

        [Fact]
        public void MirrorReflectsAtTheAxisWithTheGivenAngleThroughTheCentre()
        {
            var v = V(3, 1);
            // Angle 0 through the origin is the x axis, so (3, 1) reflects to (3, -1); the axis at
            // 45 degrees through (1, 1) is y = x, which swaps the coordinates to (-1, 3).
            VectorGeo.Mirror(v, new PointD(0, 0), 0);
            Near(V(3, -1), v);
            VectorGeo.Mirror(v, new PointD(1, 1), 45);
            Near(V(-1, 3), v);
        }

        [Fact]
        public void RightSideIsTakenAlongTheDirectionOfTheLine()
        {
            // The line runs from (0, 0) along +x, so points below it are on the right; a point on
            // the line does not count as right.
            Assert.True(VectorGeo.IsPointOnRightSide(V(0, 0), V(1, 0), V(5, -1)));
            Assert.False(VectorGeo.IsPointOnRightSide(V(0, 0), V(1, 0), V(5, 1)));
            Assert.False(VectorGeo.IsPointOnRightSide(V(0, 0), V(1, 0), V(5, 0)));
        }

        [Fact]
        public void LinesIntersectUnlessParallelOrOutsideARequiredSegment()
        {
            // y = x and x + y = 4 meet at (2, 2); y = x and y = x + 1 are parallel and give null;
            // with the first flag set the point must lie on the first segment, which ends at (1,
            // 1), so (2, 2) is rejected.
            Near(V(2, 2), VectorGeo.IntersectionLineLine(V(0, 0), V(1, 1), V(0, 4), V(4, 0)));
            Assert.Null(VectorGeo.IntersectionLineLine(V(0, 0), V(1, 1), V(0, 1), V(1, 2)));
            Assert.Null(VectorGeo.IntersectionLineLine(V(0, 0), V(1, 1), V(0, 4), V(4, 0), true, false));
            // This form takes the second line as point (0, 4) with direction (1, -1), which is
            // again x + y = 4, so the result is (2, 2).
            Near(V(2, 2), VectorGeo.GetPointOfIntersectionOfTwoLines(V(0, 0), V(1, 1), V(0, 4), V(1, -1)));
        }

        [Fact]
        public void PlumbPointOnASectionIsNullBeyondItsEnds()
        {
            // The foot of (3, 5) on the x axis is (3, 0); that foot lies beyond the section from
            // (0, 0) to (1, 0), so the section form gives null.
            Near(V(3, 0), VectorGeo.GetPlumbPointOnLine(V(0, 0), V(1, 0), V(3, 5)));
            Assert.Null(VectorGeo.GetPlumbPointOnSection(V(0, 0), V(1, 0), V(3, 5)));
        }

        [Fact]
        public void LineMeetsOnlyTheGivenArcOfTheCircle()
        {
            // Circle about (0, 0), radius 5; the x axis meets it at 0 and 180 degrees.
            Near(V(5, 0), VectorGeo.IntersectionLineCircle(V(0, 0), 5, V(-10, 0), V(-9, 0), -90, 90, true));
            // An arc from 90 to 170 degrees contains neither crossing point, so the result is
            // null.
            Assert.Null(VectorGeo.IntersectionLineCircle(V(0, 0), 5, V(-10, 0), V(-9, 0), 90, 170, false));
            // The arc from (0, 5) to (0, -5) runs counter-clockwise through 180 degrees, the left
            // half, so the x axis meets it at (-5, 0).
            Near(V(-5, 0), VectorGeo.IntersectionLineArc(V(-10, 0), V(10, 0), V(0, 0), V(0, 5), V(0, -5), true));
        }

        [Fact]
        public void TangentsFromOutsideTouchTheCircleAndNoneFromInside()
        {
            // The circle lies about (10, 0) with radius 5 and the tangents start at the origin, 10
            // away; each touching point, such as (7.5, 4.33), is 5 from the centre, and its radius
            // is square to the line from the origin.
            VectorGeo.TangentToCircle(V(0, 0), V(10, 0), 5, out Vector2D p1, out Vector2D p2);
            foreach (Vector2D p in new[] { p1, p2 })
            {
                Assert.Equal(5, VectorGeo.Distance(p, V(10, 0)), 9);
                Assert.Equal(90, VectorGeo.GetAngleBetweenTwoVectors(p - V(10, 0), p), 9);
            }
            // (9, 0) lies inside that circle, so there is no tangent and p1 is null.
            VectorGeo.TangentToCircle(V(9, 0), V(10, 0), 5, out p1, out p2);
            Assert.Null(p1);
        }

        [Fact]
        public void RectangleTangentsAreTheCornersThatBoundItAsSeenFromThePoint()
        {
            VectorGeo.TangentToRectangle(V(0, 0), 2, -1, 2, 2, out Vector2D p1, out Vector2D p2);
            // The two touching corners come back in either order, so their y values are sorted
            // before comparing; both lie at x = 2.
            Assert.Equal(new[] { -1.0, 1.0 }, new[] { p1.Y, p2.Y }.OrderBy(y => y));
            Assert.Equal(2, p1.X, 9);
            Assert.Equal(2, p2.X, 9);
        }

        [Fact]
        public void WedgeContainsItsEdgesButNotTheOppositeSide()
        {
            // The wedge from the origin between +x and +y is the first quadrant: (1, 1) is inside,
            // (3, 0) lies on an edge and counts, (-1, 1) is outside.
            Assert.True(VectorGeo.PointOnPlane2D(V(1, 1), V(0, 0), V(1, 0), V(0, 1)));
            Assert.True(VectorGeo.PointOnPlane2D(V(3, 0), V(0, 0), V(1, 0), V(0, 1)));
            Assert.False(VectorGeo.PointOnPlane2D(V(-1, 1), V(0, 0), V(1, 0), V(0, 1)));
        }

        [Fact]
        public void TrimLeftKeepsThePartRightOfTheLineAndTrimRightTheOther()
        {
            var pieces = new Vector2D[2];
            // Line along +y through x = 1: left of it is x < 1.
            Assert.True(VectorGeo.LineTrimLeft(V(0, 0), V(4, 0), V(1, 0), V(0, 1), ref pieces));
            // TrimLeft removes the part left of the line and keeps (1, 0) to (4, 0); TrimRight
            // keeps the other part, (0, 0) to (1, 0).
            Near(V(1, 0), pieces[0]);
            Near(V(4, 0), pieces[1]);
            Assert.True(VectorGeo.LineTrimRight(V(0, 0), V(4, 0), V(1, 0), V(0, 1), ref pieces));
            Near(V(0, 0), pieces[0]);
            Near(V(1, 0), pieces[1]);
            // A segment wholly right of the line has nothing to trim and returns false; a segment
            // wholly left is deleted by the OrDelete form, which returns true with a null start
            // point.
            Assert.False(VectorGeo.LineTrimLeft(V(2, 0), V(4, 0), V(1, 0), V(0, 1), ref pieces));
            Assert.True(VectorGeo.LineTrimLeftOrDelete(V(-2, 0), V(0, 0), V(1, 0), V(0, 1), ref pieces));
            Assert.Null(pieces[0]);
        }

        [Fact]
        public void ArcTrimmedByALineKeepsBothPiecesOnTheRight()
        {
            // Half circle from 0 to 180 degrees, line y = 3 along -x: its left side is y < 3.
            var pieces = new Vector2D[4];
            Assert.True(VectorGeo.ArcTrimLeftOrDelete(V(0, 0), V(5, 0), V(-5, 0), V(0, 3), V(-1, 0), ref pieces));
            // y = 3 meets the circle of radius 5 at x = ±4; trimming the left side keeps only the
            // top arc from (4, 3) to (-4, 3), and the third entry stays null.
            Near(V(4, 3), pieces[0]);
            Near(V(-4, 3), pieces[1]);
            Assert.Null(pieces[2]);
            Assert.True(VectorGeo.ArcTrimRight(V(0, 0), V(5, 0), V(-5, 0), V(0, 3), V(-1, 0), ref pieces));
            // Trimming the right side leaves two arcs, each as a start and end point: (5, 0) to
            // (4, 3) and (-4, 3) to (-5, 0).
            Near(V(5, 0), pieces[0]);
            Near(V(4, 3), pieces[1]);
            Near(V(-4, 3), pieces[2]);
            Near(V(-5, 0), pieces[3]);
        }

        [Fact]
        public void MidTrimCutsTheShadowOfTheWedgeOutOfLinesAndArcs()
        {
            // Wedge from the origin between the rays to (1, 1) and (1, -1).
            Assert.True(VectorGeo.LineTrimMidOrDelete(V(2, -5), V(2, 5), V(0, 0), V(1, 1), 100, V(0, 0), V(1, -1), 100, out Vector2D[] line));
            // At x = 2 the wedge spans y from -2 to 2, and that stretch is cut out, leaving two
            // pieces as pairs of end points; a segment at x = -2 lies behind the apex, stays whole
            // and gives false.
            Near(V(2, -5), line[0]);
            Near(V(2, -2), line[1]);
            Near(V(2, 2), line[2]);
            Near(V(2, 5), line[3]);
            Assert.False(VectorGeo.LineTrimMidOrDelete(V(-2, -5), V(-2, 5), V(0, 0), V(1, 1), 100, V(0, 0), V(1, -1), 100, out line));

            // r = √8 puts the points (2, -2) and (2, 2) of the wedge rays on the circle, since 4 +
            // 4 = 8; the right half arc loses the part between them, leaving two arcs, and the
            // fifth entry is null.
            double r = System.Math.Sqrt(8);
            Assert.True(VectorGeo.ArcTrimMidOrDelete(V(0, 0), V(0, -r), V(0, r), V(0, 0), V(1, 1), 100, V(0, 0), V(1, -1), 100, out Vector2D[] arc));
            Near(V(0, -r), arc[0]);
            Near(V(2, -2), arc[1]);
            Near(V(2, 2), arc[2]);
            Near(V(0, r), arc[3]);
            Assert.Null(arc[4]);
        }

        [Fact]
        public void MatrixTransformsTheVectorInPlace()
        {
            // A quarter turn, then a shift by (1, 0).
            var m = new Matrix(0, 1, -1, 0, 1, 0);
            var v = V(1, 0);
            // WPF's Matrix gives x·M11 + y·M21 + OffsetX and x·M12 + y·M22 + OffsetY; for (1, 0)
            // that is 0 + 0 + 1 = 1 and 1 + 0 + 0 = 1, so the offset applies and v itself becomes
            // (1, 1).
            m.TransformVector2D(v);
            Near(V(1, 1), v);
        }
    }
}
