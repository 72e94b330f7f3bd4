/*
 * Generates a box mesh where open front, rear, left and right sides each get a separate edge mesh
 * placed against that side. Triangulate empties the caller's collections and lets a
 * BoxTriangulator write the closed faces. It then runs six side validators in a fixed order, and
 * each one that reports its side open returns a geometry and transform for the base class's
 * AddGeometry to merge into the same collections. Edge meshes are built at the origin by an
 * EdgeTriangulator and are moved into place only by the returned transform. All four dependency
 * properties use PropertyChanged as their change callback.
 */
using SOLRITO.Contracts;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using SOLRITO.Graphic3D.Mesh;

namespace SOLRITO.Graphic3D
{
    class EdgeableMeshBox : MeshGeneratorBase
    {
        #region Propteries

        public static DependencyProperty CenterProperty = AHDBObject.Register<Point3D, EdgeableMeshBox>("Center", new Point3D(0, 0, 0), PropertyChanged);
        public Point3D Center
        {
            get { return (Point3D)GetValue(CenterProperty); }
            set { SetValue(CenterProperty, value); }
        }

        /// <summary>
        /// Full box extents. The zero default collapses every corner onto Center.
        /// </summary>
        public static DependencyProperty SizeProperty = AHDBObject.Register<Vector3D, EdgeableMeshBox>("Size", new Vector3D(0, 0, 0), PropertyChanged);
        public Vector3D Size
        {
            get { return (Vector3D)GetValue(SizeProperty); }
            set { SetValue(SizeProperty, value); }
        }

        /// <summary>
        /// Thickness of each edge mesh along the direction pointing away from its side; it is
        /// passed to EdgeTriangulator as the Y size.
        /// </summary>
        public static DependencyProperty EdgeHeightProperty = AHDBObject.Register<double, EdgeableMeshBox>("EdgeHeight", 0.1, PropertyChanged);
        public double EdgeHeight
        {
            get { return (double)GetValue(EdgeHeightProperty); }
            set { SetValue(EdgeHeightProperty, value); }
        }

        /// <summary>
        /// Set bits are sides closed by a box face; cleared bits are sides handed to the
        /// validators.
        /// </summary>
        public static DependencyProperty ClosedSidesProperty = AHDBObject.Register<EBoxSide, EdgeableMeshBox>("ClosedSides", EBoxSide.All, PropertyChanged);
        public EBoxSide ClosedSides
        {
            get { return (EBoxSide)GetValue(ClosedSidesProperty); }
            set { SetValue(ClosedSidesProperty, value); }
        }
        #endregion

        /// <summary>
        /// Signature shared by the six side checks: the result says whether the side is open, and
        /// the out values carry any geometry and placement for it.
        /// </summary>
        private delegate bool EdgeValidatorDelegate(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform);

        public EdgeableMeshBox() : base()
        {

        }



        #region Methods

        /// <summary>
        /// Freezable interface
        /// </summary>
        /// <returns></returns>
        protected override Freezable CreateInstanceCore()
        {
            // Lets Freezable cloning produce an EdgeableMeshBox rather than the base type.
            return new EdgeableMeshBox();
        }

        protected override void Triangulate(DependencyPropertyChangedEventArgs args,
                                            Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            // Clear the collections
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();

            MeshGeometry3D geo = null;
            Transform3D trans = null;

            // The box adds faces only for closed sides, and the collections were emptied above, so
            // they end up holding just this box and its edges.
            BoxTriangulator box = new BoxTriangulator(Center, Size);
            box.ClosedSides = this.ClosedSides;
            box.triangulate(vertices, normals, indices, textures);

            // This order fixes where each side's vertices land in the collections: Top, Bottom,
            // Front, Rear, Left, Right.
            List<EdgeValidatorDelegate> list = new List<EdgeValidatorDelegate>();
            list.Add(IsEdgeGeometryTop); 
            list.Add(IsEdgeGeometryBottom);
            list.Add(IsEdgeGeometryFront);
            list.Add(IsEdgeGeometryRear);
            list.Add(IsEdgeGeometryLeft); 
            list.Add(IsEdgeGeometryRight);

            foreach (var validator in list)
            {
                // geo and trans are reused across iterations, but every validator assigns both
                // first, so nothing carries over from an earlier side.
                if (validator(box, out geo, out trans))
                    base.AddGeometry(geo, trans, vertices, normals, indices, textures);
            }
        }

        /// <summary>
        /// Reports whether the top is open but builds no geometry; both out values stay null.
        /// </summary>
        private bool IsEdgeGeometryTop(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null;   transform = null;
            return !checkSite(box.ClosedSides, EBoxSide.Top);
        }

        /// <summary>
        /// Like the top check: reports openness only and leaves geometry and transform null.
        /// </summary>
        private bool IsEdgeGeometryBottom(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null;   transform = null;
            return !checkSite(box.ClosedSides, EBoxSide.Bottom);
        }

