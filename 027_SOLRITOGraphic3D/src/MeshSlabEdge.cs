/*
 * Builds a wavy slab edge as one mesh of three grids: a front face at z = Depth/2, a back face at
 * z = -Depth/2 and a top surface spanning the depth. Width runs along x and Height along y. On
 * each face only the top row is shifted by a cosine wave with Frequency periods across the width,
 * and the top surface carries the same shift so its rows meet both faces' top edges. Slices
 * divides the width, Stacks the faces' height and Layers the depth, and each grid cell becomes two
 * triangles.
 */
namespace SOLRITO.Graphic3D {
    using System;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Media.Media3D;
    using Petzold.Media3D;

    public class MeshSlabEdge : MeshGeneratorBase {
        private GeometryModel3D geometryModell = new GeometryModel3D();
        private MeshGeometry3D geometry = new MeshGeometry3D();


        public static readonly DependencyProperty DepthProperty =
            DependencyProperty.Register("Depth", typeof(double), typeof(MeshSlabEdge),
                new PropertyMetadata(1.0,
                                new PropertyChangedCallback(PropertyChanged)
                                )
                        );
        public static readonly DependencyProperty WidthProperty =
            DependencyProperty.Register("Width", typeof(double), typeof(MeshSlabEdge),
                new PropertyMetadata(5.0,
                                new PropertyChangedCallback(PropertyChanged)
                                )
                        );

        /// <summary>
        /// Registered under the name "MaxHeight" while the CLR wrapper is Height; defaults across
        /// the properties are Depth 1, Width 5 and Height 0.25.
        /// </summary>
        public static readonly DependencyProperty HeightProperty =
            DependencyProperty.Register("MaxHeight", typeof(double), typeof(MeshSlabEdge),
                new PropertyMetadata(0.25,
                                new PropertyChangedCallback(PropertyChanged)
                                )
                        );

        /// <summary>
        /// Stacks, Slices and Layers use ValidateDivisions, so each stays at least 1 and the
        /// divisions by them in Triangulate never divide by zero.
        /// </summary>
        public static readonly DependencyProperty StacksProperty =
            DependencyProperty.Register("Stacks", typeof(int), typeof(MeshSlabEdge),
                new PropertyMetadata(1,
                                new PropertyChangedCallback(PropertyChanged)
                                ), new ValidateValueCallback(ValidateDivisions)
                        );
        public static readonly DependencyProperty SlicesProperty =
            DependencyProperty.Register("Slices", typeof(int), typeof(MeshSlabEdge),
                new PropertyMetadata(50,
                                new PropertyChangedCallback(PropertyChanged)
                                ), new ValidateValueCallback(ValidateDivisions)
                        );
        public static readonly DependencyProperty LayersProperty =
            DependencyProperty.Register("Layers", typeof(int), typeof(MeshSlabEdge),
                new PropertyMetadata(1,
                                new PropertyChangedCallback(PropertyChanged)
                                ), new ValidateValueCallback(ValidateDivisions)
                        );
        public static readonly DependencyProperty FrequencyProperty =
            DependencyProperty.Register("Frequency", typeof(double), typeof(MeshSlabEdge),
                new PropertyMetadata(5.0,
                                new PropertyChangedCallback(PropertyChanged)
                                )
                        );

        #region ****   Properties
        public double Depth
        {
            get { return (double)GetValue(DepthProperty); }
            set { SetValue(DepthProperty, value); }
        }
        public double Width
        {
            get { return (double)GetValue(WidthProperty); }
            set { SetValue(WidthProperty, value); }
        }
        public double Height
        {
            get { return (double)GetValue(HeightProperty); }
            set { SetValue(HeightProperty, value); }
        }
        public int Stacks
        {
            get { return (int)GetValue(StacksProperty); }
            set { SetValue(StacksProperty, value); }
        }
        public int Slices
        {
            get { return (int)GetValue(SlicesProperty); }
            set { SetValue(SlicesProperty, value); }
        }
        public int Layers
        {
            get { return (int)GetValue(LayersProperty); }
            set { SetValue(LayersProperty, value); }
        }
        public double Frequency
        {
            get { return (double)GetValue(FrequencyProperty); }
            set { SetValue(FrequencyProperty, value); }
        }
        #endregion
        public MeshSlabEdge() {
            // Calls PropertyChanged once with default event args at construction, before any
            // property has been set.
            PropertyChanged(default(DependencyPropertyChangedEventArgs));
        }

