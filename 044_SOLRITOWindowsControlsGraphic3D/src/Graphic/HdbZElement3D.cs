/*
 * Builds the meshes for one element: two bent bars, a tapered clamping plate, and a T-piece made
 * of a crosspiece and an upright. The meshes are collected in one list that callers read through
 * HdbZElementDetails. Update runs the four drawing steps in a fixed order, and the order matters:
 * the first bar method stores plan_xTc and tPiece_delta, which DrawTPiece then reads to seat the
 * crosspiece on that bar. Each step lays out a profile with 2D vector arithmetic, sweeps or
 * extrudes it into a mesh, and places it with rotations and translations built from the element's
 * lengths, angles and bar distance. Meshes are appended on every Update, and nothing here removes
 * them.
 */
using ASFrame.Windows.ViewModels;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using HdbZ.Contracts;
using HdbZ.Project;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// Holds no geometry until Update is called; only the Draw methods fill the mesh list and the
    /// two T-piece fields.
    /// </summary>
    class HdbZElement3D
    {
        /// <summary>
        /// Each Update adds nine meshes in call order: three per bar, one for the plate, then two
        /// for the T-piece.
        /// </summary>
        List<Mesh> _hdbZElementDetails = new List<Mesh>();

        /// <summary>
        /// Every length is read through this unit, so geometry is built in millimetres unless it is
        /// changed; angles are read separately in degrees.
        /// </summary>
        protected MeasurementUnit<Linear> m_linearUnit = Linear.mm;

        double _offsetZ;

        public HdbZElement3D()
        {

        }

        /// <summary>
        /// Returns the field itself rather than a copy, so callers see meshes added by later Update
        /// calls.
        /// </summary>
        public List<Mesh> HdbZElementDetails { get { return _hdbZElementDetails; } }
        /// <summary>
        /// Vector from the transformed bend start F to plan_xTc; DrawTPiece uses its slope to size
        /// the crosspiece lift m.
        /// </summary>
        Vector3D tPiece_delta;
        /// <summary>
        /// Point on the first bar's first leg whose X equals construction point T's X; DrawTPiece
        /// places the crosspiece from it.
        /// </summary>
        Point3D plan_xTc;

        /// <summary>
        /// DrawTPiece must stay after DrawBendingBarCurve; if it ran first, it would read default
        /// values or those left by the previous Update.
        /// </summary>
        public void Update(IHDBZPosition hdbZPosition,double offsetZ)
        {
            _offsetZ = offsetZ;
            DrawBendingBarCurve(hdbZPosition);
            DrawBendingBarCurve2(hdbZPosition);
            DrawClampingPlate(hdbZPosition);
            DrawTPiece(hdbZPosition);
        }
        /// <summary>
        /// Draws a closed 17-curve outline and extrudes it by Height. The bottom half goes from the
        /// origin down to -C/2, along the taper to a rounded corner, drops by a1, runs E along X,
        /// rises by b1, rounds a second corner and reaches (D+E+H, -Q/2). The top half mirrors it,
        /// with f used where the bottom uses d.
        /// </summary>
        void DrawClampingPlate(IHDBZPosition hdbZPosition)
        {
            var clampingPlate = hdbZPosition.Element.ClampingPlate as ClampingPlate;
            double C = clampingPlate.e.Value(m_linearUnit);
            double Q = clampingPlate.h.Value(m_linearUnit);
            double D = clampingPlate.a.Value(m_linearUnit);
            double E = clampingPlate.b.Value(m_linearUnit);
            double H = clampingPlate.c.Value(m_linearUnit);
            // Taper angle in radians from g - d over the full length a + b + c; for example, g =
            // 30, d = 10 and a + b + c = 200 give atan(0.1), about 0.0997 rad or 5.7°.
            double angle = Math.Atan((clampingPlate.g.Value(m_linearUnit) - clampingPlate.d.Value(m_linearUnit)) / (clampingPlate.a.Value(m_linearUnit) + clampingPlate.b.Value(m_linearUnit) + clampingPlate.c.Value(m_linearUnit)));
            // a1 and b1 are the step heights beside the two rounded corners, each corrected for
            // the taper by a Tan(angle) term and by Radius(1 - Cos(angle)).
            double a1 = clampingPlate.d.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit) + (clampingPlate.a.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit)) * Math.Tan(angle) - (clampingPlate.Radius.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit) * Math.Cos(angle));
            double b1 = clampingPlate.g.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit) - (clampingPlate.c.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit)) * Math.Tan(angle) - (clampingPlate.Radius.Value(m_linearUnit) - clampingPlate.Radius.Value(m_linearUnit) * Math.Cos(angle));

            Vector2D start = new Vector2D(0, 0);

            Vector2D pt1 = start + new Vector2D( 0,- C / 2);
            Vector2D arc_center = start + new Vector2D(D - clampingPlate.Radius.Value(m_linearUnit), - (C / 2 + clampingPlate.d.Value(m_linearUnit) - a1));
            Vector2D offset = new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            // Vector2D.Rotate is given degrees here, so the radian taper is converted; the
            // Radius-long offset from arc_center gives the tangent point pt2 where the tapered
            // edge meets the arc.
            offset.Rotate((90 + angle * 180 / Math.PI));
            Vector2D pt2 = arc_center + offset;
            offset = new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            Vector2D over_center = arc_center + offset;
            offset = new Vector2D(a1, 0);
            // Turning (a1, 0) by -90° gives a straight drop of a1 below over_center, the arc's
            // end.
            offset.Rotate(-90);
            Vector2D pt3 = over_center + offset;
            Vector2D pt4 = pt3 + new Vector2D(E, 0);

            offset = new Vector2D(b1, 0);
            offset.Rotate(90);
            Vector2D pt5 = pt4 + offset;

            // pt6 is the centre of the second rounded corner, one Radius right of pt5; pt7 is that
            // arc's other end.
            Vector2D pt6 = pt5 + new Vector2D(clampingPlate.Radius.Value(m_linearUnit),0);

            offset = new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            offset.Rotate(90+angle * 180 / Math.PI);
            Vector2D pt7 = pt6 + offset;

            Vector2D pt8 = start + new Vector2D(D + E + H, 0) + new Vector2D(0, -Q / 2);

            Vector2D pt18 = start + new Vector2D(0, C / 2);

            // The top half uses the same steps with rotation signs flipped and f in place of d for
            // the corner height.
            Vector2D pt9 = start + new Vector2D(D - clampingPlate.Radius.Value(m_linearUnit), C/2 + clampingPlate.f.Value(m_linearUnit) - a1 );

            offset = new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            offset.Rotate(-(90 + angle * 180 / Math.PI));
            Vector2D pt10 = pt9 + offset;
            Vector2D pt11 = pt9 + new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            offset = new Vector2D(a1, 0);
            offset.Rotate(90);
            Vector2D pt12 = pt11 + offset;
            Vector2D pt13 = pt12 + new Vector2D(E,0);

            offset = new Vector2D(b1, 0);
            offset.Rotate(-90);
            Vector2D pt14 = pt13 + offset;

            Vector2D pt15 = pt14 + new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            offset = new Vector2D(clampingPlate.Radius.Value(m_linearUnit), 0);
            offset.Rotate(-(90+angle*180/Math.PI));
            Vector2D pt16 = pt15 + offset;

            Vector2D pt17 = start + new Vector2D(D + E + H, 0) + new Vector2D(0, Q / 2);


            Line curve1 = new Line(new Point3D(start.X, start.Y), new Point3D(pt1.X, pt1.Y));
            Line curve2 = new Line(new Point3D(pt1.X, pt1.Y), new Point3D(pt2.X, pt2.Y));
            Arc curve3 = new Arc(new Point3D(arc_center.X, arc_center.Y, 0), new Point3D(pt2.X, pt2.Y, 0), new Point3D(over_center.X, over_center.Y, 0));
            Line curve4 = new Line(new Point3D(over_center.X, over_center.Y), new Point3D(pt3.X, pt3.Y));
            Line curve5 = new Line(new Point3D(pt3.X, pt3.Y), new Point3D(pt4.X, pt4.Y));
            Line curve6 = new Line(new Point3D(pt4.X, pt4.Y), new Point3D(pt5.X, pt5.Y));
            Arc curve7 = new Arc(new Point3D(pt6.X, pt6.Y, 0), new Point3D(pt5.X, pt5.Y, 0), new Point3D(pt7.X, pt7.Y, 0));
            Line curve8 = new Line(new Point3D(pt7.X, pt7.Y), new Point3D(pt8.X, pt8.Y));
            Line curve9 = new Line(new Point3D(pt8.X, pt8.Y), new Point3D(pt17.X, pt17.Y));
            Line curve10 = new Line(new Point3D(pt17.X, pt17.Y), new Point3D(pt16.X, pt16.Y));
            Arc curve11 = new Arc(new Point3D(pt15.X, pt15.Y, 0), new Point3D(pt16.X, pt16.Y, 0), new Point3D(pt14.X, pt14.Y, 0));
            Line curve12 = new Line(new Point3D(pt14.X, pt14.Y), new Point3D(pt13.X, pt13.Y));
            Line curve13 = new Line(new Point3D(pt13.X, pt13.Y), new Point3D(pt12.X, pt12.Y));
            Line curve14 = new Line(new Point3D(pt12.X, pt12.Y), new Point3D(pt11.X, pt11.Y));
            Arc curve15 = new Arc(new Point3D(pt9.X, pt9.Y, 0), new Point3D(pt11.X, pt11.Y, 0), new Point3D(pt10.X, pt10.Y, 0));
            Line curve16 = new Line(new Point3D(pt10.X, pt10.Y), new Point3D(pt18.X, pt18.Y));
            Line curve17 = new Line(new Point3D(pt18.X, pt18.Y), new Point3D(start.X, start.Y));

            // The curves must join end to end in this order to close the loop; the region lies in
            // the XY plane.
            Region region = new Region(new CompositeCurve(curve1, curve2, curve3, curve4, curve5, curve6, curve7, curve8, curve9, curve10, curve11, curve12, curve13, curve14, curve15, curve16, curve17), Plane.XY, false);
            Mesh mesh = region.ExtrudeAsMesh(clampingPlate.Height.Value(m_linearUnit), 1, Mesh.natureType.ColorPlain);
            // A half-turn about Y through the origin sends X to -X and the extrusion toward -Z.
            mesh.Rotate(Math.PI, new Vector3D(0, 1, 0), new Point3D(start.X,start.Y,0));

            // Since D is a, the origin edge lands at X = a - OffsetX and the far edge at -(b + c)
            // - OffsetX; OffsetY moves the plate down along Z.
            mesh.Translate(clampingPlate.a.Value(m_linearUnit) - clampingPlate.OffsetX.Value(m_linearUnit), 
                0, 
                -clampingPlate.OffsetY.Value(m_linearUnit));
            mesh.ApplyMaterial("anchor");

            _hdbZElementDetails.Add(mesh);
        }

        /// <summary>
        /// Builds one bent bar and two end cylinders and moves the bar BarDistance/2 toward -Y. It
        /// then records where the T-piece crosses the bar's first leg.
        /// </summary>
        void DrawBendingBarCurve(IHDBZPosition hdbZPosition)
        {
            var bar = hdbZPosition.Element.Bar as BarGeometry;

            double A = bar.a.Value(m_linearUnit);
            double B = bar.b.Value(m_linearUnit);
            double C = bar.c.Value(m_linearUnit);
            double D = bar.Diameter.Value(m_linearUnit);
            double bendingDiameter = bar.BendingDiameter.Value(m_linearUnit);

            // Path layout: the first leg runs C - 2D along X from E to F, and the last leg runs A
            // - 2D along X from L to O. Between them, the middle leg has length B - 4D. Both bends
            // have radius 1.5D, centred on G and N; with D = 12 and C = 200, F = (176, 0) and G =
            // (176, 18).
            Vector2D E = new Vector2D();
            Vector2D F = E + new Vector2D(C - 2 * D, 0);
            Vector2D G = E + new Vector2D(C - 2 * D, 1.5 * D);
            Vector2D M = new Vector2D(F);
            // M is F turned 40° about the first bend centre G; it later becomes the pivot for the
            // element's X and Z angle rotations.
            M.RotateAt(40,G);

            Vector2D I = new Vector2D(0, 1.5 * D);
            Vector2D J = new Vector2D(I);
            J.Rotate(-40);
            Vector2D H = F + I + J;

            I = new Vector2D(-(B-4*D),0);
            I.Rotate(-40);
            Vector2D K = H + I;

            I = new Vector2D( 0, 1.5 * D);
            J = new Vector2D(I);
            J.Rotate(-40);
            Vector2D L = K + I + J;


            // N is the second bend centre, 1.5D from both K and L.
            Vector2D N = K + J;

            I = new Vector2D( A - 2 * D, 0);
            Vector2D O = L + I;

            I = new Vector2D( 0, 1.5 * D);
            I.Rotate(-40);
            Vector2D P = K + I;

            I = new Vector2D(0, 0.5 * D);
            I.Rotate(-40);
            Vector2D P2 = K + I;
            // P is built the same way as N, so P2, a point 0.5D from K, is turned -10° about the
            // second bend centre.
            P2.RotateAt(-10, P);

            Line line1 = new Line(new Point3D(E.X, E.Y), new Point3D(F.X, F.Y));
            Arc arc1 = new Arc(new Point3D(G.X, G.Y, 0), new Point3D(F.X, F.Y, 0), new Point3D(H.X, H.Y, 0));
            Line line2 = new Line(new Point3D(H.X, H.Y), new Point3D(K.X, K.Y));

            Arc arc2 = new Arc(new Point3D(N.X, N.Y, 0), new Point3D(K.X, K.Y, 0), new Point3D(L.X, L.Y, 0));
            Line line3 = new Line(new Point3D(L.X, L.Y), new Point3D(O.X, O.Y));

            CompositeCurve compositeCurve = new CompositeCurve(line1, arc1, line2, arc2, line3);

            // The circle of diameter D lies in YZ at E, square to the first leg; it is swept with
            // a 0.1 tolerance, and rotation-minimising frames keep the section from twisting
            // through the bends.
            Mesh mesh = new Region(new Circle(Plane.YZ, D / 2)).SweepAsMesh(compositeCurve, 0.1, sweepMethodType.RotationMinimizingFrames, Mesh.natureType.RichSmooth);
            mesh.ApplyMaterial("anchor");

            // End cylinders get a quarter-turn about Y; mesh2 stays at E, while mesh3 is moved to
            // O, the end of the last leg, before both take the bar's transform.
            Mesh mesh2 = Mesh.CreateCylinder(D, 2, 120, Mesh.natureType.RichSmooth);

            mesh2.ApplyMaterial("anchor");

            Mesh mesh3 = Mesh.CreateCylinder(D, 2, 120, Mesh.natureType.RichSmooth);
            mesh3.ApplyMaterial("anchor");

            Translation tr = new Translation(-P2.X, -P2.Y, 0);
            Rotation ra = new Rotation(Math.PI, new Vector3D(0, 1, 0));
            Rotation rb = new Rotation(40 * Math.PI / 180, new Vector3D(0, 0, 1));
            // The product applies right to left: P2 to the origin, a half-turn about Y, 40° about
            // Z, then a quarter-turn about X.
            Transformation transform1 = new Rotation(Math.PI / 2, new Vector3D(1, 0, 0))* rb * ra * tr;
            Point3D tpiecePoint = new Point3D(M.X, M.Y, 0);
            // The pivot M goes through the same transform, so the element angles rotate about its
            // final position.
            tpiecePoint.TransformBy(transform1);

            // Degrees are converted to radians; this bar takes the angles negated and the second
            // bar takes them positive, so AngleAxisX = 10 gives -0.1745 rad here and +0.1745 rad
            // there.
            Rotation rot1 = new Rotation(-(hdbZPosition.Element.AngleAxisX.Value(Degree.DEG) / 180) * Math.PI, new Vector3D(1, 0, 0), tpiecePoint);
            Rotation rot2 = new Rotation(-(hdbZPosition.Element.AngleAxisZ.Value(Degree.DEG) / 180) * Math.PI, new Vector3D(0, 0, 1), tpiecePoint);

            transform1 = new Translation(0, -hdbZPosition.Element.BarDistance.Value(m_linearUnit) / 2, 0) * rot2 * rot1* transform1;


            mesh.TransformBy(transform1);

            mesh2.Rotate(Math.PI / 2, new Vector3D(0, 1, 0));

            mesh2.TransformBy(transform1);

            mesh3.Rotate(Math.PI / 2, new Vector3D(0, 1, 0));
            mesh3.Translate(O.X, O.Y, 0);
            mesh3.TransformBy(transform1);

            _hdbZElementDetails.Add(mesh);
            _hdbZElementDetails.Add(mesh2);
            _hdbZElementDetails.Add(mesh3);

            Point3D cp0 = new Point3D(F.X, F.Y);
            cp0.TransformBy(transform1);

            Point3D cp1 = new Point3D(E.X, E.Y);
            cp1.TransformBy(transform1);

            // Interpolates along the transformed first leg from F to E for the point whose X is
            // T's X. Example: cp0.X = 100, cp1.X = 300 and T.X = 150 give a ratio of 0.25, so Y
            // and Z lie a quarter of the way from cp0 to cp1. Equal X at both ends divides by zero
            // and gives infinite or NaN values.
            double ratio = (hdbZPosition.Element.Bar.ConstructionPoints["T"].X - cp0.X) / (cp1.X - cp0.X);
            plan_xTc = new Point3D(hdbZPosition.Element.Bar.ConstructionPoints["T"].X, cp0.Y + ratio * (cp1.Y - cp0.Y), cp0.Z + ratio * (cp1.Z - cp0.Z));
            // Subtracting points yields a Point3D here, so its parts are copied into the Vector3D
            // field.
            Point3D tpiece = plan_xTc - cp0;
            tPiece_delta = new Vector3D(tpiece.X, tpiece.Y, tpiece.Z);
        }

        /// <summary>
        /// Uses the same path, cylinders and base transform as DrawBendingBarCurve, with the X and
        /// Z angles taken positive and a +BarDistance/2 shift along Y. It leaves plan_xTc and
        /// tPiece_delta untouched, so the T-piece is placed from the first bar alone.
        /// </summary>
        void DrawBendingBarCurve2(IHDBZPosition hdbZPosition)
        {
            var bar = hdbZPosition.Element.Bar as BarGeometry;

            double A = bar.a.Value(m_linearUnit);
            double B = bar.b.Value(m_linearUnit);
            double C = bar.c.Value(m_linearUnit);
            double D = bar.Diameter.Value(m_linearUnit);
            double bendingDiameter = bar.BendingDiameter.Value(m_linearUnit);

            Vector2D E = new Vector2D();
            Vector2D F = E + new Vector2D(C - 2 * D, 0);
            Vector2D G = E + new Vector2D(C - 2 * D, 1.5 * D);
            Vector2D M = new Vector2D(F);
            M.RotateAt(40, G);

            Vector2D I = new Vector2D(0, 1.5 * D);
            Vector2D J = new Vector2D(I);
            J.Rotate(-40);
            Vector2D H = F + I + J;

            I = new Vector2D(-(B - 4 * D), 0);
            I.Rotate(-40);
            Vector2D K = H + I;

            I = new Vector2D(0, 1.5 * D);
            J = new Vector2D(I);
            J.Rotate(-40);
            Vector2D L = K + I + J;


            Vector2D N = K + J;

            I = new Vector2D(A - 2 * D, 0);
            Vector2D O = L + I;

            I = new Vector2D(0, 1.5 * D);
            I.Rotate(-40);
            Vector2D P = K + I;

            I = new Vector2D(0, 0.5 * D);
            I.Rotate(-40);
            Vector2D P2 = K + I;
            P2.RotateAt(-10, P);

            Line line1 = new Line(new Point3D(E.X, E.Y), new Point3D(F.X, F.Y));
            Arc arc1 = new Arc(new Point3D(G.X, G.Y, 0), new Point3D(F.X, F.Y, 0), new Point3D(H.X, H.Y, 0));
            Line line2 = new Line(new Point3D(H.X, H.Y), new Point3D(K.X, K.Y));

            Arc arc2 = new Arc(new Point3D(N.X, N.Y, 0), new Point3D(K.X, K.Y, 0), new Point3D(L.X, L.Y, 0));
            Line line3 = new Line(new Point3D(L.X, L.Y), new Point3D(O.X, O.Y));

            CompositeCurve compositeCurve = new CompositeCurve(line1, arc1, line2, arc2, line3);

            Mesh mesh = new Region(new Circle(Plane.YZ, D / 2)).SweepAsMesh(compositeCurve, 0.1, sweepMethodType.RotationMinimizingFrames, Mesh.natureType.RichSmooth);
            mesh.ApplyMaterial("anchor");

            Mesh mesh2 = Mesh.CreateCylinder(D, 2, 120, Mesh.natureType.RichSmooth);

            mesh2.ApplyMaterial("anchor");

            Mesh mesh3 = Mesh.CreateCylinder(D, 2, 120, Mesh.natureType.RichSmooth);
            mesh3.ApplyMaterial("anchor");

            Translation tr = new Translation(-P2.X, -P2.Y, 0);
            Rotation ra = new Rotation(Math.PI, new Vector3D(0, 1, 0));
            Rotation rb = new Rotation(40 * Math.PI / 180, new Vector3D(0, 0, 1));
            Transformation transform1 = new Rotation(Math.PI / 2, new Vector3D(1, 0, 0)) * rb * ra * tr;
            Point3D tpiecePoint = new Point3D(M.X, M.Y, 0);
            tpiecePoint.TransformBy(transform1);

            Rotation rot1 = new Rotation((hdbZPosition.Element.AngleAxisX.Value(Degree.DEG) / 180) * Math.PI, new Vector3D(1, 0, 0), tpiecePoint);
            Rotation rot2 = new Rotation((hdbZPosition.Element.AngleAxisZ.Value(Degree.DEG) / 180) * Math.PI, new Vector3D(0, 0, 1), tpiecePoint);

            transform1 = new Translation(0, hdbZPosition.Element.BarDistance.Value(m_linearUnit) / 2, 0) * rot2 * rot1 * transform1;
            mesh.TransformBy(transform1);

            mesh2.Rotate(Math.PI / 2, new Vector3D(0, 1, 0));
            mesh2.TransformBy(transform1);

            mesh3.Rotate(Math.PI / 2, new Vector3D(0, 1, 0));
            mesh3.Translate(O.X, O.Y, 0);
            mesh3.TransformBy(transform1);
            

            _hdbZElementDetails.Add(mesh);
            _hdbZElementDetails.Add(mesh2);
            _hdbZElementDetails.Add(mesh3);
        }

        /// <summary>
        /// Adds a crosspiece along Y that rests on the first bar at plan_xTc, and an upright at
        /// construction point T whose length reaches the crosspiece.
        /// </summary>
        void DrawTPiece(IHDBZPosition hdbZPosition)
        {
            var tpiece = hdbZPosition.Element.Tpiece as Tpiece;
            var bar = hdbZPosition.Element.Bar as BarGeometry;

            // Lift between the bar and crosspiece axes: half the sum of both diameters, divided by
            // the cosine of tPiece_delta's angle from XY. Diameters 12 and 16 give 14 at zero
            // slope and 28 at 60°.
            var m = (bar.Diameter.Value(m_linearUnit) + tpiece.Diameter.Value(m_linearUnit)) /( 2 * Math.Cos(tPiece_delta.AngleFromXY));
            

            Vector2D G = new Vector2D();
            // Covers |plan_xTc.Y| each side plus one bar diameter, but is never shorter than the
            // T-piece Width; Y = 40, diameter 12 and Width 80 give 92. This bar diameter is read
            // in millimetres, not through m_linearUnit.
            double width = Math.Max(Math.Abs(plan_xTc.Y) * 2 + bar.Diameter.Value(Linear.mm), tpiece.Width.Value(m_linearUnit));
            
            Vector2D H = G + new Vector2D(width, 0);

            Line line = new Line(new Point3D(G.X, G.Y), new Point3D(H.X, H.Y));

            Mesh mesh2 = new Region(new Circle(Plane.YZ, tpiece.Diameter.Value(m_linearUnit) / 2)).SweepAsMesh(line, 0.1, sweepMethodType.RotationMinimizingFrames, Mesh.natureType.RichSmooth);
            mesh2.ApplyMaterial("anchor");

            // A quarter-turn about Z lays the swept line along Y; it is then centred on Y = 0 at X
            // = T.X, with T's Y coordinate used as the height Z.
            Translation tr2 = new Translation(bar.ConstructionPoints["T"].X, -width / 2, bar.ConstructionPoints["T"].Y);
            Rotation ra2 = new Rotation(Math.PI / 2, new Vector3D(0, 0, 1));
            Transformation transform2 = tr2 * ra2;
            Point3D t1 = new Point3D(G.X, G.Y);
            t1.TransformBy(transform2);

            // t2.X is zero, because plan_xTc.X was set to T.X, so the added translation only
            // raises the crosspiece, putting its axis at plan_xTc.Z + m.
            Point3D t2 = plan_xTc - t1;
            
            Translation tr3 = new Translation(t2.X, 0, t2.Z + m);

            transform2 = transform2 * tr3;
            mesh2.TransformBy(transform2);

            _hdbZElementDetails.Add(mesh2);            



            G = new Vector2D();
            // The upright is Height plus the same lift t2.Z + m, so it lengthens as the crosspiece
            // sits higher above T.
            H = G + new Vector2D(tpiece.Height.Value(m_linearUnit) + (t2.Z + m), 0);

            line = new Line(new Point3D(G.X, G.Y), new Point3D(H.X, H.Y));

            Mesh mesh3 = new Region(new Circle(Plane.YZ, tpiece.Diameter.Value(m_linearUnit) / 2)).SweepAsMesh(line, 0.1, sweepMethodType.RotationMinimizingFrames, Mesh.natureType.RichSmooth);
            mesh3.ApplyMaterial("anchor");

            Translation tr5 = new Translation(bar.ConstructionPoints["T"].X, 0, bar.ConstructionPoints["T"].Y);
            Rotation ra5 = new Rotation(Math.PI / 2, new Vector3D(1, 0, 0));
            Rotation rb5 = new Rotation(-Math.PI / 2, new Vector3D(0, 0, 1));

            // Applied right to left: -90° about Z and then 90° about X turn the X-aligned line
            // onto the Z axis, and it is then moved to start at (T.X, 0, T.Y).
            transform2 = tr5 * ra5 * rb5;
            mesh3.TransformBy(transform2);
            _hdbZElementDetails.Add(mesh3);
        }

        
    }
}
