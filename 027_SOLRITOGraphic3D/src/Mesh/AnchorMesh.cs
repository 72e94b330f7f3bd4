/*
 * Builds a WPF MeshGeometry3D for a body of revolution on the y axis, from y = 0 to y = hCyl. The
 * body is made of flat end disks, straight cylinders and conical slants, and each one is appended
 * as its own grid of rings with positions, normals, texture coordinates and triangle indices.
 * Triangulate clears the four collections and calls the section builders in a fixed order. It
 * passes a running vertex count through them by ref, so each section's indices start where the
 * previous section's vertices end. CreateGeometry stores the five dimensions and the HDBArt value,
 * then runs Triangulate on the mesh's detached collections.
 */
using System;

using System.Windows;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Effects;
using System.Windows.Media.Media3D;

using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;

namespace SOLRITO.Graphic3D.Mesh
{
    public class AnchorMesh : MeshGeneratorBase
    {
        /// <summary>
        /// Chooses the profile in Triangulate through isRiss; only CreateGeometry sets it.
        /// </summary>
        HDBArt m_type;
        /// <summary>
        /// xform wraps rotate, so changing rotate.Axis or rotate.Angle changes xform.Value;
        /// TriangulateSlant relies on this pair and leaves it set to the last slice it built.
        /// </summary>
        AxisAngleRotation3D rotate;
        RotateTransform3D xform;
        /// <summary>
        /// Body dimensions in the mesh's coordinate units, replaced by CreateGeometry: d0K/2 and
        /// d0A/2 are the two radii used, hCyl is the total height, and hEnd and hPin are the
        /// heights of the end cylinders and of the slants.
        /// </summary>
        double d0K = 0.03;
        double d0A = 0.010;
        double hEnd = 0.0025;
        double hPin = 0.005;
        double hCyl = 0.200;
        public AnchorMesh()
        {
            rotate = new AxisAngleRotation3D();
            xform = new RotateTransform3D(rotate);
        }
        //Slices
        public static readonly DependencyProperty SlicesProperty =
        DependencyProperty.Register("Slices", typeof(int), typeof(AnchorMesh),
            new PropertyMetadata(36, new PropertyChangedCallback(PropertyChanged)),
                    new ValidateValueCallback(ValidateSlices));
        /// <summary>
        /// At least three slices, so every ring is at least a triangle; each ring gets Slices + 1
        /// vertices, and the last one repeats the first at texture u = 1.
        /// </summary>
        static bool ValidateSlices(object obj)
        {
            return (int)obj > 2;
        }
        public int Slices
        {
            get { return (int)GetValue(SlicesProperty); }
            set { SetValue(SlicesProperty, value); }
        }
        // Fold
        public static readonly DependencyProperty FoldProperty =
            DependencyProperty.Register("Fold", typeof(double), typeof(AnchorMesh),
                new PropertyMetadata(1.0 / 3.0, new PropertyChangedCallback(PropertyChanged)),
                        new ValidateValueCallback(ValidateFold));
        /// <summary>
        /// Fold below 0.5 keeps Fold &lt; 1 - Fold, so the texture v bands stay in order: with the
        /// default 1/3 the top disk gets 0..1/3, the cylinders 1/3..2/3 and the bottom disk 2/3..1.
        /// </summary>
        static bool ValidateFold(object obj)
        {
            return (double)obj < 0.5;
        }
        public double Fold
        {
            get { return (double)GetValue(FoldProperty); }
            set { SetValue(FoldProperty, value); }
        }
        // Fold1
        public static readonly DependencyProperty Fold1Property =
            DependencyProperty.Register("Fold1", typeof(double), typeof(AnchorMesh),
                new PropertyMetadata(0.1, new PropertyChangedCallback(PropertyChanged)),
                        new ValidateValueCallback(delegate(object value)
                        {
                            return ((double)value >= 0) && ((double)value <= 1);
                        }));

