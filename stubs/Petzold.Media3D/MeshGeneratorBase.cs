// Stand-in for Petzold.Media3D: MeshGeneratorBase, a Freezable that rebuilds its MeshGeometry3D when a property changes.
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    public abstract class MeshGeneratorBase : Animatable
    {
        private static readonly DependencyPropertyKey GeometryKey =
            DependencyProperty.RegisterReadOnly("Geometry", typeof(MeshGeometry3D), typeof(MeshGeneratorBase),
                new PropertyMetadata(new MeshGeometry3D()));

        public static readonly DependencyProperty GeometryProperty = GeometryKey.DependencyProperty;

        protected MeshGeneratorBase()
        {
            Geometry = new MeshGeometry3D();
        }

        public MeshGeometry3D Geometry
        {
            get => (MeshGeometry3D)GetValue(GeometryProperty);
            protected set => SetValue(GeometryKey, value);
        }

        protected static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
            (obj as MeshGeneratorBase).PropertyChanged(args);
        }

        protected virtual void PropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            Mesh.Rebuild(Geometry, (vertices, normals, indices, textures) => Triangulate(args, vertices, normals, indices, textures));
        }

        protected abstract void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures);
    }
}
