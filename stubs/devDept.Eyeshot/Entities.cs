// Stand-in for devDept Eyeshot (devDept.Eyeshot.Entities): curves, regions, meshes, solids and block references; shapes are not computed, so meshes and solids stay empty and moving them does nothing.
using System.Collections.Generic;
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
    public enum textureMappingType
    {
        Cubic
    }

    public enum sweepMethodType
    {
        RotationMinimizingFrames
    }

    public abstract class Entity
    {
        public bool Selected { get; set; }

        public object EntityData { get; set; }

        public virtual void Dispose()
        {
        }
    }

    public interface ICurve
    {
    }

    public class Line : Entity, ICurve
    {
        public Line(Point3D start, Point3D end)
        {
        }
    }

    public class Arc : Entity, ICurve
    {
        public Arc(Point3D center, Point3D start, Point3D end)
        {
        }
    }

    public class Circle : Entity, ICurve
    {
        public Circle(Plane plane, double radius)
        {
        }

        public Circle(Plane plane, Point3D center, double radius)
        {
        }
    }

    public class CompositeCurve : Entity, ICurve
    {
        public CompositeCurve(params ICurve[] curves)
        {
        }
    }

    public class LinearPath : Entity, ICurve
    {
        public LinearPath(IList<Point3D> points)
        {
        }
    }

    public class Region : Entity
    {
        public Region(ICurve contour)
        {
        }

        public Region(ICurve contour, Plane plane, bool simplify)
        {
        }

        public Region(ICurve[] contours, Plane plane)
        {
        }

        public Region(ICurve[] contours, Plane plane, bool simplify)
        {
        }

        public Mesh ExtrudeAsMesh(double amount, double tolerance, Mesh.natureType meshNature)
        {
            return new Mesh();
        }

        public Solid ExtrudeAsSolid(double dx, double dy, double dz, double tolerance)
        {
            return new Solid();
        }

        public Mesh SweepAsMesh(ICurve rail, double tolerance, sweepMethodType sweepMethod, Mesh.natureType meshNature)
        {
            return new Mesh();
        }
    }

    public class Mesh : Entity
    {
        public enum natureType
        {
            Plain,
            Smooth,
            RichPlain,
            RichSmooth,
            ColorPlain
        }

        public static Mesh CreateCylinder(double radius, double height, int slices, natureType meshNature)
        {
            return new Mesh();
        }

        public static Mesh CreateCone(double bottomRadius, double topRadius, double height, int slices, natureType meshNature)
        {
            return new Mesh();
        }

        /// <summary>
        /// ApplyMaterial does nothing here; Eyeshot assigns the named material and computes texture
        /// coordinates from the mapping type and scales.
        /// </summary>
        public void ApplyMaterial(string materialName, textureMappingType mappingType = textureMappingType.Cubic, double uScale = 1, double vScale = 1)
        {
        }

        public void Translate(double dx, double dy, double dz)
        {
        }

        public void Rotate(double angle, Vector3D axis)
        {
        }

        public void Rotate(double angle, Vector3D axis, Point3D center)
        {
        }

        public void TransformBy(Transformation transformation)
        {
        }

        public Solid ConvertToSolid()
        {
            return new Solid();
        }
    }

    public class Solid : Entity
    {
        /// <summary>The stand-in computes no boolean result: it returns null, as the library does when the operation fails.</summary>
        public static Solid[] Difference(Solid a, Solid b)
        {
            return null;
        }

        public Mesh ConvertToMesh(bool smooth)
        {
            return new Mesh();
        }
    }

    public class BlockReference : Entity
    {
        public BlockReference(Transformation transformation, string blockName)
        {
        }
    }

    public class Dimension : Entity
    {
        public string TextOverride { get; set; }

        public double Distance { get; set; }
    }
}
