using System.Collections.Generic;
using System.Linq;

namespace SellaVia.Math
{
    /// <summary>
    /// Plane geometry on Vector2D. Angles in degrees. Arcs run counter-clockwise from their start
    /// to their end point about their centre. "Right of a line" means right of its direction
    /// from the first point to the second. A trim "Left" cuts away what lies left of the line
    /// and returns the rest as start/end pairs.
    /// </summary>
    public static class VectorGeo
    {
        private const double Eps = 1e-9;

        public static double Distance(Vector2D a, Vector2D b) => (b - a).Length;

        private static double Cross(Vector2D a, Vector2D b) => a.X * b.Y - a.Y * b.X;

        private static double Dot(Vector2D a, Vector2D b) => a.X * b.X + a.Y * b.Y;

        /// <summary>True when p lies strictly right of the line from a through b.</summary>
        public static bool IsPointOnRightSide(Vector2D a, Vector2D b, Vector2D p) => Cross(b - a, p - a) < 0;

        /// <summary>Angle between the two directions, 0 to 180 degrees.</summary>
        public static double GetAngleBetweenTwoVectors(Vector2D v1, Vector2D v2)
        {
            double c = Dot(v1, v2) / (v1.Length * v2.Length);
            return System.Math.Acos(System.Math.Max(-1.0, System.Math.Min(1.0, c))) * 180.0 / System.Math.PI;
        }

        /// <summary>Unit vector halving the angle between v1 and v2.</summary>
        public static Vector2D BisectorsOfAnAngle(Vector2D v1, Vector2D v2)
        {
            Vector2D s = new UnitVector2D(v1) + new UnitVector2D(v2);
            if (s.Length < Eps)
                return new Vector2D(v1).Normal;
            s.Normalize();
            return s;
        }

        /// <summary>Mirrors v in place at the line through center with the given direction angle.</summary>
        public static void Mirror(Vector2D v, PointD center, double angle)
        {
            var p = new PointD(v.X, v.Y);
            Geo.Mirror(p, center, angle);
            v.X = p.X;
            v.Y = p.Y;
        }

        /// <summary>Point at the given distance from a towards b.</summary>
        public static Vector2D GetPointOnLineWithDistance(Vector2D a, Vector2D b, double distance) => a + new UnitVector2D(b - a) * distance;

        /// <summary>Foot of the perpendicular from p on the infinite line through a and b.</summary>
        public static Vector2D GetPlumbPointOnLine(Vector2D a, Vector2D b, Vector2D p)
        {
            Vector2D d = b - a;
            return a + d * (Dot(p - a, d) / Dot(d, d));
        }

        /// <summary>Foot of the perpendicular on the segment a-b, or null when it falls outside.</summary>
        public static Vector2D GetPlumbPointOnSection(Vector2D a, Vector2D b, Vector2D p)
        {
            Vector2D d = b - a;
            double t = Dot(p - a, d) / Dot(d, d);
            return t < -Eps || t > 1 + Eps ? null : a + d * t;
        }

        /// <summary>Intersection of the lines p1 + s*d1 and p2 + t*d2, or null when parallel.</summary>
        public static Vector2D GetPointOfIntersectionOfTwoLines(Vector2D p1, Vector2D d1, Vector2D p2, Vector2D d2)
        {
            double den = Cross(d1, d2);
            if (System.Math.Abs(den) < Eps * d1.Length * d2.Length)
                return null;
            return p1 + d1 * (Cross(p2 - p1, d2) / den);
        }

        /// <summary>Intersection of the lines through a1, a2 and b1, b2, or null when parallel.</summary>
        public static Vector2D IntersectionLineLine(Vector2D a1, Vector2D a2, Vector2D b1, Vector2D b2) =>
            IntersectionLineLine(a1, a2, b1, b2, false, false);

        /// <summary>As above; a flag set limits that line to its segment.</summary>
        public static Vector2D IntersectionLineLine(Vector2D a1, Vector2D a2, Vector2D b1, Vector2D b2, bool onSection1, bool onSection2)
        {
            Vector2D d1 = a2 - a1, d2 = b2 - b1;
            double den = Cross(d1, d2);
            if (System.Math.Abs(den) < Eps * d1.Length * d2.Length)
                return null;
            double s = Cross(b1 - a1, d2) / den;
            double t = Cross(b1 - a1, d1) / den;
            if (onSection1 && (s < -Eps || s > 1 + Eps)) return null;
            if (onSection2 && (t < -Eps || t > 1 + Eps)) return null;
            return a1 + d1 * s;
        }

