using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace SellaVia.Math
{
    /// <summary>
    /// Plane geometry on PointD. Functions named _DEG take degrees, _RAD radians; a positive angle
    /// turns counter-clockwise. Points passed to DrivePoint and Mirror change in place.
    /// </summary>
    public static partial class Geo
    {
        private const double Eps = 1e-9;

        private static Vector2D V(PointD p) => new Vector2D(p);

        private static PointD P(Vector2D v) => v == null ? null : new PointD(v.X, v.Y);

        public static double Distance(PointD a, PointD b) => Distance(a.X, a.Y, b.X, b.Y);

        public static double Distance(double x1, double y1, double x2, double y2) => System.Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1));

        public static PointD MidPoint(PointD a, PointD b) => new PointD((a.X + b.X) / 2, (a.Y + b.Y) / 2);

        /// <summary>Shifts p in place by dx, dy.</summary>
        public static void Move(PointD p, double dx, double dy)
        {
            p.X += dx;
            p.Y += dy;
        }

        public static void DrivePoint_DEG(PointD p, PointD center, double angle) => DrivePoint_RAD(p, center, angle * System.Math.PI / 180.0);

        /// <summary>Turns p about center by angle (radians), counter-clockwise when positive.</summary>
        public static void DrivePoint_RAD(PointD p, PointD center, double angle)
        {
            double c = System.Math.Cos(angle), s = System.Math.Sin(angle);
            double dx = p.X - center.X, dy = p.Y - center.Y;
            p.X = center.X + dx * c - dy * s;
            p.Y = center.Y + dx * s + dy * c;
        }

        /// <summary>Mirrors p at the line through basePoint whose direction is angle degrees.</summary>
        public static void Mirror(PointD p, PointD basePoint, double angle)
        {
            double r = 2 * angle * System.Math.PI / 180.0;
            double c = System.Math.Cos(r), s = System.Math.Sin(r);
            double dx = p.X - basePoint.X, dy = p.Y - basePoint.Y;
            p.X = basePoint.X + dx * c + dy * s;
            p.Y = basePoint.Y + dx * s - dy * c;
        }

        /// <summary>Angle at vertex between the rays to a and to b, 0 to 180 degrees.</summary>
        public static double AngleBetweenThreePoints_DEG(PointD vertex, PointD a, PointD b) =>
            VectorGeo.GetAngleBetweenTwoVectors(V(a) - V(vertex), V(b) - V(vertex));

        /// <summary>Angle between the directions of two lines, 0 to 180 degrees.</summary>
        public static double AngleBetweenTwoLines_DEG(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4) =>
            VectorGeo.GetAngleBetweenTwoVectors(new Vector2D(x2 - x1, y2 - y1), new Vector2D(x4 - x3, y4 - y3));

        public static PointD CutLines(PointD a1, PointD a2, PointD b1, PointD b2) => CutLines(a1, a2, b1, b2, false, false);

        /// <summary>Intersection of the lines a1-a2 and b1-b2 (a flag limits that line to its segment), or null.</summary>
        public static PointD CutLines(PointD a1, PointD a2, PointD b1, PointD b2, bool onSection1, bool onSection2) =>
            P(VectorGeo.IntersectionLineLine(V(a1), V(a2), V(b1), V(b2), onSection1, onSection2));

        public static PointD CutLines(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4) =>
            CutLines(new PointD(x1, y1), new PointD(x2, y2), new PointD(x3, y3), new PointD(x4, y4));

        /// <summary>True when the two lines intersect; the intersection goes to cutX, cutY.</summary>
        public static bool IsCutLines_Vector(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4, ref double cutX, ref double cutY)
        {
            PointD p = CutLines(x1, y1, x2, y2, x3, y3, x4, y4);
            if (p == null)
                return false;
            cutX = p.X;
            cutY = p.Y;
            return true;
        }

        /// <summary>Distance of p from the line through a and b; its foot point goes to foot.</summary>
        public static double Get_MinL_PointLine(PointD a, PointD b, PointD p, ref PointD foot)
        {
            foot = P(VectorGeo.GetPlumbPointOnLine(V(a), V(b), V(p)));
            return Distance(p, foot);
        }

        public static double MinDistancePointfromLine(PointD p, PointD a, PointD b) => Distance(p, P(VectorGeo.GetPlumbPointOnLine(V(a), V(b), V(p))));

        /// <summary>Foot of the perpendicular from p on the segment a-b, or null when it falls outside.</summary>
        public static PointD GetPlumbPointOnSection(PointD a, PointD b, PointD p) => P(VectorGeo.GetPlumbPointOnSection(V(a), V(b), V(p)));

        public static double Interpolation(double x1, double y1, double x2, double y2, double x) => MathPlus.Interpolation(x1, y1, x2, y2, x);

        public static void TangentToCircle(PointD p, PointD center, double radius, out PointD p1, out PointD p2)
        {
            VectorGeo.TangentToCircle(V(p), V(center), radius, out Vector2D v1, out Vector2D v2);
            p1 = P(v1);
            p2 = P(v2);
        }

        /// <summary>As above, each tangent point moved on by extension along its tangent.</summary>
        public static void TangentToCircle(PointD p, PointD center, double radius, double extension, out PointD p1, out PointD p2)
        {
            TangentToCircle(p, center, radius, out p1, out p2);
            Extend(p, p1, extension);
            Extend(p, p2, extension);
        }

        public static void TangentToRectangle(PointD p, double x, double y, double width, double height, out PointD p1, out PointD p2)
        {
            VectorGeo.TangentToRectangle(V(p), x, y, width, height, out Vector2D v1, out Vector2D v2);
            p1 = P(v1);
            p2 = P(v2);
        }

        public static void TangentToRectangle(PointD p, double x, double y, double width, double height, double extension, out PointD p1, out PointD p2)
        {
            TangentToRectangle(p, x, y, width, height, out p1, out p2);
            Extend(p, p1, extension);
            Extend(p, p2, extension);
        }

        private static void Extend(PointD from, PointD p, double extension)
        {
            if (p == null) return;
            Vector2D d = new UnitVector2D(V(p) - V(from)) * extension;
            p.X += d.X;
            p.Y += d.Y;
        }

        /// <summary>Four corners of the band around segment a-b, left widths to the left and right widths to the right.</summary>
        public static List<PointD> GetPointsLineAround(PointD a, PointD b, double left, double right)
        {
            Vector2D n = (V(b) - V(a)).Normal;
            return new List<PointD> { P(V(a) + n * right), P(V(b) + n * right), P(V(b) - n * left), P(V(a) - n * left) };
        }
    }
}
