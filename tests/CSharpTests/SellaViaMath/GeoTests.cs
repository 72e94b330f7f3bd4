/*
 * Checks the 2D helpers of Geo, MathPlus and EquationSolver2D with small cases worked by hand. The
 * cases cover rotating and mirroring points, line crossing, angles, polygon area, centroid and
 * containment, polygon union and cut-out, wedge sections, rounding, and a linear solver in two
 * unknowns. Angles are in degrees, and polygons are lists of corners; Square lists its corners
 * counter-clockwise from the lower left.
 */
using System.Collections.Generic;
using System.Linq;
using SellaVia.Math;
using Xunit;

namespace SellaVia.Math.Tests
{
    public class GeoTests
    {
        private static List<PointD> Square(double x0, double y0, double x1, double y1) =>
            new List<PointD> { new PointD(x0, y0), new PointD(x1, y0), new PointD(x1, y1), new PointD(x0, y1) };

        [Fact]
        public void DrivePointTurnsCounterClockwiseAndMirrorReflectsInPlace()
        {
            var p = new PointD(2, 1);
            // (2, 1) lies 1 to the right of (1, 1); a quarter turn counter-clockwise moves it 1
            // above, to (1, 2), changing p itself.
            Geo.DrivePoint_DEG(p, new PointD(1, 1), 90);
            Assert.Equal(1, p.X, 9);
            Assert.Equal(2, p.Y, 9);
            // An axis through the origin at 90 degrees is the y axis, so (1, 2) reflects to (-1,
            // 2).
            Geo.Mirror(p, new PointD(0, 0), 90);
            Assert.Equal(-1, p.X, 9);
            Assert.Equal(2, p.Y, 9);
        }

        [Fact]
        public void CutLinesHonoursTheSegmentFlags()
        {
            // The x axis and the line x = 3 cross at (3, 0).
            PointD p = Geo.CutLines(new PointD(0, 0), new PointD(1, 0), new PointD(3, -1), new PointD(3, 1));
            Assert.Equal(3, p.X, 9);
            Assert.Equal(0, p.Y, 9);
            // (3, 0) is outside the first segment, x from 0 to 1, so requiring it gives null; it
            // is inside the second, y from -1 to 1, so requiring only that one still gives the
            // point.
            Assert.Null(Geo.CutLines(new PointD(0, 0), new PointD(1, 0), new PointD(3, -1), new PointD(3, 1), true, false));
            Assert.NotNull(Geo.CutLines(new PointD(0, 0), new PointD(1, 0), new PointD(3, -1), new PointD(3, 1), false, true));
        }

        [Fact]
        public void AngleOfThreePointsIsTakenAtTheFirst()
        {
            // From (0, 0) the rays to (1, 0) and (1, 1) make 45 degrees; from (1, 0) the rays run
            // along -x and +y, making 90.
            Assert.Equal(45, Geo.AngleBetweenThreePoints_DEG(new PointD(0, 0), new PointD(1, 0), new PointD(1, 1)), 9);
            Assert.Equal(90, Geo.AngleBetweenThreePoints_DEG(new PointD(1, 0), new PointD(0, 0), new PointD(1, 1)), 9);
        }

        [Fact]
        public void AreaIsPositiveForCounterClockwiseCorners()
        {
            // The 3 by 2 rectangle counter-clockwise gives +6 and the reversed corners -6; the
            // triangle with legs of 3 has its centroid at the mean of its corners, (1, 1),
            // returned through the ref arguments.
            Assert.Equal(6, Geo.GetPolygonArea(Square(0, 0, 3, 2)), 9);
            Assert.Equal(-6, Geo.GetPolygonArea(Enumerable.Reverse(Square(0, 0, 3, 2)).ToList()), 9);
            double x = 0, y = 0;
            Geo.CentroidXY(new List<PointD> { new PointD(0, 0), new PointD(3, 0), new PointD(0, 3) }, ref x, ref y);
            Assert.Equal(1, x, 9);
            Assert.Equal(1, y, 9);
        }

        [Fact]
        public void PointInPolygonCountsTheBorderOnlyInTheFirstForm()
        {
            var square = Square(0, 0, 2, 2);
            Assert.True(Geo.PointInPolygon(square, new PointD(1, 1)));
            // (2, 1) lies on the right edge: PointInPolygon counts it inside, PointInPolygon2 does
            // not.
            Assert.True(Geo.PointInPolygon(square, new PointD(2, 1)));
            Assert.False(Geo.PointInPolygon2(square, new PointD(2, 1)));
            Assert.False(Geo.PointInPolygon(square, new PointD(3, 1)));
        }