        /// <summary>Line parameters (along d from p) where the line meets the circle, ascending.</summary>
        private static double[] LineCircle(Vector2D center, double radius, Vector2D p, Vector2D d)
        {
            Vector2D f = p - center;
            double a = Dot(d, d), b = 2 * Dot(f, d), c = Dot(f, f) - radius * radius;
            double disc = b * b - 4 * a * c;
            if (disc < -Eps * a * radius * radius)
                return new double[0];
            double q = System.Math.Sqrt(System.Math.Max(0, disc));
            return new[] { (-b - q) / (2 * a), (-b + q) / (2 * a) };
        }

        /// <summary>Both intersections of the line p + t*direction with the circle, in line order; null where there are none.</summary>
        public static void IntersectionLineCircle(Vector2D center, double radius, Vector2D p, Vector2D direction, ref Vector2D p1, ref Vector2D p2)
        {
            double[] t = LineCircle(center, radius, p, direction);
            p1 = t.Length > 0 ? p + direction * t[0] : null;
            p2 = t.Length > 0 ? p + direction * t[1] : null;
        }

        /// <summary>
        /// Intersection of the line through p1 and p2 with the arc of the circle from startAngle to
        /// endAngle (counter-clockwise); the one nearest to p1 when there are two. asLine false
        /// limits the line to its segment. Null when there is none.
        /// </summary>
        public static Vector2D IntersectionLineCircle(Vector2D center, double radius, Vector2D p1, Vector2D p2, double startAngle, double endAngle, bool asLine)
        {
            Vector2D d = p2 - p1;
            return LineCircle(center, radius, p1, d)
                .Where(t => asLine || (t >= -Eps && t <= 1 + Eps))
                .OrderBy(System.Math.Abs)
                .Select(t => p1 + d * t)
                .FirstOrDefault(v => InSweep((v - center).Angle, startAngle, endAngle));
        }

        /// <summary>Intersection of the line through p1 and p2 with the arc (centre, start, end), nearest to p1.</summary>
        public static Vector2D IntersectionLineArc(Vector2D p1, Vector2D p2, Vector2D center, Vector2D start, Vector2D end, bool onSection) =>
            IntersectionLineCircle(center, (start - center).Length, p1, p2, (start - center).Angle, (end - center).Angle, !onSection);

        /// <summary>True when angle a lies in the counter-clockwise sweep from start to end.</summary>
        private static bool InSweep(double a, double start, double end)
        {
            double sweep = Norm(end - start);
            if (sweep < Eps) sweep = 360;
            return Norm(a - start) <= sweep + 1e-7 || Norm(a - start) >= 360 - 1e-7;
        }

        private static double Norm(double a)
        {
            a %= 360;
            return a < 0 ? a + 360 : a;
        }

        /// <summary>True when the direction from center to p lies in the arc from start through mid to end.</summary>
        public static bool IsPointInArc(Vector2D center, Vector2D start, Vector2D mid, Vector2D end, Vector2D p)
        {
            double s = (start - center).Angle, m = (mid - center).Angle, e = (end - center).Angle, a = (p - center).Angle;
            return InSweep(m, s, e) ? InSweep(a, s, e) : InSweep(a, e, s);
        }

        /// <summary>
        /// True when p lies in the wedge with apex s spanned by the directions to p1E and p2E,
        /// edges included (p = s + x*(p1E - s) + y*(p2E - s) with x, y &gt;= 0).
        /// </summary>
        public static bool PointOnPlane2D(Vector2D p, Vector2D s, Vector2D p1E, Vector2D p2E)
        {
            var le = new EquationSolver2D(p1E.X - s.X, p2E.X - s.X, p.X - s.X, p1E.Y - s.Y, p2E.Y - s.Y, p.Y - s.Y);
            return le.SolutionStatus == EquationSolver2D.Status.OneSolution && le.X >= -Eps && le.Y >= -Eps;
        }

        public static bool PointOnPlane2D(PointD p, PointD s, PointD p1E, PointD p2E) =>
            PointOnPlane2D(new Vector2D(p), new Vector2D(s), new Vector2D(p1E), new Vector2D(p2E));

        /// <summary>Points where the tangents from p touch the circle; null when p is not outside it.</summary>
        public static void TangentToCircle(Vector2D p, Vector2D center, double radius, out Vector2D p1, out Vector2D p2)
        {
            p1 = p2 = null;
            Vector2D cp = p - center;
            double d = cp.Length;
            if (d <= radius)
                return;
            double beta = System.Math.Acos(radius / d) * 180.0 / System.Math.PI;
            Vector2D r = new UnitVector2D(cp) * radius;
            p1 = new Vector2D(r);
            p1.Rotate(beta);
            p1 += center;
            p2 = new Vector2D(r);
            p2.Rotate(-beta);
            p2 += center;
        }

