// Stand-in for Petzold.Media3D: Cylinder, a visual cylinder (or cone) from Point1 to Point2 with radii Radius1 and Radius2.
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    public class Cylinder : ModelVisualBase
    {
        public static readonly DependencyProperty Point1Property =
            DependencyProperty.Register("Point1", typeof(Point3D), typeof(Cylinder), new PropertyMetadata(new Point3D(0, 1, 0), PropertyChanged));

        public static readonly DependencyProperty Point2Property =
            DependencyProperty.Register("Point2", typeof(Point3D), typeof(Cylinder), new PropertyMetadata(new Point3D(0, 0, 0), PropertyChanged));

        public static readonly DependencyProperty Radius1Property =
            DependencyProperty.Register("Radius1", typeof(double), typeof(Cylinder), new PropertyMetadata(1.0, PropertyChanged));

        public static readonly DependencyProperty Radius2Property =
            DependencyProperty.Register("Radius2", typeof(double), typeof(Cylinder), new PropertyMetadata(1.0, PropertyChanged));

        public static readonly DependencyProperty SlicesProperty =
            DependencyProperty.Register("Slices", typeof(int), typeof(Cylinder), new PropertyMetadata(36, PropertyChanged));

        public static readonly DependencyProperty StacksProperty =
            DependencyProperty.Register("Stacks", typeof(int), typeof(Cylinder), new PropertyMetadata(1, PropertyChanged));

        public static readonly DependencyProperty EndStacksProperty =
            DependencyProperty.Register("EndStacks", typeof(int), typeof(Cylinder), new PropertyMetadata(1, PropertyChanged));

        public Cylinder()
        {
            PropertyChanged(new DependencyPropertyChangedEventArgs());
        }

        public Point3D Point1 { get => (Point3D)GetValue(Point1Property); set => SetValue(Point1Property, value); }

        public Point3D Point2 { get => (Point3D)GetValue(Point2Property); set => SetValue(Point2Property, value); }

        public double Radius1 { get => (double)GetValue(Radius1Property); set => SetValue(Radius1Property, value); }

        public double Radius2 { get => (double)GetValue(Radius2Property); set => SetValue(Radius2Property, value); }

        public int Slices { get => (int)GetValue(SlicesProperty); set => SetValue(SlicesProperty, value); }

        public int Stacks { get => (int)GetValue(StacksProperty); set => SetValue(StacksProperty, value); }

        /// <summary>Kept for callers; the end caps are always drawn as one ring of triangles.</summary>
        public int EndStacks { get => (int)GetValue(EndStacksProperty); set => SetValue(EndStacksProperty, value); }

        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();
            AddCylinder(Point1, Point2, Radius1, Radius2, Slices, Stacks, vertices, normals, indices, textures);
        }

        /// <summary>Side wall in Stacks rings of Slices quads and a flat cap at each end.</summary>
        internal static void AddCylinder(Point3D p1, Point3D p2, double r1, double r2, int slices, int stacks,
            Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            Vector3D axis = p2 - p1;
            if (axis.Length == 0 || slices < 3 || stacks < 1)
                return;
            axis.Normalize();
            Vector3D u = Vector3D.CrossProduct(axis, Math.Abs(axis.Y) < 0.9 ? new Vector3D(0, 1, 0) : new Vector3D(1, 0, 0));
            u.Normalize();
            Vector3D v = Vector3D.CrossProduct(axis, u);

            int first = vertices.Count;
            for (int stack = 0; stack <= stacks; stack++)
            {
                double t = (double)stack / stacks;
                Point3D centre = p1 + (p2 - p1) * t;
                double r = r1 + (r2 - r1) * t;
                for (int slice = 0; slice <= slices; slice++)
                {
                    double angle = 2 * Math.PI * slice / slices;
                    Vector3D radial = u * Math.Cos(angle) + v * Math.Sin(angle);
                    vertices.Add(centre + radial * r);
                    normals.Add(radial);
                    textures.Add(new Point((double)slice / slices, t));
                }
            }
            for (int stack = 0; stack < stacks; stack++)
            {
                for (int slice = 0; slice < slices; slice++)
                {
                    int a = first + stack * (slices + 1) + slice;
                    int b = a + slices + 1;
                    indices.Add(a); indices.Add(b); indices.Add(a + 1);
                    indices.Add(a + 1); indices.Add(b); indices.Add(b + 1);
                }
            }

            AddCap(p1, r1, -axis, u, v, slices, vertices, normals, indices, textures);
            AddCap(p2, r2, axis, u, v, slices, vertices, normals, indices, textures);
        }

        private static void AddCap(Point3D centre, double r, Vector3D normal, Vector3D u, Vector3D v, int slices,
            Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            int c = vertices.Count;
            vertices.Add(centre);
            normals.Add(normal);
            textures.Add(new Point(0.5, 0.5));
            for (int slice = 0; slice <= slices; slice++)
            {
                double angle = 2 * Math.PI * slice / slices;
                vertices.Add(centre + (u * Math.Cos(angle) + v * Math.Sin(angle)) * r);
                normals.Add(normal);
                textures.Add(new Point(0.5 + Math.Cos(angle) / 2, 0.5 + Math.Sin(angle) / 2));
            }
            bool outward = Vector3D.DotProduct(Vector3D.CrossProduct(u, v), normal) > 0;
            for (int slice = 1; slice <= slices; slice++)
            {
                indices.Add(c);
                indices.Add(outward ? c + slice : c + slice + 1);
                indices.Add(outward ? c + slice + 1 : c + slice);
            }
        }
    }
}