        [Fact]
        public void OverlappingPolygonsUniteAndApartOnesDoNot()
        {
            // Two 2 by 2 squares sharing a 1 by 1 corner cover 4 + 4 - 1 = 7; squares that do not
            // touch give null.
            List<PointD> united = Geo.PolygonUnited(Square(0, 0, 2, 2), Square(1, 1, 3, 3));
            Assert.Equal(7, Geo.GetPolygonArea(united), 9);
            Assert.Null(Geo.PolygonUnited(Square(0, 0, 1, 1), Square(2, 2, 3, 3)));
        }

        [Fact]
        public void PolygonAcrossTheBorderIsCutOutKeepingTheTurnOfTheFirst()
        {
            var contour = Square(0, 0, 10, 10);
            // The reversed square pokes out past the lower right corner and overlaps the contour
            // by 2 by 2, so the cut-out leaves 100 - 4 = 96, positive and so still
            // counter-clockwise like the contour.
            var hole = Enumerable.Reverse(Square(8, -1, 11, 2)).ToList();
            Assert.True(Geo.PolygonInterpenetration(contour, hole));
            Assert.Equal(96, Geo.GetPolygonArea(Geo.PolygonUnitedSub(contour, hole)), 9);
            var inner = Square(4, 4, 6, 6);
            // A polygon wholly inside comes back as the same list object; one wholly outside gives
            // null.
            Assert.Same(inner, Geo.PolygonInPolygon(contour, inner));
            Assert.Null(Geo.PolygonInPolygon(contour, Square(20, 20, 21, 21)));
        }

        [Fact]
        public void CutSectionLengthIsThePartOfTheSegmentInsideTheWedge()
        {
            PointD apex = new PointD(0, 0), e1 = new PointD(1, 1), e2 = new PointD(-1, 1);
            // The wedge from the origin through (1, 1) and (-1, 1) is y >= |x|: at y = 1 it spans
            // x from -1 to 1, length 2; the segment from (0, 2) to (0, 3) lies inside, length 1;
            // at y = -1 nothing is inside.
            Assert.Equal(2, Mathe.CutSection.getCutSectionLength(new PointD(-5, 1), new PointD(5, 1), apex, e1, apex, e2), 9);
            Assert.Equal(1, Mathe.CutSection.getCutSectionLength(new PointD(0, 2), new PointD(0, 3), apex, e1, apex, e2), 9);
            Assert.Equal(0, Mathe.CutSection.getCutSectionLength(new PointD(-5, -1), new PointD(5, -1), apex, e1, apex, e2));
        }

        [Fact]
        public void RoundingWorksOnDigitsOrFactorsWithoutFloatNoise()
        {
            // A negative digit count rounds to tens, so 121 goes up to 130; 0.1 + 0.2 is slightly
            // above 0.3 as a double, yet rounding up to one digit must give 0.3, not 0.4.
            Assert.Equal(130, MathPlus.RoundUp(121.0, -1));
            Assert.Equal(0.3, MathPlus.RoundUp(0.1 + 0.2, 1));
            Assert.Equal(2, MathPlus.RoundDown<int>(0.7 / 0.35));
            // 2.5 goes to 3, away from zero, where Math.Round's default would give 2.
            Assert.Equal(3, MathPlus.Round<int>(2.5));
            // Rounding to multiples of 5 takes 11 up to 15 and 14.9 down to 10; interpolating at
            // 1500, midway between 1000 and 2000, gives the midpoint of 1 and 2.
            Assert.Equal(15, MathPlus.RoundUpCommonFactor(11, 5));
            Assert.Equal(10, MathPlus.RoundDownCommonFactor(14.9, 5));
            Assert.Equal(1.5, MathPlus.Interpolation(1000, 1, 2000, 2, 1500));
        }

        [Fact]
        public void EquationSolverTellsSingleFromParallelSystems()
        {
            // Coefficients of x + y = 3 and x - y = 1, solved by x = 2, y = 1; the second system,
            // x + y = 3 and 2x + 2y = 1, describes parallel lines and has no solution.
            var one = new EquationSolver2D(1, 1, 3, 1, -1, 1);
            Assert.Equal(EquationSolver2D.Status.OneSolution, one.SolutionStatus);
            Assert.Equal(2, one.X, 9);
            Assert.Equal(1, one.Y, 9);
            Assert.Equal(EquationSolver2D.Status.NoSolution, new EquationSolver2D(1, 1, 3, 2, 2, 1).SolutionStatus);
        }
    }
}