        /// <summary>
        /// The two corners of the rectangle (x, y, width, height) that bound it as seen from p;
        /// null when p is inside the rectangle.
        /// </summary>
        public static void TangentToRectangle(Vector2D p, double x, double y, double width, double height, out Vector2D p1, out Vector2D p2)
        {
            p1 = p2 = null;
            if (p.X > x && p.X < x + width && p.Y > y && p.Y < y + height)
                return;
            var corners = new[] { new Vector2D(x, y), new Vector2D(x + width, y), new Vector2D(x + width, y + height), new Vector2D(x, y + height) };
            double best = -1;
            foreach (var a in corners)
                foreach (var b in corners)
                {
                    double angle = GetAngleBetweenTwoVectors(a - p, b - p);
                    if (a != b && angle > best + Eps)
                    {
                        best = angle;
                        p1 = a;
                        p2 = b;
                    }
                }
        }

        // ---- trimming of sections by lines and wedges ----

        /// <summary>A curve piece: point at parameter u in [0, 1].</summary>
        private delegate Vector2D Curve(double u);

        /// <summary>
        /// Splits the curve at the cut parameters and drops the pieces whose middle is removed.
        /// Returns false (pieces untouched) when nothing is removed, else true with the kept
        /// pieces as start/end pairs in curve order (null pairs where fewer remain).
        /// </summary>
        private static bool Trim(Curve curve, IEnumerable<double> cuts, System.Func<Vector2D, bool> removed, Vector2D[] pieces)
        {
            var us = new List<double> { 0.0 };
            us.AddRange(cuts.Where(u => u > Eps && u < 1 - Eps).OrderBy(u => u));
            us.Add(1.0);
            var kept = new List<double[]>();
            bool any = false;
            for (int i = 0; i < us.Count - 1; i++)
            {
                if (us[i + 1] - us[i] < Eps) continue;
                if (removed(curve((us[i] + us[i + 1]) / 2)))
                    any = true;
                else if (kept.Count > 0 && System.Math.Abs(kept[kept.Count - 1][1] - us[i]) < Eps)
                    kept[kept.Count - 1][1] = us[i + 1];
                else
                    kept.Add(new[] { us[i], us[i + 1] });
            }
            if (!any)
                return false;
            for (int i = 0; i < pieces.Length; i++)
                pieces[i] = null;
            for (int i = 0; i < kept.Count && 2 * i + 1 < pieces.Length; i++)
            {
                pieces[2 * i] = curve(kept[i][0]);
                pieces[2 * i + 1] = curve(kept[i][1]);
            }
            return true;
        }

        private static Curve Line(Vector2D s, Vector2D e) => u => s + (e - s) * u;

        private static Curve Arc(Vector2D center, Vector2D start, Vector2D end, out double sweep)
        {
            double a0 = (start - center).Angle, r = (start - center).Length;
            double sw = Norm((end - center).Angle - a0);
            if (sw < Eps) sw = 360;
            sweep = sw;
            return u =>
            {
                double a = (a0 + sw * u) * System.Math.PI / 180.0;
                return new Vector2D(center.X + r * System.Math.Cos(a), center.Y + r * System.Math.Sin(a));
            };
        }

        /// <summary>Curve parameters where a line segment s-e crosses the infinite line p + t*d.</summary>
        private static IEnumerable<double> LineCuts(Vector2D s, Vector2D e, Vector2D p, Vector2D d, bool infinite = true, double length = 0)
        {
            Vector2D de = e - s;
            double den = Cross(de, d);
            if (System.Math.Abs(den) < Eps) yield break;
            double u = Cross(p - s, d) / den;
            double t = Cross(p - s, de) / den;
            if (infinite || (t >= -Eps && t * d.Length <= length + Eps))
                yield return u;
        }

        /// <summary>Arc parameters where the arc crosses the line p + t*d (all t, or 0 &lt;= t*|d| &lt;= length).</summary>
        private static IEnumerable<double> ArcCuts(Vector2D center, Vector2D start, double sweep, Vector2D p, Vector2D d, bool infinite = true, double length = 0)
        {
            double a0 = (start - center).Angle;
            foreach (double t in LineCircle(center, (start - center).Length, p, d))
            {
                if (!infinite && (t < -Eps || t * d.Length > length + Eps)) continue;
                double u = Norm((p + d * t - center).Angle - a0) / sweep;
                if (u <= 1) yield return u;
            }
        }

