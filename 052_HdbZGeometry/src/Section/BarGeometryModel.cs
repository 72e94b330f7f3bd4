/*
 * Builds the closed outline of an anchored, twice-bent bar from a BarGeometry, with all lengths
 * read in millimetres. createMiddleLineSimple derives six centre-line points from a, b, c and the
 * bar diameter ds, plus two bend centres. createContour walks top and bottom edges around that
 * line, sweeping both bends in 10° steps. It then joins the edges into one loop and applies a
 * rotate-and-mirror matrix. The constructor stores the result as Contour through createPolygon.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts.Geometry;
using HdbZ.Geometry.Internal;
using HdbZ.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media;

namespace HdbZ.Geometry.Section
{
    public class BarGeometryModel : ContourGeometryModel
    {
        public BarGeometryModel(BarGeometry geometry)
        {
            this.Contour = createPolygon(geometry);
        }

        private List<Vector2D> createMiddleLine(BarGeometry geometry)
        {
            return this.createMiddleLine(geometry.a.Value(Linear.mm), geometry.b.Value(Linear.mm), 
                        geometry.c.Value(Linear.mm), geometry.Diameter.Value(Linear.mm),
                        geometry.BendingDiameter.Value(Linear.mm));
        }

        private List<Vector2D> createMiddleLine(double a, double b, double c, double ds, double dBr)
        {
            MiddleLineModel geo = this.createMiddleLineSimple(a, b, c, ds, dBr);

            var res = new List<Vector2D>();

            res.Add(geo[0]);
            res.Add(geo[1]);

            for (int i = 0; i <= 140; i += 10)
            {
                var pAt = new Vector2D(- geo.MiddlepointBending1.X, - geo.MiddlepointBending1.Y);
                pAt.Rotate(i);
                pAt = geo[1] + geo.MiddlepointBending1 + pAt;
                res.Add(pAt);
            }

            res.Add(geo[3]);

            var listBending2 = new List<Vector2D>();
            for (int i = 140; i >= 0; i -= 10)
            {
                var pConstr = geo[4] + geo.MiddlepointBending2;
                var pAt = new Vector2D(- geo.MiddlepointBending2.X, - geo.MiddlepointBending2.Y);
                pAt.Rotate(i);
                pAt = pConstr + pAt;

                listBending2.Add(pAt);
            }
            res.AddRange(listBending2);

            res.Add(geo[5]);
            
            return res;
        }

        /// <summary>
        /// Points are indexed 0 to 5 in the order they are added. The bend centres are stored as
        /// offsets relative to points 1 and 4, not as absolute positions.
        /// </summary>
        private MiddleLineModel createMiddleLineSimple(double a, double b, double c, double ds, double dBr)
        {
            var res = new MiddleLineModel();

            var p0 = new Vector2D();
            res.Add(p0);

            // The first straight run is c shortened by two diameters: c=100 and ds=10 give p1 = p0
            // + (80,0).
            var p1 = p0 + new Vector2D(c - 2.0 * ds, 0);
            res.Add(p1);
            
            // The first bend centre sits 1.5·ds above p1, so the centre line bends on a radius of
            // 1.5·ds.
            var geoBending1 = new Vector2D(0, 1.5 * ds);
            res.MiddlepointBending1 = geoBending1;

            var geoBending1Rot = new Vector2D(geoBending1);
            geoBending1Rot.Rotate(-40.0);

            // p2 is the bend centre plus the same radius vector rotated -40°.
            var p2 = p1 + geoBending1 + geoBending1Rot;
            res.Add(p2);
            
            // The inclined run has length b-4·ds (b=200 and ds=10 give 160) and points left before
            // the -40° turn.
            geoBending1 = new Vector2D(-(b - 4.0 * ds), 0);
            geoBending1.Rotate(-40.0);

            var p3 = p2 + geoBending1;
            res.Add(p3);

            geoBending1 = new Vector2D(0, 1.5 * ds);
            geoBending1Rot = new Vector2D(geoBending1);
            geoBending1Rot.Rotate(-40.0);

            var p4 = p3 + geoBending1 + geoBending1Rot;
            res.Add(p4);

            // The second bend centre lies 1.5·ds below its point, opposite the first, so the bar
            // bends back.
            var geoBending2 = new Vector2D(0, 1.5 * -ds);
            res.MiddlepointBending2 = geoBending2;

            var geo2 = new Vector2D(a - 2.0 * ds, 0);
            var p5 = p4 + geo2;
            res.Add(p5);

            var p6 = p3 + geoBending1Rot;

            var geoRot = new Vector2D(0, 0.5 * ds);
            geoRot.Rotate(-40.0);

            // RotationPoint starts half a diameter from p3 along a -40° turned offset;
            // createContour pivots its matrix around it.
            res.RotationPoint = p3 + geoRot;

            res.RotationPoint.RotateAt(-10, p6);
            
            return res;
        }

        private List<Vector2D> createContour(BarGeometry geometry)
        {
            var geo = createMiddleLineSimple(geometry.a.Value(Linear.mm), geometry.b.Value(Linear.mm), 
                geometry.c.Value(Linear.mm), geometry.Diameter.Value(Linear.mm),
                geometry.BendingDiameter.Value(Linear.mm));

            // delta spans the anchor diameter and deltaS the bar diameter; half of each offsets an
            // edge to either side of the centre line.
            var delta = new Vector2D(0, geometry.Anchor.Diameter.Value(Linear.mm));
            var deltaS = new Vector2D(0, geometry.Diameter.Value(Linear.mm));

            var listTop = new List<Vector2D>();
            var listBottom = new List<Vector2D>();
            
            // Each bottom point is its top partner shifted down by the full thickness, so both
            // edges stay parallel along the anchored end.
            listTop.Add(geo[0] + delta / 2.0);
            listBottom.Add(listTop.Last() - delta);

            listTop.Add(listTop.Last() + new Vector2D(geometry.Anchor.EndHeight.Value(Linear.mm), 0));
            listBottom.Add(listTop.Last() - delta);

            // The taper runs Height-EndHeight forward and drops by half the diameter difference,
            // so the top edge narrows from anchor thickness to bar thickness.
            listTop.Add(listTop.Last() + new Vector2D(geometry.Anchor.Height.Value(Linear.mm) - geometry.Anchor.EndHeight.Value(Linear.mm), 
                -(geometry.Anchor.Diameter.Value(Linear.mm) - geometry.Diameter.Value(Linear.mm))/2.0));
            
            listBottom.Add(listTop.Last() - deltaS);

            listTop.Add(geo[1] + deltaS / 2.0);

            Vector2D f = geo[1] + geo.MiddlepointBending1;
            for (int i = 0; i <= 140; i += 10)
            {
                // The radius vectors start from bend centre f. With ds=10 the centre is 15 above
                // geo[1], so the top edge starts at (0,-10) with radius 10 and the bottom edge at
                // (0,-20) with radius 20. Both vectors rotate together in 10° steps up to 140°.
                var pRotDelta = new Vector2D(- geo.MiddlepointBending1.X, - geo.MiddlepointBending1.Y) + deltaS / 2.0;
                var pRotDelta2 = pRotDelta - deltaS;
                pRotDelta.Rotate(i);
                pRotDelta2.Rotate(i);

                listTop.Add(f + pRotDelta);
                listBottom.Add(f + pRotDelta2);
            }
            
            // Oberer Teil rechts
            int idxFirstTop = listTop.Count;
            // Every right-hand point is inserted at the same index, so each new one lands before
            // the earlier ones. The section therefore reads from the second bend out to geo[5],
            // and listTop[idxFirstTop] is always the last inserted point.
            int idxFirstBottom = listBottom.Count;
            listTop.Insert(idxFirstTop, geo[5] + delta / 2.0);
            listBottom.Insert(idxFirstBottom, listTop[idxFirstTop] - delta);

            listTop.Insert(idxFirstTop, listTop[idxFirstTop] - new Vector2D(geometry.Anchor.EndHeight.Value(Linear.mm), 0));
            listBottom.Insert(idxFirstBottom, listTop[idxFirstTop] - delta);

            listTop.Insert(idxFirstTop, listTop[idxFirstTop] + new Vector2D(- (geometry.Anchor.Height.Value(Linear.mm) - geometry.Anchor.EndHeight.Value(Linear.mm)), 
                -(geometry.Anchor.Diameter.Value(Linear.mm) - geometry.Diameter.Value(Linear.mm))/2.0));
            
            listBottom.Insert(idxFirstBottom, listTop[idxFirstTop] - deltaS);

            f = geo[4] + geo.MiddlepointBending2;
            for (int i = 0; i <= 140; i += 10)
            {
                // The second bend centre lies below geo[4], so here the top edge takes the outer
                // radius (2·ds) and the bottom edge the inner one (ds).
                var pRotDelta = new Vector2D(- geo.MiddlepointBending2.X, - geo.MiddlepointBending2.Y) + deltaS / 2.0;
                var pRotDelta2 = pRotDelta - deltaS;
                pRotDelta.Rotate(i);
                pRotDelta2.Rotate(i);

                listTop.Insert(idxFirstTop, f + pRotDelta);
                listBottom.Insert(idxFirstBottom, f + pRotDelta2);
            }

            // Untere Seite umdrehen
            listBottom.Reverse();

            // Collect
            var res = new List<Vector2D>();
            // The top edge followed by the reversed bottom edge forms one loop: out along the top
            // and back along the bottom.
            res.AddRange(listTop);
            res.AddRange(listBottom);

            // Template dreht um falsche Achse
            Matrix mat = new Matrix(1, 0, 0, 1, 0, 0);
            // WPF Matrix calls append, so points are shifted by -RotationPoint, rotated -40° about
            // the origin, shifted back and then forward again, and finally have x negated by the
            // mirror matrix.
            mat.Translate(- geo.RotationPoint.X, - geo.RotationPoint.Y);
            mat.Rotate(-40.0);
            mat.Translate(geo.RotationPoint.X, geo.RotationPoint.Y);
            mat.Translate(- geo.RotationPoint.X, - geo.RotationPoint.Y);
            mat *= new Matrix(-1, 0, 0, 1, 0, 0);
            
            foreach (Vector2D v in res)
            {
                mat.TransformVector2D(v);
            }
            
            return res;
        }

        private IPolygon createPolygon(BarGeometry geometry)
        {
            var res = new Polygon();
            
            var l = this.createContour(geometry);

            res.Points.AddRange(l);

            return res;
        }
    }
}
