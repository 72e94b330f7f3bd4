/*
 * Meshes a square contour with holes through INetGen and checks the triangles by total area and by
 * where they lie, then saves and reloads a contour. Mesh starts a run, waits up to a minute for
 * the Finished event and requires that no errors occurred. Triangles reads the flat index list
 * three entries at a time. Areas are taken as absolute values, so a triangle's orientation does
 * not matter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using SellaVia.Math;
using SellaVia.NetGen;
using Xunit;

namespace SellaVia.NetGen.Tests
{
    public class NetGenTests
    {
        private static List<PointD> Square(double x0, double y0, double x1, double y1) =>
            new List<PointD> { new PointD(x0, y0), new PointD(x1, y0), new PointD(x1, y1), new PointD(x0, y1) };

        // The mesh grows to the left of each border: the contour runs counter-clockwise, a hole clockwise.
        private static List<PointD> Hole(double x0, double y0, double x1, double y1) =>
            Enumerable.Reverse(Square(x0, y0, x1, y1)).ToList();

        private static INetGen Mesh(List<PointD> contour, params List<PointD>[] openings)
        {
            // The delegate handed to the factory only sleeps a millisecond; the test fails if
            // Finished is not raised within 60 seconds.
            INetGen netGen = NetGenFactory.GetNewNetGen(() => Thread.Sleep(1));
            var finished = new ManualResetEventSlim();
            netGen.Finished += (s, e) => finished.Set();
            netGen.StepDistance = 1;
            netGen.Contour = contour;
            netGen.Openings.AddRange(openings);
            netGen.Start();
            Assert.True(finished.Wait(TimeSpan.FromSeconds(60)));
            Assert.False(netGen.HasErrors);
            return netGen;
        }

        private static IEnumerable<PointD[]> Triangles(INetGen netGen)
        {
            for (int i = 0; i < netGen.TraingleIndices.Count; i += 3)
                yield return new[] { netGen.Points[netGen.TraingleIndices[i]], netGen.Points[netGen.TraingleIndices[i + 1]], netGen.Points[netGen.TraingleIndices[i + 2]] };
        }

        private static PointD Centre(PointD[] t) => new PointD((t[0].X + t[1].X + t[2].X) / 3, (t[0].Y + t[1].Y + t[2].Y) / 3);

        [Fact]
        public void ContourWithHoleIsCoveredByTrianglesOutsideTheHole()
        {
            List<PointD> hole = Hole(4, 4, 6, 6);
            INetGen netGen = Mesh(Square(0, 0, 10, 10), hole);

            // The index list must hold whole triangles, their areas must add up to 100 minus the 2
            // by 2 hole, and no triangle centre may lie strictly inside the hole, since
            // PointInPolygon2 leaves the border out.
            Assert.Equal(0, netGen.TraingleIndices.Count % 3);
            Assert.Equal(96, Triangles(netGen).Sum(t => System.Math.Abs(Geo.GetPolygonArea(t))), 6);
            Assert.DoesNotContain(Triangles(netGen), t => Geo.PointInPolygon2(hole, Centre(t)));
        }

        [Fact]
        public void OverlappingHolesAreUnitedAndAHoleAcrossTheBorderIsCutOut()
        {
            // Two holes of 4 overlapping by 1 leave 93 of the 100; the corner notch takes 4 more.
            INetGen netGen = Mesh(Square(0, 0, 10, 10), Hole(2, 2, 4, 4), Hole(3, 3, 5, 5), Hole(8, -1, 11, 2));

            // The overlapping holes must count once as a region of 7, not twice as 8, and the
            // notch counts only its 2 by 2 part inside the contour, giving 89.
            Assert.Equal(100 - 7 - 4, Triangles(netGen).Sum(t => System.Math.Abs(Geo.GetPolygonArea(t))), 6);
        }

        [Fact]
        public void LoadAfterClearReadsTheSavedContour()
        {
            INetGen netGen = NetGenFactory.GetNewNetGen();
            netGen.Contour = Square(0, 0, 10, 10);
            string file = Path.GetTempFileName();
            netGen.Save(file);

            // The corners are expected back in the saved order, with x values 0, 10, 10, 0.
            netGen.Clear();
            netGen.Load(file);
            File.Delete(file);

            Assert.Equal(new[] { 0d, 10, 10, 0 }, netGen.Contour.Select(p => p.X));
        }
    }
}
