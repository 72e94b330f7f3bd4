/*
 * Builds an axis-aligned box from a center point and a size vector and writes its faces as quads
 * into WPF mesh collections that the caller owns. Each corner comes from scaling Size component by
 * component by a ±0.5 factor and adding the result to Center. Corner properties are recomputed on
 * every read, so they follow any later change to Center, Size or scale. The triangulate overloads
 * test each EBoxSide flag on its own and pass four corners per face to
 * MeshGeneratorBase.createRectangle, which appends to the collections. The two-corner
 * createRectangle helpers first expand a diagonal into four points.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using SOLRITO.Graphic3D.Mesh;

namespace SOLRITO.Graphic3D
{
    internal class BoxTriangulator
    {
        #region Constructors
        /// <summary>
        /// Starts with every side closed, so a box made through the public constructor emits all
        /// six faces unless ClosedSides is changed afterwards.
        /// </summary>
        protected BoxTriangulator()
        {
            this.ClosedSides = EBoxSide.All;
        }

        /// <summary>
        /// Center is the middle of the box and Size its full extent along X, Y and Z, so every
        /// corner lies half of Size away on each axis.
        /// </summary>
        public BoxTriangulator(Point3D center, Vector3D size)
            : this()
        {
            this.Center = center;
            this.Size = size;
        }
        #endregion



        #region Properties
        public Point3D Center { get; set; }

        public Vector3D Size { get; set; }


        public EBoxSide ClosedSides { get; set; }


        /// <summary>
        /// A to D share Y = Center.Y + Size.Y/2 and E to H share Y = Center.Y - Size.Y/2. With
        /// Center (0,0,0) and Size (2,4,6), A is (-1,2,3) and G is (1,-2,-3).
        /// </summary>
        public Point3D A { get { return projectPoint(this.Center, this.Size, new Vector3D(-0.5, 0.5, 0.5)); } }

        public Point3D B { get { return projectPoint(this.Center, this.Size, new Vector3D(0.5, 0.5, 0.5)); } }

        public Point3D C { get { return projectPoint(this.Center, this.Size, new Vector3D(0.5, 0.5, -0.5)); } }

        public Point3D D { get { return projectPoint(this.Center, this.Size, new Vector3D(-0.5, 0.5, -0.5)); } }


        public Point3D E { get { return projectPoint(this.Center, this.Size, new Vector3D(-0.5, -0.5, 0.5)); } }

        public Point3D F { get { return projectPoint(this.Center, this.Size, new Vector3D(0.5, -0.5, 0.5)); } }

        public Point3D G { get { return projectPoint(this.Center, this.Size, new Vector3D(0.5, -0.5, -0.5)); } }

        public Point3D H { get { return projectPoint(this.Center, this.Size, new Vector3D(-0.5, -0.5, -0.5)); } }

        #endregion



        #region Methods
        /// <summary>
        /// Uses its arguments instead of the properties. Its lowercase locals do not line up with
        /// the uppercase corners: d is (-,-,+) like E, e is (-,+,-) like D, and v is (+,-,-) like
        /// G.
        /// </summary>
        protected void triangulate(Point3D center, Vector3D size,
                                                EBoxSide closedSides,
                                                Point3DCollection vertices,
                                                Vector3DCollection normals,
                                                Int32Collection indices,
                                                PointCollection textures)
        {

            Point3D h = projectPoint(center, size, new Vector3D(-0.5, -0.5, -0.5));
            Point3D v = projectPoint(center, size, new Vector3D(0.5, -0.5, -0.5));
            Point3D f = projectPoint(center, size, new Vector3D(0.5, -0.5, 0.5));
            Point3D d = projectPoint(center, size, new Vector3D(-0.5, -0.5, 0.5));

            Point3D e = projectPoint(center, size, new Vector3D(-0.5, 0.5, -0.5));
            Point3D c = projectPoint(center, size, new Vector3D(0.5, 0.5, -0.5));
            Point3D b = projectPoint(center, size, new Vector3D(0.5, 0.5, 0.5));
            Point3D a = projectPoint(center, size, new Vector3D(-0.5, 0.5, 0.5));


            // Each flag is tested separately, so any combination of sides works, and a value with
            // none of these bits emits nothing; the collections are only appended to here, never
            // cleared.
            if (((int)closedSides & (int)EBoxSide.Top) == (int)EBoxSide.Top)
                MeshGeneratorBase.createRectangle(a, e, h, d, true, vertices, normals, indices, textures);

            if (((int)closedSides & (int)EBoxSide.Bottom) == (int)EBoxSide.Bottom)
                MeshGeneratorBase.createRectangle(c, b, f, v, true, vertices, normals, indices, textures);

            if (((int)closedSides & (int)EBoxSide.Front) == (int)EBoxSide.Front)
                MeshGeneratorBase.createRectangle(e, c, v, h, true, vertices, normals, indices, textures);

            if (((int)closedSides & (int)EBoxSide.Rear) == (int)EBoxSide.Rear)
                MeshGeneratorBase.createRectangle(b, a, d, f, true, vertices, normals, indices, textures);

            if (((int)closedSides & (int)EBoxSide.Left) == (int)EBoxSide.Left)
                MeshGeneratorBase.createRectangle(h, v, f, d, true, vertices, normals, indices, textures);

            if (((int)closedSides & (int)EBoxSide.Right) == (int)EBoxSide.Right)
                MeshGeneratorBase.createRectangle(b, c, e, a, true, vertices, normals, indices, textures);
        }

        /// <summary>
        /// Multiplies translation by the diagonal of projection, one component at a time, and then
        /// offsets source. For example, source (1,1,1), translation (2,4,6) and projection
        /// (0.5,-0.5,0.5) give (2,-1,4).
        /// </summary>
        protected Point3D projectPoint(Point3D source, Vector3D translation, Vector3D projection)
        {
            return source + Vector3D.Multiply(translation, new Matrix3D(projection.X, 0, 0, 0,
                                                                         0, projection.Y, 0, 0,
                                                                         0, 0, projection.Z, 0,
                                                                         0, 0, 0, 0));
        }

        /// <summary>
        /// A unit projection leaves the translation unchanged, so this is plain point plus vector.
        /// </summary>
        protected Point3D projectPoint(Point3D source, Vector3D translation)
        {
            return projectPoint(source, translation, new Vector3D(1, 1, 1));
        }

        /// <summary>
        /// Multiplies all three extents, so the corners move toward or away from a fixed Center; a
        /// negative value swaps opposite corners.
        /// </summary>
        public void scale(double value)
        {
            Size *= value;
        }

        public Point3D mid(Point3D p1, Point3D p2)
        {
            return new Point3D(((p1.X + p2.X) / 2), ((p1.Y + p2.Y) / 2), ((p1.Z + p2.Z) / 2));
        }

        /// <summary>
        /// Reads the corner properties, so it uses the current Center, Size and ClosedSides. By
        /// corner coordinates, Top is the face at X = -Size.X/2, Bottom at X = +Size.X/2, Front at
        /// Z = +Size.Z/2, Rear at Z = -Size.Z/2, Left at Y = +Size.Y/2 and Right at Y = -Size.Y/2.
        /// </summary>
        public virtual void triangulate(Point3DCollection vertices,
                                         Vector3DCollection normals,
                                         Int32Collection indices,
                                         PointCollection textures)
        {
            if (((int)ClosedSides & (int)EBoxSide.Top) == (int)EBoxSide.Top)
                MeshGeneratorBase.createRectangle(H, E, A, D, true, vertices, normals, indices, textures);

            if (((int)ClosedSides & (int)EBoxSide.Bottom) == (int)EBoxSide.Bottom)
                MeshGeneratorBase.createRectangle(F, G, C, B, true, vertices, normals, indices, textures);

            if (((int)ClosedSides & (int)EBoxSide.Front) == (int)EBoxSide.Front)
                MeshGeneratorBase.createRectangle(E, F, B, A, true, vertices, normals, indices, textures);

            if (((int)ClosedSides & (int)EBoxSide.Rear) == (int)EBoxSide.Rear)
                MeshGeneratorBase.createRectangle(G, H, D, C, true, vertices, normals, indices, textures);

            if (((int)ClosedSides & (int)EBoxSide.Left) == (int)EBoxSide.Left)
                MeshGeneratorBase.createRectangle(A, B, C, D, true, vertices, normals, indices, textures);

            if (((int)ClosedSides & (int)EBoxSide.Right) == (int)EBoxSide.Right)
                MeshGeneratorBase.createRectangle(G, F, E, H, true, vertices, normals, indices, textures);
        }

        /// <summary>
        /// Expands a diagonal into four corners around its midpoint i, using half the diagonal m.
        /// Point f keeps i.Y, while b, d and e are lowered by m.Y, so the four points are coplanar
        /// only when both corners share Y. For example, corners (0,0,0) and (2,0,4) give f (0,0,0),
        /// b (2,0,0), d (2,0,4) and e (0,0,4), passed in that order.
        /// </summary>
        protected void createRectangle(Point3D corner1,
                                             Point3D corner2,
                                             bool showsFront,
                                             Point3DCollection vertices,
                                             Vector3DCollection normals,
                                             Int32Collection indices,
                                             PointCollection textures)
        {
            Vector3D m = (corner2 - corner1) / 2;
            Point3D i = mid(corner1, corner2);
            Point3D f = i + Vector3D.Multiply(m, new Matrix3D(-1, 0, 0, 0, 0, 0, 0, 0, 0, 0, -1, 0, 0, 0, 0, 0));
            Point3D b = i + Vector3D.Multiply(m, new Matrix3D(1, 0, 0, 0, 0, -1, 0, 0, 0, 0, -1, 0, 0, 0, 0, 0));
            Point3D d = i + Vector3D.Multiply(m, new Matrix3D(1, 0, 0, 0, 0, -1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0));
            Point3D e = i + Vector3D.Multiply(m, new Matrix3D(-1, 0, 0, 0, 0, -1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 0));
            MeshGeneratorBase.createRectangle(f, b, d, e, showsFront, vertices, normals, indices, textures);
        }

        /// <summary>
        /// Same as the overload above, with showsFront fixed to true.
        /// </summary>
        protected void createRectangle(Point3D corner1,
                                             Point3D corner2,
                                             Point3DCollection vertices,
                                             Vector3DCollection normals,
                                             Int32Collection indices,
                                             PointCollection textures)
        {
            createRectangle(corner1, corner2, true, vertices, normals, indices, textures);
        }
        #endregion
    }
}
