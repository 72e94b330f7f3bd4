using SOLRITO.Contracts;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using SOLRITO.Graphic3D.Mesh;

namespace SOLRITO.Graphic3D
{
    /// <summary>
    /// Closed box centred on the origin: Width along X, Height along Y, Depth along Z. The steel
    /// shear heads are built from these blocks.
    /// </summary>
    internal class MeshBox : MeshGeneratorBase
    {
        public static DependencyProperty WidthProperty = AHDBObject.Register<double, MeshBox>(nameof(Width), 0, PropertyChanged);
        public double Width { get => (double)GetValue(WidthProperty); set => SetValue(WidthProperty, value); }

        public static DependencyProperty HeightProperty = AHDBObject.Register<double, MeshBox>(nameof(Height), 0, PropertyChanged);
        public double Height { get => (double)GetValue(HeightProperty); set => SetValue(HeightProperty, value); }

        public static DependencyProperty DepthProperty = AHDBObject.Register<double, MeshBox>(nameof(Depth), 0, PropertyChanged);
        public double Depth { get => (double)GetValue(DepthProperty); set => SetValue(DepthProperty, value); }

        protected override Freezable CreateInstanceCore()
        {
            return new MeshBox();
        }

        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();

            new BoxTriangulator(new Point3D(0, 0, 0), new Vector3D(Width, Height, Depth)).triangulate(vertices, normals, indices, textures);
        }
    }
}
