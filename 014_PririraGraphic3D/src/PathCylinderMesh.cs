/*
 * Generates a WPF mesh for a round tube that follows a 3D polyline. Each registered property uses
 * PropertyChanged as its change callback, so setting any of them leads the Petzold base class to
 * call Triangulate again. For every selected segment, Triangulate asks
 * PointFactory.getCylinderPoints for a ring of points at each end. It joins the two rings with
 * quads and closes the path's first and last points with triangle fans. The static helpers either
 * build a standalone MeshGeometry3D or append to the shared vertex, normal, index and texture
 * collections.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Petzold.Media3D;

namespace Pririra.Graphic3D
{
    internal class PathCylinderMesh : MeshGeneratorBase
    {
        /// <summary>
        /// Default diameter 9; Triangulate halves it to get the tube radius.
        /// </summary>
        public static readonly DependencyProperty DiameterProperty =
            DependencyProperty.Register("Diameter", typeof(double), typeof(PathCylinderMesh),
                new PropertyMetadata((double)9, PropertyChanged));

        /// <summary>
        /// A null Path produces an empty mesh. Only SetValue raises a change, so editing the list
        /// in place does not regenerate the mesh.
        /// </summary>
        public static readonly DependencyProperty PathProperty =
            DependencyProperty.Register("Path", typeof(List<Point3D>), typeof(PathCylinderMesh),
                new PropertyMetadata(null, PropertyChanged));

        /// <summary>
        /// Segment i runs from Path[i] to Path[i + 1], and Triangulate draws i from StartIndex to
        /// EndIndex - 1; with both at 0 nothing is drawn, and EndIndex may be at most Path.Count -
        /// 1.
        /// </summary>
        public static readonly DependencyProperty StartIndexProperty =
            DependencyProperty.Register("StartIndex", typeof(int), typeof(PathCylinderMesh),
                new PropertyMetadata(0, PropertyChanged));

        public static readonly DependencyProperty EndIndexProperty =
            DependencyProperty.Register("EndIndex", typeof(int), typeof(PathCylinderMesh),
                new PropertyMetadata(0, PropertyChanged));

        /// <summary>
        /// Points per ring: 20 points, so each quad covers 18 degrees of the tube.
        /// </summary>
        private const int partition = 20;

        public PathCylinderMesh()
        {
        }

        public double Diameter
        {
            get => (double)GetValue(DiameterProperty);
            set => SetValue(DiameterProperty, value);
        }

        public List<Point3D> Path
        {
            get => (List<Point3D>)GetValue(PathProperty);
            set => SetValue(PathProperty, value);
        }

        public int StartIndex
        {
            get => (int)GetValue(StartIndexProperty);
            set => SetValue(StartIndexProperty, value);
        }

        public int EndIndex
        {
            get => (int)GetValue(EndIndexProperty);
            set => SetValue(EndIndexProperty, value);
        }

        /// <summary>
        /// With showsFront false, a and c swap, which reverses the winding and flips the
        /// cross-product normal so the other side faces out. The normal is not normalized; its
        /// length is twice the triangle's area.
        /// </summary>
        public static MeshGeometry3D createTriangel(Point3D a, Point3D b, Point3D c, bool showsFront)
        {
            var mesh = new MeshGeometry3D();
            mesh.Positions.Add(showsFront ? a : c);
            mesh.Positions.Add(b);
            mesh.Positions.Add(showsFront ? c : a);

            Vector3D normal3D = CalculateNormal(mesh.Positions[0], mesh.Positions[1], mesh.Positions[2]);

            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);

            mesh.TriangleIndices.Add(0);
            mesh.TriangleIndices.Add(1);
            mesh.TriangleIndices.Add(2);

            return mesh;
        }

        /// <summary>
        /// offset is the vertex count before adding, so the new indices point at the three vertices
        /// just appended. Vertices are not shared, so each triangle keeps a flat normal; texture
        /// coordinates are the same fixed three for every triangle.
        /// </summary>
        public static void createTriangel(Point3D a, Point3D b, Point3D c, bool showsFront, Point3DCollection vertices, Vector3DCollection normals,
            Int32Collection indices, PointCollection textures)
        {
            int offset = vertices.Count;
            vertices.Add(showsFront ? a : c);
            vertices.Add(b);
            vertices.Add(showsFront ? c : a);

            Vector3D normal3D = CalculateNormal(vertices[offset], vertices[offset + 1], vertices[offset + 2]);

            normals.Add(normal3D);
            normals.Add(normal3D);
            normals.Add(normal3D);

            indices.Add(offset);
            indices.Add(offset + 1);
            indices.Add(offset + 2);

            textures.Add(new Point(0, 1));
            textures.Add(new Point(1, 1));
            textures.Add(new Point(1, 0));
        }

        /// <summary>
        /// Two triangles a-b-c and c-d-a with six separate vertices; showsFront false reverses both
        /// to c-b-a and a-d-c.
        /// </summary>
        public static MeshGeometry3D createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, bool showsFront)
        {
            var mesh = new MeshGeometry3D();
            mesh.Positions.Add(showsFront ? a : c);
            mesh.Positions.Add(b);
            mesh.Positions.Add(showsFront ? c : a);
            Vector3D normal3D = CalculateNormal(mesh.Positions[0], mesh.Positions[1], mesh.Positions[2]);
            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);

            mesh.Positions.Add(showsFront ? c : a);
            mesh.Positions.Add(d);
            mesh.Positions.Add(showsFront ? a : c);
            normal3D = CalculateNormal(mesh.Positions[3], mesh.Positions[4],
                mesh.Positions[5]);
            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);
            mesh.Normals.Add(normal3D);

            for (int i = 0; i < 6; i++)
                mesh.TriangleIndices.Add(i);

            return mesh;
        }

        /// <summary>
        /// Cross product of p0→p1 and p0→p2, with length not normalized; collinear or repeated
        /// points give a zero vector.
        /// </summary>
        protected static Vector3D CalculateNormal(Point3D p0, Point3D p1, Point3D p2)
        {
            var v0 = new Vector3D(p1.X - p0.X, p1.Y - p0.Y, p1.Z - p0.Z);
            var v1 = new Vector3D(p2.X - p0.X, p2.Y - p0.Y, p2.Z - p0.Z);
            return Vector3D.CrossProduct(v0, v1);
        }

        /// <summary>
        /// True when p1 and p2 fall on the same side of the line through a and b, or when either
        /// lies on it, because a zero dot product still counts.
        /// </summary>
        protected static bool sameSide(Point3D p1, Point3D p2, Point3D a, Point3D b)
        {
            Vector3D cp1 = Vector3D.CrossProduct(b - a, p1 - a);
            Vector3D cp2 = Vector3D.CrossProduct(b - a, p2 - a);
            return Vector3D.DotProduct(cp1, cp2) >= 0;
        }

        /// <summary>
        /// Splits the quad along the diagonal a–c into a-b-c and a-c-d.
        /// </summary>
        public static void createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, bool showsFront, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            createTriangel(a, b, c, showsFront, vertices, normals, indices, textures);
            createTriangel(a, c, d, showsFront, vertices, normals, indices, textures);
        }

        #region Overrided Methods

        protected override void Triangulate(
            DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals,
            Int32Collection indices, PointCollection textures)
        {
            // Clearing first makes each regeneration replace the mesh instead of appending to the
            // previous one.
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();

            if (Path == null) return;

            // pathCount is the number of segments in the whole Path, so it is comparable with the
            // absolute index i.
            int pathCount = Path.Count - 1;
            double r = Diameter / 2.0;
            for (int i = StartIndex; i < EndIndex; i++)
            {
                // A previous point makes the start ring lie along the bisector of the joint; null
                // leaves the ring square to the segment.
                Point3D? prePoint = i > 0 ? (Point3D?)Path[i - 1] : null;
                // Path[i + 2] exists only when another segment follows. For a 4-point Path,
                // pathCount is 3: i = 0 and 1 get a post point, and i = 2, the last segment, gets
                // null.
                Point3D? postPoint = i < pathCount - 1 ? (Point3D?)Path[i + 2] : null;
                // pointsCollection[0] is the ring around Path[i] and [1] the ring around Path[i +
                // 1]. Index j on both rings comes from the same rotation step.
                var pointsCollection = PointFactory.getCylinderPoints(prePoint, Path[i], Path[i + 1], postPoint, r, partition);
                // Quad j joins points j and j + 1 of both rings; the modulo sends j = 19 back to
                // point 0, which closes the tube.
                for (int j = 0; j < partition; j++)
                    createRectangle(pointsCollection[0][j], pointsCollection[1][j],
                        pointsCollection[1][(j + 1) % partition], pointsCollection[0][(j + 1) % partition],
                        false, vertices, normals, indices, textures);

                // The start cap is drawn only when the range begins at the path's first point: a
                // fan from Path[0] to the start ring.
                if (StartIndex == 0 && StartIndex == i)
                    for (int j = 0; j < partition; j++)
                        createTriangel(Path[StartIndex], pointsCollection[0][j], pointsCollection[0][(j + 1) % partition], false,
                            vertices, normals, indices, textures);
                // The end cap is drawn only when the range ends at the path's last point. It uses
                // the opposite showsFront, since it must face the other way.
                if (EndIndex == Path.Count - 1 && EndIndex == i + 1)
                    for (int j = 0; j < partition; j++)
                        createTriangel(Path[EndIndex], pointsCollection[1][j], pointsCollection[1][(j + 1) % partition], true, vertices, normals, indices, textures);
            }
        }

        /// <summary>
        /// Freezable cloning calls this and needs a fresh instance of the same type.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new PathCylinderMesh();
        }

        #endregion
    }
}
