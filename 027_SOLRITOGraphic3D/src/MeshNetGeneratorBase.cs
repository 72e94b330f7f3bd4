/*
 * Base for meshes whose surface comes from a net generator that reports the end of each run
 * through its Finished event. Each non-geometry property change is buffered. While auto-refresh is
 * on, a change cancels the current run, lets the subclass set the contour and step distance, and
 * starts the generator again. When a run succeeds, the buffered change is passed to the base class
 * handler and Triangulated is raised; on errors or an empty result the subclass may adjust the
 * generator and retry. Openings are kept as polygon lists whose count is mirrored in a dependency
 * property, and static helpers build flat-shaded triangles and quads or append whole geometries to
 * the current mesh.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Threading;
using SellaVia.Math;
using SellaVia.NetGen;
using Petzold.Media3D;

namespace SOLRITO.Graphic3D
{
    public abstract class MeshNetGeneratorBase : MeshGeneratorBase, IMesh
    {
        /// <summary>
        /// The single generator used by every refresh; created in the constructor and restarted
        /// from OnPropertyChanged and netGen_Finished.
        /// </summary>
        protected INetGen netGen;
        /// <summary>
        /// Registered with default 0 and the Validate callback, so a negative count is rejected;
        /// Count has a private setter, so only the opening methods below change it.
        /// </summary>
        public static readonly DependencyProperty OpeningsCountProperty =
            DependencyProperty.Register("OpeningsCount", typeof(int), typeof(MeshNetGeneratorBase),
                new PropertyMetadata(0, PropertyChanged), Validate);


        #region Properties

        public int Count
        {
            get => (int)GetValue(OpeningsCountProperty);
            private set => SetValue(OpeningsCountProperty, value);
        }

        #endregion

        /// <summary>
        /// Args of the most recent non-Geometry property change; replayed when AutoRefresh is
        /// switched on and handed to the base handler after a successful run.
        /// </summary>
        private DependencyPropertyChangedEventArgs buffer;
        /// <summary>
        /// Set to true after each successful triangulation; no code in this class resets it.
        /// </summary>
        public bool SupportsCancelPending { get; set; }
        private bool autoRefresh;
        /// <summary>
        /// Switching from false to true replays the buffered change, so edits made while
        /// auto-refresh was off lead to one new run; assigning the current value again does
        /// nothing.
        /// </summary>
        public bool AutoRefresh
        {
            get { return this.autoRefresh; }
            set
            {
                if (this.autoRefresh != value)
                {
                    this.autoRefresh = value;
                    if (value)
                    {
                        OnPropertyChanged(buffer);
                    }

                }
            }
        }
        /// <summary>
        /// Subclass hook that loads the generator's contour from the change args; called before
        /// setStepDistance on every refresh.
        /// </summary>
        protected abstract void setContour(DependencyPropertyChangedEventArgs e);

        protected abstract void setStepDistance(INetGen netGenerator);
        /// <summary>
        /// Called when a run ends with errors or zero triangle indices; returning true restarts the
        /// generator, returning false leaves the mesh unchanged and Triangulated unraised.
        /// </summary>
        protected abstract bool avoidTriangulationError(INetGen netGenerator);

        protected List<List<PointD>> openings = new List<List<PointD>>();
        public event TriangulatedEventHandler Triangulated;

        /// <summary>
        /// The generator is given DoEvents as a callback, Finished is subscribed before any start,
        /// and the step distance starts at 2 until setStepDistance sets it for a run.
        /// </summary>
        protected MeshNetGeneratorBase()
        {
            this.netGen = NetGenFactory.GetNewNetGen(DoEvents);
            this.netGen.Finished += this.netGen_Finished;
            this.netGen.StepDistance = 2;
        }

        #region Methods

        /// <summary>
        /// Builds a one-triangle mesh with its own three vertices, so the face is flat-shaded.
        /// showsFront false swaps a and c, which reverses the winding and so the side WPF treats as
        /// front; the normal is computed from the stored order and flips with it.
        /// </summary>
        public static MeshGeometry3D createTriangel(Point3D a, Point3D b, Point3D c, bool showsFront)
        {
            MeshGeometry3D geometry = new MeshGeometry3D();
            geometry.Positions.Add(showsFront ? a : c);
            geometry.Positions.Add(b);
            geometry.Positions.Add(showsFront ? c : a);
            var normal = CalculateNormal(geometry.Positions[0], geometry.Positions[1], geometry.Positions[2]);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.TriangleIndices.Add(0);
            geometry.TriangleIndices.Add(1);
            geometry.TriangleIndices.Add(2);
            return geometry;
        }

        /// <summary>
        /// Same as the standalone overload but appends to the caller's collections; indices start
        /// at the vertex count read first, so with 9 vertices already present the triangle uses 9,
        /// 10 and 11.
        /// </summary>
        public static void createTriangel(Point3D a, Point3D b, Point3D c, bool showsFront, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            int index = vertices.Count;
            vertices.Add(showsFront ? a : c);
            vertices.Add(b);
            vertices.Add(showsFront ? c : a);
            var normal = CalculateNormal(vertices[index+0], vertices[index + 1], vertices[index + 2]);
            normals.Add(normal);
            normals.Add(normal);
            normals.Add(normal);
            indices.Add(index + 0);
            indices.Add(index + 1);
            indices.Add(index + 2);
        }
        /// <summary>
        /// Two triangles (a, b, c) and (c, d, a) with six unshared vertices and one normal per
        /// triangle; showsFront false yields (c, b, a) and (a, d, c).
        /// </summary>
        public static MeshGeometry3D createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, bool showsFront)
        {
            MeshGeometry3D geometry = new MeshGeometry3D();
            geometry.Positions.Add(showsFront ? a : c);
            geometry.Positions.Add(b);
            geometry.Positions.Add(showsFront ? c : a);
            var normal = CalculateNormal(geometry.Positions[0], geometry.Positions[1], geometry.Positions[2]);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.Positions.Add(showsFront ? c : a);
            geometry.Positions.Add(d);
            geometry.Positions.Add(showsFront ? a : c);
            normal = CalculateNormal(geometry.Positions[3], geometry.Positions[4], geometry.Positions[5]);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.Normals.Add(normal);
            geometry.TriangleIndices.Add(0);
            geometry.TriangleIndices.Add(1);
            geometry.TriangleIndices.Add(2);
            geometry.TriangleIndices.Add(3);
            geometry.TriangleIndices.Add(4);
            geometry.TriangleIndices.Add(5);
            return geometry;
        }
        /// <summary>
        /// Appending form of createRectangle; all six indices are offset by the vertex count read
        /// before the first Add.
        /// </summary>
        public static void createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, bool showsFront, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            int index = vertices.Count;
            vertices.Add(showsFront ? a : c);
            vertices.Add(b);
            vertices.Add(showsFront ? c : a);
            var normal = CalculateNormal(vertices[index+0], vertices[index + 1], vertices[index + 2]);
            normals.Add(normal);
            normals.Add(normal);
            normals.Add(normal);
            vertices.Add(showsFront ? c : a);
            vertices.Add(d);
            vertices.Add(showsFront ? a : c);
            normal = CalculateNormal(vertices[index + 3], vertices[index + 4], vertices[index + 5]);
            normals.Add(normal);
            normals.Add(normal);
            normals.Add(normal);
            indices.Add(index + 0);
            indices.Add(index + 1);
            indices.Add(index + 2);
            indices.Add(index + 3);
            indices.Add(index + 4);
            indices.Add(index + 5);
        }

        /// <summary>
        /// Barycentric test: u and v measure P along AC and AB from A, and P is inside when both
        /// are positive and their sum is below 1, so points on an edge or corner give false.
        /// Example: A=(0,0,0), B=(0,1,0), C=(1,0,0), P=(0.25,0.25,0) gives u=0.25, v=0.25, sum 0.5,
        /// hence true.
        /// </summary>
        private static bool isPointinTriangle(Point3D P, Point3D A, Point3D B, Point3D C)
        {
            var v0 = C - A;
            var v1 = B - A;
            var v2 = P - A;
            var dot00 = Vector3D.DotProduct(v0, v0);
            var dot01 = Vector3D.DotProduct(v0, v1);
            var dot02 = Vector3D.DotProduct(v0, v2);
            var dot11 = Vector3D.DotProduct(v1, v1);
            var dot12 = Vector3D.DotProduct(v1, v2);
            var invDenom = 1 / (dot00 * dot11 - dot01 * dot01);
            var u = (dot11 * dot02 - dot01 * dot12) * invDenom;
            var v = (dot00 * dot12 - dot01 * dot02) * invDenom;
            return (u > 0) && (v > 0) && (u + v < 1);
        }

        /// <summary>
        /// Cross product of p0→p1 and p1→p2 by the right-hand rule on the vertex order; it is not
        /// normalized, so its length is twice the triangle's area.
        /// </summary>
        private static Vector3D CalculateNormal(Point3D p0, Point3D p1, Point3D p2)
        {
            Vector3D v0 = new Vector3D(p1.X - p0.X, p1.Y - p0.Y, p1.Z - p0.Z);
            Vector3D v1 = new Vector3D(p2.X - p1.X, p2.Y - p1.Y, p2.Z - p1.Z);
            return Vector3D.CrossProduct(v0, v1);
        }

        /// <summary>
        /// True when p1 and p2 lie on the same side of line ab, judged by whether their cross
        /// products with ab point the same way; a point on the line counts as the same side.
        /// </summary>
        private static bool sameSide(Point3D p1, Point3D p2, Point3D a, Point3D b)
        {
            var cp1 = Vector3D.CrossProduct(b - a, p1 - a);
            var cp2 = Vector3D.CrossProduct(b - a, p2 - a);
            return Vector3D.DotProduct(cp1, cp2) >= 0;
        }

        /// <summary>
        /// Validation for OpeningsCount: any non-negative int is accepted.
        /// </summary>
        private static bool Validate(object obj)
        {
            int division = (int)obj;

            return division >= 0;
        }

        /// <summary>
        /// Indices of the added mesh are shifted by the vertex count taken before appending, so its
        /// index 0 becomes that count. A null transform copies positions and normals unchanged;
        /// texture coordinates are copied as they are in both cases. A null geometry adds nothing.
        /// </summary>
        protected void AddGeometry(MeshGeometry3D geometry, Transform3D transform, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            if (geometry == null) return;
            int currentIndexBuffer = vertices.Count;

            foreach (Point3D v in geometry.Positions)
            {
                if (transform != null)
                {
                    vertices.Add(transform.Transform(v));
                }
                else
                {
                    vertices.Add(v);
                }
            }

            foreach (Vector3D v in geometry.Normals)
            {
                if (transform != null)
                {
                    normals.Add(transform.Transform(v));
                }
                else
                {
                    normals.Add(v);
                }
            }

            foreach (int i in geometry.TriangleIndices)
            {
                indices.Add(currentIndexBuffer + i);
            }

            foreach (Point p in geometry.TextureCoordinates)
            {
                textures.Add(p);
            }
        }

        public void AddGeometry(MeshGeometry3D geometry, Transform3D transform)
        {
            if (geometry == null)
            {
                throw new ArgumentNullException(nameof(geometry));
            }
            else
            {
                MeshGeometry3D mesh = this.Geometry;

                // Each collection is detached from the mesh before appending so the mesh does not
                // react to every single Add; all four are reattached once filled.
                var currentMeshGeometryPositions = mesh.Positions;
                mesh.Positions = null;
                var currentMeshGeometryNormals = mesh.Normals;
                mesh.Normals = null;
                var currentMeshGeometryTriangleIndices = mesh.TriangleIndices;
                mesh.TriangleIndices = null;
                var currentMeshGeometryTextureCoordinates = mesh.TextureCoordinates;
                mesh.TextureCoordinates = null;

                this.AddGeometry(geometry, transform, currentMeshGeometryPositions, currentMeshGeometryNormals,
                    currentMeshGeometryTriangleIndices, currentMeshGeometryTextureCoordinates);

                mesh.TextureCoordinates = currentMeshGeometryTextureCoordinates;
                mesh.TriangleIndices = currentMeshGeometryTriangleIndices;
                mesh.Normals = currentMeshGeometryNormals;
                mesh.Positions = currentMeshGeometryPositions;
            }
        }

        /// <summary>
        /// Does nothing unless both arrays are non-null, non-empty and of equal length; each
        /// geometry is paired with the transform at the same index, and null geometries are
        /// skipped.
        /// </summary>
        public void AddGeometry(MeshGeometry3D[] geometry, Transform3D[] transforms)
        {
            if (geometry != null && geometry.Length > 0 && transforms != null && transforms.Length > 0 && geometry.Length == transforms.Length)
            {
                MeshGeometry3D mesh = this.Geometry;

                var currentMeshGeometryPositions = mesh.Positions;
                mesh.Positions = null;
                var currentMeshGeometryNormals = mesh.Normals;
                mesh.Normals = null;
                var currentMeshGeometryTriangleIndices = mesh.TriangleIndices;
                mesh.TriangleIndices = null;
                var currentMeshGeometryTextureCoordinates = mesh.TextureCoordinates;
                mesh.TextureCoordinates = null;

                for (int i = 0; i < geometry.Length; i++)
                {
                    this.AddGeometry(geometry[i], transforms[i], currentMeshGeometryPositions, currentMeshGeometryNormals,
                    currentMeshGeometryTriangleIndices, currentMeshGeometryTextureCoordinates);
                }

                mesh.TextureCoordinates = currentMeshGeometryTextureCoordinates;
                mesh.TriangleIndices = currentMeshGeometryTriangleIndices;
                mesh.Normals = currentMeshGeometryNormals;
                mesh.Positions = currentMeshGeometryPositions;
            }
        }
        #region ****************** Opening
        /// <summary>
        /// Every change to the openings list is followed by setting Count, keeping the dependency
        /// property equal to the list size.
        /// </summary>
        public virtual void OpeningsAdd(List<PointD> opening)
        {
            this.openings.Add(opening);
            this.Count = this.openings.Count;
        }
        /// <summary>
        /// List&lt;PointD&gt; compares by reference, so only that exact list instance is removed;
        /// if it is absent, the list and Count stay as they were.
        /// </summary>
        public virtual void OpeningsRemove(List<PointD> opening)
        {
            this.openings.Remove(opening);
            this.Count = this.openings.Count;
        }
        /// <summary>
        /// RemoveAt throws ArgumentOutOfRangeException for an index outside 0 to Count-1.
        /// </summary>
        public void OpeningsRemove(int index)
        {
            this.openings.RemoveAt(index);
            this.Count = this.openings.Count;
        }
        public void OpeningsClear()
        {
            this.openings.Clear();
            this.Count = this.openings.Count;
        }


        #endregion

        #endregion

        /// <summary>
        /// Changes to GeometryProperty are ignored, so publishing a result does not restart the
        /// generator; every other change is buffered even while auto-refresh is off.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {

            if (e.Property != GeometryProperty)
            {
                this.buffer = e;
                if (this.autoRefresh)
                {
                    // Any run in progress is cancelled before the generator is reconfigured;
                    // netGen_Finished ignores runs flagged IsCanceled.
                    this.netGen.Cancel();
                    if (e.NewValue == null && e.NewValue == null)
                    {
                        return;
                    }
                    // Contour first, then step distance, then start; this order is kept on every
                    // refresh.
                    this.setContour(e);
                    this.setStepDistance(this.netGen);
                    this.netGen.Start();
                }
            }
        }
        protected virtual void netGen_Finished(object sender, EventArgs e)
        {
            // A cancelled run ends here without touching the mesh or raising Triangulated.
            if (this.netGen.IsCanceled == false)
            {
                if (this.netGen.HasErrors == true || this.netGen.TraingleIndices.Count == 0)
                {
                    if (this.avoidTriangulationError(this.netGen))
                    {
                        this.netGen.Start();
                        return;
                    }
                }
                else
                {
                    // autoRefresh is cleared around the base call, so any non-geometry change
                    // raised while it runs is only buffered and does not cancel and restart the
                    // generator; the previous value is restored afterwards.
                    this.SupportsCancelPending = true;
                    bool a = this.autoRefresh;
                    this.autoRefresh = false;
                    base.OnPropertyChanged(this.buffer);
                    this.autoRefresh = a;
                    // Raised only after an uncancelled, error-free run with triangles, once the
                    // base handler has returned.
                    if (this.Triangulated != null) this.Triangulated.Invoke(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invokes an empty delegate at Background priority and waits for it, which lets the
        /// dispatcher first process work queued at higher priority; without a current Application
        /// it returns at once.
        /// </summary>
        protected void DoEvents()
        {
            if (Application.Current != null) Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, new ThreadStart(delegate { }));
        }

        /// <summary>
        /// Explicit IMesh implementation exposing the base Geometry as read-only.
        /// </summary>
        MeshGeometry3D IMesh.Geometry
        {
            get { return base.Geometry; }
        }
    }
}