        private static bool ValidateDivisions(object obj) {
            int division = (int)obj;

            return division > 0;
        }
        /// <summary>
        /// All four collections are cleared first, so each call rebuilds the whole mesh.
        /// </summary>
        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures) {
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();

            double latitude, azimuth, z;
            // Used as a quarter-turn phase: on the front face the angle becomes x + π/2 and sin(x
            // + π/2) equals cos(x), so the wave starts at its lowest point at the left edge.
            double latitudeStep = -Math.PI / 2;
            double azimuthStep = 0.0;
            // The factor 0.99 keeps the wave's lowest point, H/2 - 0.99·H = -0.49·H, just above
            // the bottom edge at -H/2 when Stacks is 1; with the default Height 0.25 the top row
            // swings between -0.1225 and 0.3725.
            double circumference = -Height * 0.99;

            int currentVertexBuffer = 0;
            // Outwards.
            currentVertexBuffer = vertices.Count;
            azimuth = Width / 2;
            z = Depth / 2;
            // Front face: (Stacks+1)·(Slices+1) vertices, rows from y = Height/2 down to
            // -Height/2, columns from x = -Width/2 to Width/2.
            for (int i = 0; i <= Stacks; i++) {
                latitude = Height / 2 - i * Height / Stacks;

                for (int j = 0; j <= Slices; j++) {
                    azimuth = -Width / 2 + j * Width / Slices;
                    // With the defaults Slices 50 and Frequency 5, the angle grows by 2π·5/50 per
                    // column: one period every 10 columns, five across the width.
                    azimuthStep = 2.0 * Math.PI / (double)Slices * j * Frequency - latitudeStep;


                    double _latitude = latitude;
                    // Only the first row (i = 0) matches exactly, so only the top edge is waved;
                    // _latitude restores the row value for the next column.
                    if (latitude == Height / 2) {
                        latitude += circumference * Math.Sin(azimuthStep);
                    }

                    Point3D vertex = new Point3D(azimuth, latitude, z);
                    vertices.Add(vertex);
                    // The normal is (0, 0, z), pointing +z here and -z on the back face; it is not
                    // normalized.
                    normals.Add(vertex - new Point3D(azimuth, latitude, 0));
                    textures.Add(new Point((double)j / (double)Slices, (double)i / (double)Stacks));

                    latitude = _latitude;
                }
            }
            // Each cell (i, j) gives triangles (i,j),(i+1,j),(i,j+1) and
            // (i,j+1),(i+1,j),(i+1,j+1). Rows are Slices+1 apart, so with 50 slices cell (0,0)
            // uses 0, 51, 1 and 1, 51, 52, offset by the face's first vertex.
            for (int i = 0; i < Stacks; i++) {
                for (int j = 0; j < Slices; j++) {
                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j + 1);

                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j + 1);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j + 1);
                }
            }
            currentVertexBuffer = vertices.Count;

            // Back face: columns run from +Width/2 to -Width/2, mirrored against the front, so the
            // same index pattern winds the other way and the face looks toward -z.
            z = -Depth / 2;
            for (int i = 0; i <= Stacks; i++) {
                latitude = Height / 2 - i * Height / Stacks;

                for (int j = 0; j <= Slices; j++) {
                    // With the column order reversed and the sign flipped, the shift is
                    // -0.99·Height·cos(2π·(j-Slices)·Frequency/Slices). Because cosine is even,
                    // this equals the front's shift at the same x, so both top edges coincide.
                    azimuthStep = 2.0 * Math.PI / (double)Slices * (j - Slices) * Frequency + latitudeStep;


                    double _latitude = latitude;
                    if (latitude == Height / 2) {
                        latitude -= circumference * Math.Sin(azimuthStep);
                    }
                    azimuth = Width / 2 - j * Width / Slices;

                    Point3D vertex = new Point3D(azimuth, latitude, z);
                    vertices.Add(vertex);
                    normals.Add(vertex - new Point3D(azimuth, latitude, 0));
                    textures.Add(new Point((double)j / (double)Slices, (double)i / (double)Stacks));

                    latitude = _latitude;
                }
            }
            for (int i = 0; i < Stacks; i++) {
                for (int j = 0; j < Slices; j++) {
                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j + 1);

                    indices.Add(currentVertexBuffer + i * (Slices + 1) + j + 1);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (i + 1) * (Slices + 1) + j + 1);
                }
            }
            currentVertexBuffer = vertices.Count;

            // Top surface: Layers+1 rows from z = -Depth/2 to Depth/2, each carrying the front's
            // wave, so its first and last rows lie on the back and front top edges.
            latitude = Height / 2;
            for (int layer = 0; layer <= Layers; layer++) {
                z = -Depth / 2 + layer * Depth / Layers;

                for (int j = 0; j <= Slices; j++) {
                    azimuth = -Width / 2 + j * Width / Slices;
                    azimuthStep = 2.0 * Math.PI / (double)Slices * j * Frequency - latitudeStep;


                    double _latitude = latitude;
                    if (latitude == Height / 2) {
                        latitude += circumference * Math.Sin(azimuthStep);
                    }
                    Point3D vertex = new Point3D(azimuth, latitude, z);
                    vertices.Add(vertex);
                    // The normal is (0, y+1, 0), pointing +y while the waved height stays above
                    // -1; it is not normalized.
                    normals.Add(vertex - new Point3D(azimuth, -1, z));
                    textures.Add(new Point((double)j / (double)Slices, (double)layer / (double)Layers));

                    latitude = _latitude;
                }
            }
            // Same two-triangle pattern as the faces, with layers in place of stacks; the defaults
            // give 3·102 = 306 vertices and 300 triangles in total.
            for (int layer = 0; layer < Layers; layer++) {
                for (int j = 0; j < Slices; j++) {
                    indices.Add(currentVertexBuffer + layer * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (layer + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + layer * (Slices + 1) + j + 1);

                    indices.Add(currentVertexBuffer + layer * (Slices + 1) + j + 1);
                    indices.Add(currentVertexBuffer + (layer + 1) * (Slices + 1) + j);
                    indices.Add(currentVertexBuffer + (layer + 1) * (Slices + 1) + j + 1);
                }
            }


        }
        /// <summary>
        /// Freezable copying needs a fresh instance of this exact type.
        /// </summary>
        protected override Freezable CreateInstanceCore() {
            return new MeshSlabEdge();
        }
    }
}