        /// <summary>
        /// Fold1 and Fold2 are the texture v values at the first and last ring of every slant.
        /// </summary>
        public double Fold1
        {
            get { return (double)GetValue(Fold1Property); }
            set { SetValue(Fold1Property, value); }
        }
        // Fold2
        public static readonly DependencyProperty Fold2Property =
            DependencyProperty.Register("Fold2", typeof(double), typeof(AnchorMesh),
                new PropertyMetadata(0.9, new PropertyChangedCallback(PropertyChanged)),
                        new ValidateValueCallback(delegate(object value)
                        {
                            return ((double)value >= 0) && ((double)value <= 1);
                        }));

        public double Fold2
        {
            get { return (double)GetValue(Fold2Property); }
            set { SetValue(Fold2Property, value); }
        }
        // Stacks
        public static readonly DependencyProperty StacksProperty =
            DependencyProperty.Register("Stacks", typeof(int), typeof(AnchorMesh),
                new PropertyMetadata(1, new PropertyChangedCallback(PropertyChanged)),
                        new ValidateValueCallback(ValidateStacks));
        /// <summary>
        /// Must be positive because TriangulateCylinder and TriangulateSlant divide by it for
        /// heights, radii and texture v.
        /// </summary>
        static bool ValidateStacks(object obj)
        {
            return (int)obj > 0;
        }
        public int Stacks
        {
            get { return (int)GetValue(StacksProperty); }
            set { SetValue(StacksProperty, value); }
        }