        public static bool LineTrimLeft(Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            Crosses(start, end, p, direction) && Trim(Line(start, end), LineCuts(start, end, p, direction), v => Cross(direction, v - p) > 0, pieces);

        public static bool LineTrimRight(Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            Crosses(start, end, p, direction) && Trim(Line(start, end), LineCuts(start, end, p, direction), v => Cross(direction, v - p) < 0, pieces);

        /// <summary>True when the segment ends lie strictly on both sides of the line.</summary>
        private static bool Crosses(Vector2D s, Vector2D e, Vector2D p, Vector2D d)
        {
            double a = Cross(d, s - p) / d.Length, b = Cross(d, e - p) / d.Length;
            return (a > Eps && b < -Eps) || (a < -Eps && b > Eps);
        }

        /// <summary>Like LineTrimLeft, but a segment wholly left of the line is deleted (true, all pieces null).</summary>
        public static bool LineTrimLeftOrDelete(Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            Trim(Line(start, end), LineCuts(start, end, p, direction), v => Cross(direction, v - p) > Eps, pieces);

        public static bool ArcTrimLeft(Vector2D center, Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            ArcTrimSide(center, start, end, p, direction, 1, true, pieces);

        public static bool ArcTrimRight(Vector2D center, Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            ArcTrimSide(center, start, end, p, direction, -1, true, pieces);

        public static bool ArcTrimLeftOrDelete(Vector2D center, Vector2D start, Vector2D end, Vector2D p, Vector2D direction, ref Vector2D[] pieces) =>
            ArcTrimSide(center, start, end, p, direction, 1, false, pieces);

        private static bool ArcTrimSide(Vector2D center, Vector2D start, Vector2D end, Vector2D p, Vector2D direction, int side, bool splitOnly, Vector2D[] pieces)
        {
            Curve arc = Arc(center, start, end, out double sweep);
            var cuts = ArcCuts(center, start, sweep, p, direction).Where(u => u > Eps && u < 1 - Eps).ToList();
            if (splitOnly && cuts.Count == 0)
                return false;
            return Trim(arc, cuts, v => side * Cross(direction, v - p) > Eps, pieces);
        }

        /// <summary>
        /// Cuts away the part of the segment inside the region bounded by the rays p1 + t*d1 and
        /// p2 + t*d2 (0 &lt;= t*|d| &lt;= length) and the line joining their ends. Up to two pieces.
        /// </summary>
        public static bool LineTrimMidOrDelete(Vector2D start, Vector2D end, Vector2D p1, Vector2D d1, double length1, Vector2D p2, Vector2D d2, double length2, out Vector2D[] pieces)
        {
            Vector2D[] region = Region(p1, d1, length1, p2, d2, length2);
            var cuts = new List<double>();
            for (int i = 0; i < region.Length; i++)
            {
                Vector2D a = region[i], b = region[(i + 1) % region.Length];
                if ((b - a).Length > Eps)
                    cuts.AddRange(LineCuts(start, end, a, b - a, false, (b - a).Length));
            }
            pieces = new Vector2D[4];
            return Trim(Line(start, end), cuts, v => InConvex(region, v), pieces);
        }

        /// <summary>As LineTrimMidOrDelete for the arc from start to end; up to three pieces.</summary>
        public static bool ArcTrimMidOrDelete(Vector2D center, Vector2D start, Vector2D end, Vector2D p1, Vector2D d1, double length1, Vector2D p2, Vector2D d2, double length2, out Vector2D[] pieces)
        {
            Vector2D[] region = Region(p1, d1, length1, p2, d2, length2);
            Curve arc = Arc(center, start, end, out double sweep);
            var cuts = new List<double>();
            for (int i = 0; i < region.Length; i++)
            {
                Vector2D a = region[i], b = region[(i + 1) % region.Length];
                if ((b - a).Length > Eps)
                    cuts.AddRange(ArcCuts(center, start, sweep, a, b - a, false, (b - a).Length));
            }
            pieces = new Vector2D[6];
            return Trim(arc, cuts, v => InConvex(region, v), pieces);
        }

        private static Vector2D[] Region(Vector2D p1, Vector2D d1, double l1, Vector2D p2, Vector2D d2, double l2) =>
            new[] { p1, p1 + new UnitVector2D(d1) * l1, p2 + new UnitVector2D(d2) * l2, p2 };

        /// <summary>Strictly inside a convex polygon of either orientation.</summary>
        private static bool InConvex(Vector2D[] polygon, Vector2D v)
        {
            int sign = 0;
            for (int i = 0; i < polygon.Length; i++)
            {
                Vector2D a = polygon[i], b = polygon[(i + 1) % polygon.Length];
                if ((b - a).Length < Eps) continue;
                double c = Cross(b - a, v - a);
                int s = c > Eps ? 1 : c < -Eps ? -1 : 0;
                if (s == 0 || (sign != 0 && s != sign)) return false;
                sign = s;
            }
            return sign != 0;
        }
    }
}
