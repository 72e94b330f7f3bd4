/*
 * Builds T-piece drawing parts from a bar's construction points "5", "6" and "T", plus the T-piece
 * diameter and height in millimetres. The constructor fills Contour, then TCircle, then
 * LeftTopLine and RightTopLine. Both the contour and the top lines project T's left and right
 * offsets vertically onto the 5-6 line. That line is first shifted by half the bar diameter, to
 * opposite sides for the contour and for the top lines.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts.Geometry;
using HdbZ.Geometry.Internal;
using HdbZ.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using System.Windows.Media;

namespace HdbZ.Geometry.Section
{
    public class TpieceGeometryModel : ContourGeometryModel
    {
        public TpieceGeometryModel(BarGeometry geometry, Tpiece tpiece)
        {
            this.Contour = createContour(geometry, tpiece);
            this.TCircle = createTCircle(geometry, tpiece);
            createTopLines(geometry, tpiece);
        }

        public IPolygon TCircle { get; protected set; }

        public IPolygon LeftTopLine { get; protected set; }

        public IPolygon RightTopLine { get; protected set; }

        private IPolygon createContour(BarGeometry geometry, Tpiece tpiece)
        {
            var res = new Polygon();

            var p1 = geometry.ConstructionPoints["5"];
            var p2 = geometry.ConstructionPoints["6"];

            var delta = p2 - p1;
            // The normal of the 5-6 direction, scaled to half the bar diameter; adding it moves
            // the line onto one face of the bar.
            var deltaDia = (Vector2D) delta.Normal * geometry.Diameter.Value(Linear.mm)/2.0;

            p1 += deltaDia;
            p2 += deltaDia;

            var deltaTpiece = new Vector2D(tpiece.Diameter.Value(Linear.mm)/2.0, 0);

            var pA = geometry.ConstructionPoints["T"] + deltaTpiece;
            var pAE = geometry.ConstructionPoints["T"] - deltaTpiece;
            var pNorm = new Vector2D(0, -1);

            // Vertical lines through T, offset by half the T-piece diameter either way, meet the
            // shifted bar face; these hits form the top of the quadrilateral.
            pAE = VectorGeo.IntersectionLineLine(p1, p2, pAE, pAE + pNorm);
            pA = VectorGeo.IntersectionLineLine(p1, p2, pA, pA + pNorm);

            // The bottom corners sit Height below T and keep the hit points' x values, so the
            // sides stay vertical.
            var pA2 = new Vector2D(pAE.X, geometry.ConstructionPoints["T"].Y - tpiece.Height.Value(Linear.mm));
            var pE2 = new Vector2D(pA.X, pA2.Y);
            
            res.Points.Add(pAE);
            res.Points.Add(pA2);
            res.Points.Add(pE2);
            res.Points.Add(pA);

            return res;
        }
        
        private IPolygon createTCircle(BarGeometry geometry, Tpiece tpiece)
        {
            var res = new Polygon();

            var pT = geometry.ConstructionPoints["T"];

            // Places 16 points at 22.5° steps, each rotated about T from a start 4 units to its
            // right.
            int cnt = 16;
            double dAngle = 360.0 / cnt;

            var r = tpiece.Diameter.Value(Linear.mm) / 2.0;

            for (int i = 0; i < cnt; i++)
            {
                var p = new Vector2D(4, 0);
                p += pT;
                p.RotateAt(i * dAngle, pT);
                res.Points.Add(p);
            }

            return res;
        }

        private void createTopLines(BarGeometry geometry, Tpiece tpiece)
        {
            var p1 = geometry.ConstructionPoints["5"];
            var p2 = geometry.ConstructionPoints["6"];

            var delta = p2 - p1;
            var deltaDia = (Vector2D) delta.Normal * geometry.Diameter.Value(Linear.mm)/2.0;

            // Shifted the opposite way from createContour, so these lines reach the other face of
            // the bar.
            p1 -= deltaDia;
            p2 -= deltaDia;

            var deltaTpiece = new Vector2D(tpiece.Diameter.Value(Linear.mm)/2.0, 0);

            var pA = geometry.ConstructionPoints["T"] + deltaTpiece;
            var pAE = geometry.ConstructionPoints["T"] - deltaTpiece;
            var pNorm = new Vector2D(0, -1);

            var pAEIntersection = VectorGeo.IntersectionLineLine(p1, p2, pAE, pAE + pNorm);
            var pAIntersection = VectorGeo.IntersectionLineLine(p1, p2, pA, pA + pNorm);

            LeftTopLine = new Polygon();
            RightTopLine = new Polygon();
            
            // Each line runs from T's offset point to its vertical hit on that face.
            LeftTopLine.Points.Add(pAE);
            LeftTopLine.Points.Add(pAEIntersection);

            RightTopLine.Points.Add(pAIntersection);
            RightTopLine.Points.Add(pA);
        }
    }
}