        /// <summary>
        /// The edge runs along the box's X width, is EdgeHeight thick, and spans the box's Y
        /// height. The group applies its children in order: a +90° turn about X carries the edge's
        /// Y axis onto +Z, then a move to the box center, then a push along +Z by half the box
        /// depth plus half the edge's Y size. With Size.Z 2 and an edge Y size of 0.1, that push is
        /// 1.05.
        /// </summary>
        private bool IsEdgeGeometryFront(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null; transform = null;
            bool result = !checkSite(box.ClosedSides, EBoxSide.Front);
            if (result)
            {
                Vector3D size = new Vector3D(box.Size.X, this.EdgeHeight, box.Size.Y);
                EdgeTriangulator et = getEdgeTriangulator(new Point3D(0, 0, 0), size);
                geometry = et.triangulate();
                Transform3DGroup group = new Transform3DGroup();
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(1, 0, 0), 90)));
                group.Children.Add(new TranslateTransform3D(new Vector3D(box.Center.X, box.Center.Y, box.Center.Z)));
                Vector3D translation = new Vector3D(0, 0, box.Size.Z / 2.0 + et.Size.Y / 2.0);
                group.Children.Add(new TranslateTransform3D(translation));
                transform = group;
            }
            return result;
        }


        /// <summary>
        /// Mirrors the front: the turn about -X points the edge's Y axis to -Z. The negated offset
        /// then places the edge at Z = Center.Z - (Size.Z/2 + edge Y/2).
        /// </summary>
        private bool IsEdgeGeometryRear(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null; transform = null;
            bool result = !checkSite(box.ClosedSides, EBoxSide.Rear);
            if (result)
            {
                Vector3D size = new Vector3D(box.Size.X, this.EdgeHeight, box.Size.Y);
                EdgeTriangulator et = getEdgeTriangulator(new Point3D(0, 0, 0), size);
                geometry = et.triangulate();
                Transform3DGroup group = new Transform3DGroup();
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(-1, 0, 0), 90)));
                group.Children.Add(new TranslateTransform3D(new Vector3D(box.Center.X, box.Center.Y, box.Center.Z)));
                Vector3D translation = new Vector3D(0, 0, box.Size.Z / 2.0 + et.Size.Y / 2.0);
                translation.Negate();
                group.Children.Add(new TranslateTransform3D(translation));
                transform = group;
            }
            return result;
        }

        /// <summary>
        /// Uses box.Size.Z as the edge width because this side spans the depth. Turning +90° about
        /// Y and then +90° about Z carries the edge's X onto -Z, its Y onto -X and its Z onto +Y.
        /// The negated X offset then puts the edge against the face at X = -Size.X/2.
        /// </summary>
        private bool IsEdgeGeometryLeft(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null; transform = null;
            bool result = !checkSite(box.ClosedSides, EBoxSide.Left);
            if (result)
            {
                Vector3D size = new Vector3D(box.Size.Z, this.EdgeHeight, box.Size.Y);
                EdgeTriangulator et = getEdgeTriangulator(new Point3D(0, 0, 0), size);
                geometry = et.triangulate();
                Transform3DGroup group = new Transform3DGroup();
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 1, 0), 90)));
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 0, 1), 90)));
                group.Children.Add(new TranslateTransform3D(new Vector3D(box.Center.X, box.Center.Y, box.Center.Z)));
                Vector3D translation = new Vector3D(box.Size.X / 2.0 + et.Size.Y / 2.0, 0.0, 0.0);
                translation.Negate();
                group.Children.Add(new TranslateTransform3D(translation));
                transform = group;
            }
            return result;
        }

        /// <summary>
        /// Same as the left side, except the second turn is about -Z, so the edge's Y maps onto +X
        /// and the positive offset places it beyond X = +Size.X/2.
        /// </summary>
        private bool IsEdgeGeometryRight(BoxTriangulator box, out MeshGeometry3D geometry, out Transform3D transform)
        {
            geometry = null; transform = null;
            bool result = !checkSite(box.ClosedSides, EBoxSide.Right);
            if (result)
            {
                Vector3D size = new Vector3D(box.Size.Z, this.EdgeHeight, box.Size.Y);
                EdgeTriangulator et = getEdgeTriangulator(new Point3D(0, 0, 0), size);
                geometry = et.triangulate();
                Transform3DGroup group = new Transform3DGroup();
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 1, 0), 90)));
                group.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 0, -1), 90)));
                group.Children.Add(new TranslateTransform3D(new Vector3D(box.Center.X, box.Center.Y, box.Center.Z)));
                Vector3D translation = new Vector3D(box.Size.X / 2.0 + et.Size.Y / 2.0, 0.0, 0.0);
                group.Children.Add(new TranslateTransform3D(translation));
                transform = group;
            }
            return result;
        }

        /// <summary>
        /// Frequency is x/z truncated, with a floor of 1: x 3 and z 1 give 3, while x 0.5 and z 1
        /// give 1. Slices is ten per frequency step, so 3 gives 30.
        /// </summary>
        private MeshEdge getEdge(double x, double z)
        {
            MeshEdge result = new MeshEdge();
            result.Frequency = Math.Max(1, (int)((2 * x) / (z * 2)));
            result.Slices = (int)(10 * result.Frequency);
            result.Width = x;
            result.Height = this.EdgeHeight;
            result.Depth = z;
            result.AutoRefresh = true;
            return result;
        }

        /// <summary>
        /// Creates an edge triangulator for the given center and size
        /// </summary>
        private EdgeTriangulator getEdgeTriangulator(Point3D center, Vector3D size)
        {
            // Segment counts are ten per unit of size, truncated, with minimums of 5 along X and 1
            // along Y and Z. For example, size (1.25, 0.1, 3) gives 12, 1 and 30, and an X of 0.3
            // is raised to 5.
            EdgeTriangulator result = new EdgeTriangulator(center, size, Math.Max((int)(size.X * 10), 5), Math.Max((int)(size.Y * 10), 1), Math.Max((int)(size.Z * 10), 1));
            // Closes every face of the edge except Right.
            result.ClosedSides = EBoxSide.Top | EBoxSide.Bottom | EBoxSide.Front | EBoxSide.Rear | EBoxSide.Left;
            return result;
        }

        private bool checkSite(EBoxSide sides, EBoxSide side)
        {
            // True when side shares any bit with sides; for single-flag sides this agrees with the
            // exact-match test in BoxTriangulator.
            return ((sides & side) != 0);
        }
        #endregion
    }
}