        // EndStacks
        public static readonly DependencyProperty EndStacksProperty =
            DependencyProperty.Register("EndStacks", typeof(int), typeof(AnchorMesh),
                new PropertyMetadata(1, new PropertyChangedCallback(PropertyChanged)),
                        new ValidateValueCallback(ValidateEndStacks));
        /// <summary>
        /// Number of ring steps from centre to rim in both end disks; it must be positive because
        /// their radius and texture formulas divide by it.
        /// </summary>
        static bool ValidateEndStacks(object obj)
        {
            return (int)obj > 0;
        }
        public int EndStacks
        {
            get { return (int)GetValue(EndStacksProperty); }
            set { SetValue(EndStacksProperty, value); }
        }
        /// <summary>
        /// These read-only properties return the dimensions last set by CreateGeometry, or the
        /// field initializers before that.
        /// </summary>
        public double D0K
        {
            get { return d0K; }
        }
        public double D0A
        {
            get { return d0A; }
        }
        public double HEnd
        {
            get { return hEnd; }
        }
        public double HPin
        {
            get { return hPin; }
        }
        public double HCyl
        {
            get { return hCyl; }
        }
        public HDBArt Type
        {
            get { return m_type; }
        }
        /// <summary>
        /// Appends Stacks + 1 rings of the given radius, from y = Length + LengthOffset down to y =
        /// LengthOffset, with two triangles per quad between neighbouring rings. Indices assume
        /// offset equals vertices.Count on entry, and offset is then advanced to the new count.
        /// Example: Slices 36 and Stacks 1 give 2 × 37 = 74 vertices and 36 × 6 = 216 indices.
        /// </summary>
        void TriangulateCylinder(Point3DCollection vertices, Vector3DCollection normals,
           Int32Collection indices, PointCollection textures, double radius, ref int offset,double Length,double LengthOffset,int Stacks)
        {
            // -y
            for (int iStack = 0; iStack <= Stacks; iStack++)
            {
                double y = Length - (double)iStack * Length / (double)Stacks + LengthOffset;

                int index1 = offset + iStack * (Slices + 1);
                int index2 = offset + (iStack + 1) * (Slices + 1);

                for (int iSlice = 0; iSlice <= Slices; iSlice++)
                {
                    double angle = iSlice * 2 * Math.PI / Slices;
                    double x = -radius * Math.Sin(angle);
                    double z = -radius * Math.Cos(angle);

                    vertices.Add(new Point3D(x, y, z));
                    // The radial normal has length radius; it is not normalized here.
                    normals.Add(new Vector3D(x, 0, z));
                    textures.Add(new Point((double)iSlice / (double)Slices,
                        Fold + (1 - 2 * Fold) * iStack / Stacks));
                    // The last ring and the seam column only close quads begun by earlier
                    // vertices, so they add no triangles of their own.
                    if (iStack < Stacks && iSlice < Slices)
                    {
                        indices.Add(index1 + iSlice);
                        indices.Add(index2 + iSlice);
                        indices.Add(index1 + iSlice + 1);
                        indices.Add(index1 + iSlice + 1);
                        indices.Add(index2 + iSlice);
                        indices.Add(index2 + iSlice + 1);
                    }
                }
            }
            offset = vertices.Count;
        }
        /// <summary>
        /// Appends a flat disk at height y, with EndStacks + 1 rings growing from radius 0 to
        /// radius and every normal pointing +y; texture v runs from 0 at the centre to Fold at the
        /// rim.
        /// </summary>
        void TriangulateTopSlice(Point3DCollection vertices, Vector3DCollection normals,
            Int32Collection indices, PointCollection textures, double radius, ref int offset, double y)
        {
            
            for (int iStack = 0; iStack <= EndStacks; iStack++)
            {
                double r = (double)iStack * radius / (double)EndStacks;

                int index1 = offset + iStack * (Slices + 1);
                int index2 = offset + (iStack + 1) * (Slices + 1);

                for (int iSlice = 0; iSlice <= Slices; iSlice++)
                {
                    double angle = iSlice * 2 * Math.PI / Slices;
                    double x = -r * Math.Sin(angle);
                    double z = -r * Math.Cos(angle);

                    vertices.Add(new Point3D(x, y, z));
                    normals.Add(new Vector3D(0, 1, 0));
                    textures.Add(new Point((double)iSlice / (double)Slices,
                        Fold * iStack / EndStacks));

                    if (iStack < EndStacks && iSlice < Slices)
                    {
                        // Ring 0 is Slices + 1 copies of the centre point, so the first triangle
                        // of each quad there would have two identical corners; it is left out,
                        // which turns the inner ring into a fan.
                        if (0 != iStack)
                        {
                            indices.Add(index1 + iSlice);
                            indices.Add(index2 + iSlice);
                            indices.Add(index1 + iSlice + 1);
                        }
                        indices.Add(index1 + iSlice + 1);
                        indices.Add(index2 + iSlice);
                        indices.Add(index2 + iSlice + 1);                      
                    }
                }
            }
            offset = vertices.Count;
        }
        /// <summary>
        /// Appends the disk that closes the body at height y, with normals pointing -y. Offset is
        /// taken by value because this is the last section. The radius argument is replaced per
        /// ring by d0K/2 scaled down, so the rings go from d0K/2 at the rim to 0 at the centre.
        /// </summary>
        void TriangulateBottomSlice(Point3DCollection vertices, Vector3DCollection normals,
            Int32Collection indices, PointCollection textures, double radius, int offset, double y)
        {

            for (int iStack = 0; iStack <= EndStacks; iStack++)
            {
                radius = (EndStacks - iStack) * d0K / 2 / (double)EndStacks;

                int index1 = offset + iStack * (Slices + 1);
                int index2 = offset + (iStack + 1) * (Slices + 1);

                for (int iSlice = 0; iSlice <= Slices; iSlice++)
                {
                    double angle = iSlice * 2 * Math.PI / Slices;
                    double x = -radius * Math.Sin(angle);
                    double z = -radius * Math.Cos(angle);

                    vertices.Add(new Point3D(x, y, z));
                    normals.Add(new Vector3D(0, -1, 0));
                    textures.Add(new Point((double)iSlice / (double)Slices,
                        1 - Fold + Fold*iStack / EndStacks));

                    if (iStack < EndStacks && iSlice < Slices)
                    {
                        indices.Add(index1 + iSlice);
                        indices.Add(index2 + iSlice);
                        indices.Add(index1 + iSlice + 1);

                        // The last ring lies at the centre, so on the last step the quad's second
                        // triangle would be degenerate and is skipped.
                        if (iStack != EndStacks - 1)
                        {
                            indices.Add(index1 + iSlice + 1);
                            indices.Add(index2 + iSlice);
                            indices.Add(index2 + iSlice + 1);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Appends a cone frustum along the segment from point1 to point2, with the radius going
        /// linearly from Radius1 at point1 to Radius2 at point2. The radius parameter is
        /// overwritten for each ring, so its incoming value has no effect. Texture v runs from
        /// Fold1 to Fold2, and offset is advanced to vertices.Count.
        /// </summary>
        void TriangulateSlant(Point3DCollection vertices, Vector3DCollection normals,
            Int32Collection indices, PointCollection textures, double radius,ref int offset,
            double Radius1,double Radius2, Point3D point1, Point3D point2)
        {
            Vector3D delta = point2 - point1;

            Vector3D right;

            // With no X or Y part, delta lies on the z axis and -y is already perpendicular to it.
            // Otherwise delta is turned 90 degrees about delta × z, which gives a unit vector
            // perpendicular to delta.
            if (delta.X == 0 && delta.Y == 0)
            {
                right = new Vector3D(0, -1, 0);
            }
            else
            {
                rotate.Axis = Vector3D.CrossProduct(delta, new Vector3D(0, 0, 1));
                rotate.Angle = -90;
                right = delta * xform.Value;
                right.Normalize();
            }

            // From here rotate turns about the segment itself, so each slice angle sweeps the
            // radial vector around the segment. The axis must be reset here because the branch
            // above left rotate set up for a different axis.
            rotate.Axis = -delta;

            for (int iStack = 0; iStack <= Stacks; iStack++)
            {
                // Example with Stacks 1: ring 0 gets Radius1 and ring 1 gets Radius2.
                radius = ((Stacks - iStack) * Radius1 + iStack * Radius2) / Stacks;

                Vector3D down = radius * right;

                Point3D center = point1 + iStack * delta / Stacks;

                int index1 = offset + iStack * (Slices + 1);
                int index2 = offset + (iStack + 1) * (Slices + 1);

                for (int iSlice = 0; iSlice <= Slices; iSlice++)
                {
                    rotate.Angle = iSlice * 360.0 / Slices;

                    // The rotated radial vector is used both as the normal, with length radius and
                    // perpendicular to the axis, and as the vertex's offset from center.
                    Vector3D normal = down * xform.Value;

                    normals.Add(normal);
                    vertices.Add(center + normal);
                    textures.Add(new Point((double)iSlice / (double)Slices,
                        Fold1 + (Fold2 - Fold1) * iStack / Stacks));

                    if (iStack < Stacks && iSlice < Slices)
                    {
                        indices.Add(index1 + iSlice);
                        indices.Add(index2 + iSlice);
                        indices.Add(index1 + iSlice + 1);

                        indices.Add(index1 + iSlice + 1);
                        indices.Add(index2 + iSlice);
                        indices.Add(index2 + iSlice + 1);
                    }
                }
            }
            offset = vertices.Count;
        }
        /// <summary>
        /// Rebuilds the whole mesh from y = hCyl down to y = 0. The local index carries the running
        /// vertex count between sections, while the local offset is only passed as the Stacks
        /// argument, so the short end cylinders get one stack. The args parameter is not read.
        /// </summary>
        protected override void Triangulate(
            DependencyPropertyChangedEventArgs args,
            Point3DCollection vertices,
            Vector3DCollection normals,
            Int32Collection indices,
            PointCollection textures)
        {

            int offset;

            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();

            offset = 1;
            var endHeight = 0.0;
            var midHeight = 0.0;
            var radius = 0.0;
            var r = d0A/2;
            var r1 = d0K / 2;
            Point3D point1;
            Point3D point2;
            int index = 0;
            // +y dish

            if (isRiss(m_type))
            {
                
                // For the isRiss type the top is only a disk of radius d0A/2, which is the shaft's
                // own radius.
                TriangulateTopSlice(vertices, normals, indices, textures, r, ref index, hCyl);
            }
            else
            {
                // Otherwise a head is built: a disk of radius d0K/2 at hCyl, a one-stack cylinder
                // of radius d0K/2 from hCyl - hEnd to hCyl, and below it a slant that widens from
                // d0A/2 at hCyl - hEnd - hPin to d0K/2 at hCyl - hEnd.
                TriangulateTopSlice((vertices), (normals), (indices), (textures), r1, ref index, hCyl);
                endHeight = hEnd;
                midHeight = hCyl - endHeight;
                offset = 1;
                radius = d0K / 2;
                TriangulateCylinder((vertices), (normals), (indices), (textures), radius, ref index, endHeight, midHeight, offset);
                point1 = new Point3D(0, (hCyl-hEnd)-hPin, 0);
                point2 = new Point3D(0, (hCyl-hEnd), 0);
                TriangulateSlant(vertices, normals, indices, textures, radius, ref index, r, r1, point1, point2);
            }
            
            // The shaft of radius d0A/2 runs from hEnd + hPin up to the bottom of the head, or up
            // to hCyl when there is no head. With the defaults and a head, its length is 0.2 - 2 ×
            // 0.0075 = 0.185 starting at 0.0075, so its top at 0.1925 meets the slant above.
            endHeight = hCyl - (isRiss(m_type) ? 1 : 2) * (hEnd + hPin);
            midHeight = hEnd + hPin;
            radius = r;

            TriangulateCylinder((vertices), (normals), (indices), (textures), radius, ref index, endHeight, midHeight, Stacks);
            // middle slant
             
            r = d0K / 2;
            // The foot slant narrows from d0K/2 at hEnd to d0A/2 at hEnd + hPin, meeting the
            // shaft's lower end; the radius argument it receives is ignored.
            r1 = d0A / 2;
            point1 = new Point3D(0, hEnd, 0);
            point2 = new Point3D(0, hEnd + hPin, 0);
            TriangulateSlant(vertices, normals, indices, textures, radius, ref index, r, r1, point1, point2);

            // -y dish
            endHeight = hEnd;
            // The foot is a one-stack cylinder of radius d0K/2 from 0 to hEnd, closed by the
            // bottom disk at y = 0. Each section adds its own vertices, so positions on section
            // borders repeat with different normals.
            midHeight = 0;
            radius = r;
            TriangulateCylinder(vertices, normals, indices, textures, radius, ref index, endHeight, midHeight, offset);
            TriangulateBottomSlice(vertices, normals, indices, textures, radius, index, 0);
        }

        /// <summary>
        /// The dimensions and type must be stored before triangulating, because Triangulate and its
        /// helpers read these fields.
        /// </summary>
        public void CreateGeometry(double d0K, double d0A, double hEnd, double hPin, double hCyl
            , HDBArt type)
        {
            this.d0K = d0K;
            this.d0A = d0A;
            this.hEnd = hEnd;
            this.hPin = hPin;
            this.hCyl = hCyl;
            m_type = type;

            MeshGeometry3D mesh = this.Geometry;
            // Set new MeshGeometry3D contents.
            Point3DCollection tempVertices = mesh.Positions;
            Vector3DCollection tempNormals = mesh.Normals;
            Int32Collection tempIndices = mesh.TriangleIndices;
            PointCollection tempTextures = mesh.TextureCoordinates;
            // The collections are detached while Triangulate clears and refills them and are
            // reattached afterwards, so the mesh is only handed finished collections.
            mesh.Positions = null;
            mesh.Normals = null;
            mesh.TriangleIndices = null;
            mesh.TextureCoordinates = null;
            // Triangulate does not read its args, so an empty instance is passed.
            Triangulate(new DependencyPropertyChangedEventArgs(), tempVertices, tempNormals, tempIndices, tempTextures);
            mesh.TextureCoordinates = tempTextures;
            mesh.TriangleIndices = tempIndices;
            mesh.Normals = tempNormals;
            mesh.Positions = tempVertices;
        }

        /// <summary>
        /// Only the RISS-DL type leaves out the head and its slant.
        /// </summary>
        bool isRiss(HDBArt value)
        {
            switch (value)
            {
                case HDBArt.LANLADEX_RISS_31:
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Freezable copying creates instances here; the fields set by CreateGeometry are not
        /// dependency properties, so a new instance starts from the field initializers.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new AnchorMesh();
        }
    }
}
