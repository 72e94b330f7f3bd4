// Stand-in for devDept Eyeshot (devDept.Geometry): points, vectors, planes and affine transformations, with real arithmetic.
using System;
using System.Collections.Generic;

namespace devDept.Geometry
{
    public class Point3D
    {
        public Point3D(double x, double y) : this(x, y, 0)
        {
        }

        public Point3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public double Z { get; set; }

        public static Point3D operator -(Point3D a, Point3D b)
        {
            return new Point3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }

        /// <summary>Moves this point by the transformation.</summary>
        public void TransformBy(Transformation transformation)
        {
            double[,] m = transformation.Matrix;
            double x = m[0, 0] * X + m[0, 1] * Y + m[0, 2] * Z + m[0, 3];
            double y = m[1, 0] * X + m[1, 1] * Y + m[1, 2] * Z + m[1, 3];
            double z = m[2, 0] * X + m[2, 1] * Y + m[2, 2] * Z + m[2, 3];
            X = x;
            Y = y;
            Z = z;
        }

        public override bool Equals(object obj)
        {
            return obj is Point3D p && p.GetType() == GetType() && p.X == X && p.Y == Y && p.Z == Z;
        }

        public override int GetHashCode()
        {
            return X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        }
    }

    public class Vector3D : Point3D
    {
        public Vector3D(double x, double y, double z) : base(x, y, z)
        {
        }

        /// <summary>Angle in radians between the vector and the XY plane, negative below it.</summary>
        public double AngleFromXY => Math.Atan2(Z, Math.Sqrt(X * X + Y * Y));
    }

    /// <summary>
    /// These planes carry no origin or axes, so XY, YZ and XZ differ only as objects; Eyeshot's
    /// Plane holds both and has public constructors.
    /// </summary>
    public class Plane
    {
        private Plane()
        {
        }

        public static Plane XY { get; } = new Plane();

        public static Plane YZ { get; } = new Plane();

        public static Plane XZ { get; } = new Plane();
    }

    /// <summary>An affine 4x4 transformation; a * b applies b first, then a.</summary>
    public class Transformation
    {
        internal Transformation(double[,] matrix)
        {
            Matrix = matrix;
        }

        internal double[,] Matrix { get; }

        internal static double[,] Identity()
        {
            var m = new double[4, 4];
            for (int i = 0; i < 4; i++)
                m[i, i] = 1;
            return m;
        }

        public static Transformation operator *(Transformation a, Transformation b)
        {
            var m = new double[4, 4];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    for (int k = 0; k < 4; k++)
                        m[i, j] += a.Matrix[i, k] * b.Matrix[k, j];
            return new Transformation(m);
        }
    }

    public class Translation : Transformation
    {
        public Translation(double dx, double dy, double dz) : base(Identity())
        {
            Matrix[0, 3] = dx;
            Matrix[1, 3] = dy;
            Matrix[2, 3] = dz;
        }
    }

    /// <summary>Rotation by an angle in radians about an axis through the origin or through a centre point.</summary>
    public class Rotation : Transformation
    {
        public Rotation(double angle, Vector3D axis) : this(angle, axis, new Point3D(0, 0, 0))
        {
        }

        public Rotation(double angle, Vector3D axis, Point3D center) : base(Identity())
        {
            double length = Math.Sqrt(axis.X * axis.X + axis.Y * axis.Y + axis.Z * axis.Z);
            double x = axis.X / length, y = axis.Y / length, z = axis.Z / length;
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            double[,] r =
            {
                { t * x * x + c, t * x * y - s * z, t * x * z + s * y },
                { t * x * y + s * z, t * y * y + c, t * y * z - s * x },
                { t * x * z - s * y, t * y * z + s * x, t * z * z + c }
            };
            double[] p = { center.X, center.Y, center.Z };
            for (int i = 0; i < 3; i++)
            {
                double shift = p[i];
                for (int j = 0; j < 3; j++)
                {
                    Matrix[i, j] = r[i, j];
                    shift -= r[i, j] * p[j];
                }
                Matrix[i, 3] = shift;
            }
        }
    }

    /// <summary>Area of a closed planar polygon.</summary>
    public class AreaProperties
    {
        public AreaProperties(IList<Point3D> points)
        {
            double nx = 0, ny = 0, nz = 0;
            for (int i = 0; i < points.Count; i++)
            {
                Point3D a = points[i], b = points[(i + 1) % points.Count];
                nx += a.Y * b.Z - a.Z * b.Y;
                ny += a.Z * b.X - a.X * b.Z;
                nz += a.X * b.Y - a.Y * b.X;
            }
            Area = Math.Sqrt(nx * nx + ny * ny + nz * nz) / 2;
        }

        public double Area { get; }
    }
}
