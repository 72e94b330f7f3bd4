using System.Collections.Generic;
using System.Drawing;

namespace SellaVia.Math
{
    /// <summary>
    /// Mutable 2D vector (also used as a point). Angles are in degrees, counter-clockwise from +X;
    /// Rotate, RotateAt, Negate, Normalize, ScaleTransform and Translate change the vector in place.
    /// </summary>
    [System.Serializable]
    public class Vector2D
    {
        public Vector2D() { }

        public Vector2D(double x, double y)
        {
            X = x;
            Y = y;
        }

        public Vector2D(Vector2D v) : this(v.X, v.Y) { }

        public Vector2D(PointD p) : this(p.X, p.Y) { }

        public Vector2D(PointF p) : this(p.X, p.Y) { }

        public double X { get; set; }

        public double Y { get; set; }

        public double Length => System.Math.Sqrt(X * X + Y * Y);

        public double Abs => Length;

        /// <summary>Direction in degrees, 0 &lt;= Angle &lt; 360.</summary>
        public double Angle
        {
            get
            {
                double a = System.Math.Atan2(Y, X) * 180.0 / System.Math.PI;
                return a < 0 ? a + 360.0 : a;
            }
        }

        /// <summary>Unit vector turned 90 degrees clockwise, i.e. pointing to the right of this one.</summary>
        public Vector2D Normal
        {
            get
            {
                double l = Length;
                return new Vector2D(Y / l, -X / l);
            }
        }

        public void Normalize()
        {
            double l = Length;
            X /= l;
            Y /= l;
        }

        public void Negate()
        {
            X = -X;
            Y = -Y;
        }

        public void ScaleTransform(double sx, double sy)
        {
            X *= sx;
            Y *= sy;
        }

        public void Translate(double dx, double dy)
        {
            X += dx;
            Y += dy;
        }

        /// <summary>Turns about the origin, counter-clockwise for a positive angle in degrees.</summary>
        public void Rotate(double angle)
        {
            double r = angle * System.Math.PI / 180.0;
            double c = System.Math.Cos(r), s = System.Math.Sin(r);
            double x = X * c - Y * s;
            Y = X * s + Y * c;
            X = x;
        }

        public void RotateAt(double angle, Vector2D center)
        {
            X -= center.X;
            Y -= center.Y;
            Rotate(angle);
            X += center.X;
            Y += center.Y;
        }

        public PointD ToPointD() => new PointD(X, Y);

        public static Vector2D operator +(Vector2D a, Vector2D b) => new Vector2D(a.X + b.X, a.Y + b.Y);

        public static Vector2D operator -(Vector2D a, Vector2D b) => new Vector2D(a.X - b.X, a.Y - b.Y);

        public static Vector2D operator -(Vector2D a) => new Vector2D(-a.X, -a.Y);

        public static Vector2D operator *(Vector2D a, double f) => new Vector2D(a.X * f, a.Y * f);

        public static Vector2D operator *(double f, Vector2D a) => new Vector2D(a.X * f, a.Y * f);

        public static Vector2D operator /(Vector2D a, double f) => new Vector2D(a.X / f, a.Y / f);
    }

    /// <summary>Vector of length 1 made from any non-zero direction.</summary>
    public class UnitVector2D : Vector2D
    {
        public UnitVector2D(double x, double y) : base(x, y)
        {
            Normalize();
        }

        public UnitVector2D(Vector2D v) : this(v.X, v.Y) { }
    }

    /// <summary>Orders by X, then by Y.</summary>
    public class Vector2DComparer : IComparer<Vector2D>
    {
        public int Compare(Vector2D a, Vector2D b)
        {
            int c = a.X.CompareTo(b.X);
            return c != 0 ? c : a.Y.CompareTo(b.Y);
        }
    }
}
