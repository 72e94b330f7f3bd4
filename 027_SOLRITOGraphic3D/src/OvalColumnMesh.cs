/*
 * Builds a solid stadium-shaped column centred on the origin, with Height along Y. The straight
 * middle is a box and each end is a half-cylinder whose flat side meets an end of that box. The
 * longer of Width and Depth sets the overall length along X, and the shorter sets the diameter of
 * the round ends along Z. Changes to Width, Height and Depth are routed to
 * MeshGeneratorBase.PropertyChanged. On each call Triangulate rebuilds the vertex, normal, index
 * and texture collections it is given, adding faces through createRectangle and createTriangel.
 */
using SOLRITO.Contracts;
using SOLRITO.Graphic3D.Mesh;
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D.Mesh
{
    class OvalColumnMesh : MeshGeneratorBase
    {
        public OvalColumnMesh()
        {

        }
        /// <summary>
        /// Each of the three dimensions defaults to 0, so until they are set Triangulate produces
        /// zero-size geometry.
        /// </summary>
        public static DependencyProperty WidthProperty = AHDBObject.Register<double, SteelShearHeadUMesh>
            ("Width", 0, MeshGeneratorBase.PropertyChanged);
        public double Width
        {
            get { return (double)GetValue(WidthProperty); }
            set { SetValue(WidthProperty, value); }
        }
        public static DependencyProperty HeightProperty = AHDBObject.Register<double, SteelShearHeadUMesh>
            ("Height", 0, MeshGeneratorBase.PropertyChanged);
        public double Height
        {
            get { return (double)GetValue(HeightProperty); }
            set { SetValue(HeightProperty, value); }
        }
        public static DependencyProperty DepthProperty = AHDBObject.Register<double, SteelShearHeadUMesh>
            ("Depth", 0, MeshGeneratorBase.PropertyChanged);
        public double Depth
        {
            get { return (double)GetValue(DepthProperty); }
            set { SetValue(DepthProperty, value); }
        }

        /// <summary>
        /// Freezable needs a new instance of the concrete type here so that clones of this
        /// generator are also OvalColumnMesh.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new OvalColumnMesh();
        }

        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            // Clearing first makes each call replace the previous mesh rather than add to it.
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();
            Point3D p1, p2, p3;

            double longLb = Math.Max(Width, Depth);
            double hb = Height;
            double shortLb = Math.Min(Width, Depth);

            // longLb becomes the straight length between the two round-end centres, not the full
            // length. For Width 10 and Depth 4 it is 10 - 4 = 6, the ends have radius 2, and the
            // outline spans -5 to 5 on X. When Width equals Depth it is 0, so the box faces below
            // are skipped and both half-cylinders share the origin, giving a plain cylinder.
            longLb = longLb - shortLb;

            double degreeToRadian = Math.PI / 180;

            // Arc step in degrees: each 180° end is cut into 180 / 6 = 30 segments, and a smaller
            // value gives more segments and more triangles.
            int angle = 6;

            //Rectangular
            if (longLb > 0)
            {
                //Top surface
                p1 = new Point3D(-longLb / 2, hb / 2, -shortLb / 2);
                // The top face of the straight section spans X ±longLb/2 and Z ±shortLb/2 at Y =
                // +hb/2; the flag given to createRectangle differs between this face and the
                // bottom one.
                p2 = new Point3D(longLb / 2, hb / 2, -shortLb / 2);
                p3 = new Point3D(longLb / 2, hb / 2, shortLb / 2);
                Point3D p4 = new Point3D(-longLb / 2, hb / 2, shortLb / 2);
                /* 
                 * 4
                 * 
                 * 1
                 * 
                 *                 3
                 * 
                 *                 2
                 * 
                 */
                createRectangle(p1, p2, p3, p4, false, vertices, normals, indices, textures);
                //Bottom surface
                p1 = new Point3D(-longLb / 2, -hb / 2, -shortLb / 2);
                p2 = new Point3D(longLb / 2, -hb / 2, -shortLb / 2);
                p3 = new Point3D(longLb / 2, -hb / 2, shortLb / 2);
                p4 = new Point3D(-longLb / 2, -hb / 2, shortLb / 2);

                /* 
                 * 
                 * 1
                 * 
                 * 4
                 * 
                 *               
                 *                 2
                 * 
                 *                 3
                 * 
                 */
                createRectangle(p1, p2, p3, p4, true, vertices, normals, indices, textures);
                //Front
                p1 = new Point3D(-longLb / 2, -hb / 2, -shortLb / 2);
                // The front and back faces are the flat sides at Z = -shortLb/2 and +shortLb/2. No
                // faces are made at X = ±longLb/2 because the half-cylinders close those ends.
                p2 = new Point3D(longLb / 2, -hb / 2, -shortLb / 2);
                p3 = new Point3D(longLb / 2, hb / 2, -shortLb / 2);
                p4 = new Point3D(-longLb / 2, hb / 2, -shortLb / 2);
                createRectangle(p1, p2, p3, p4, true, vertices, normals, indices, textures);
                //Back
                p1 = new Point3D(-longLb / 2, -hb / 2, shortLb / 2);
                p2 = new Point3D(longLb / 2, -hb / 2, shortLb / 2);
                p3 = new Point3D(longLb / 2, hb / 2, shortLb / 2);
                p4 = new Point3D(-longLb / 2, hb / 2, shortLb / 2);
                createRectangle(p1, p2, p3, p4, false, vertices, normals, indices, textures);
            }


            p1 = new Point3D();
            // Centre of the left round end; the arc from 90° to 270° sweeps through negative X
            // offsets, so this half reaches out to X = -longLb/2 - radius.
            p1 = new Point3D(-longLb / 2, 0, 0);

            double radius = shortLb / 2;

            int startAngle = 90;
            int endAngle = 270;
            int step = angle;

            // Each pass makes one wedge between angles i and i + step: a top and a bottom triangle
            // fanned from the cap centre, plus one quad of curved wall.
            for (int i = startAngle; i < endAngle; i += step)
            {
                double x1 = radius * Math.Cos(degreeToRadian * i);
                double y1 = radius * Math.Sin(degreeToRadian * i);

                // Math.Min clamps the far edge of the last segment to endAngle when step does not
                // divide the span evenly; with step 6 and a span of 180 it never changes the
                // value.
                double x2 = radius * Math.Cos(degreeToRadian * Math.Min(i + step, endAngle));
                double y2 = radius * Math.Sin(degreeToRadian * Math.Min(i + step, endAngle));

                // Cosine feeds X and sine feeds Z, since Y is the column height. upCenter and
                // upVertical hold the X and Z offsets of the arc point at i, upCenter1 and
                // downVertical hold those at i + step, and topCenter or downCenter lift a point to
                // the top or bottom face.
                var upCenter = new Vector3D(x1, 0, 0);
                var topCenter = new Vector3D(0, hb / 2, 0);
                var upVertical = new Vector3D(0, 0, y1);

                var upCenter1 = new Vector3D(x2, 0, 0);

                var downCenter = new Vector3D(0, -hb / 2, 0);
                var downVertical = new Vector3D(0, 0, y2);

                //Top surface
                createTriangel(p1 + topCenter, p1 + upCenter + topCenter + upVertical, p1 + upCenter1 + topCenter + downVertical, true, vertices, normals, indices, textures);
                //Bottom surface
                createTriangel(p1 + downCenter, p1 + upCenter + downCenter + upVertical, p1 + upCenter1 + downCenter + downVertical, true, vertices, normals, indices, textures);
                //Side surface
                //Center square
                Point3D p4 = p1 + upCenter + topCenter + upVertical;
                // The wall quad runs top at i, top at i + step, bottom at i + step, bottom at i,
                // so neighbouring wedges meet along the same vertical edges.
                p2 = p1 + upCenter1 + topCenter + downVertical;
                p3 = p1 + upCenter1 + downCenter + downVertical;
                Point3D p5 = p1 + upCenter + downCenter + upVertical;
                createRectangle(p4, p2, p3, p5, false, vertices, normals, indices, textures);

            }

            // Mirroring X moves the centre to +longLb/2 for the right end; when longLb is 0 both
            // ends are centred at the origin and together close a full circle.
            p1 = new Point3D(-p1.X, 0, 0);

            // Sweeping from -90° to 90° covers positive X offsets, the half facing away from the
            // left end; at 0° the point lies one radius past the centre on X.
            startAngle = -90;
            endAngle = 90;
            step = angle;

            for (int i = startAngle; i < endAngle; i += step)
            {
                double x1 = radius * Math.Cos(degreeToRadian * i);
                double y1 = radius * Math.Sin(degreeToRadian * i);

                double x2 = radius * Math.Cos(degreeToRadian * Math.Min(i + step, endAngle));
                double y2 = radius * Math.Sin(degreeToRadian * Math.Min(i + step, endAngle));

                var upCenter = new Vector3D(x1, 0, 0);
                var topCenter = new Vector3D(0, hb / 2, 0);
                var upVertical = new Vector3D(0, 0, y1);

                var upCenter1 = new Vector3D(x2, 0, 0);

                var downCenter = new Vector3D(0, -hb / 2, 0);
                var downVertical = new Vector3D(0, 0, y2);

                //Top surface
                createTriangel(p1 + topCenter, p1 + upCenter + topCenter + upVertical, p1 + upCenter1 + topCenter + downVertical, true, vertices, normals, indices, textures);
                //Bottom surface
                createTriangel(p1 + downCenter, p1 + upCenter + downCenter + upVertical, p1 + upCenter1 + downCenter + downVertical, true, vertices, normals, indices, textures);
                //Side surface
                //Center square
                Point3D p4 = p1 + upCenter + topCenter + upVertical;
                // Same vertex order as the wall quad of the left end, so both round ends are wound
                // alike.
                p2 = p1 + upCenter1 + topCenter + downVertical;
                p3 = p1 + upCenter1 + downCenter + downVertical;
                Point3D p5 = p1 + upCenter + downCenter + upVertical;
                createRectangle(p4, p2, p3, p5, false, vertices, normals, indices, textures);

            }


        }

    }
}
