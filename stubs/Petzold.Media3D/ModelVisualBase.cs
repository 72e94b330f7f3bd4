// Stand-in for Petzold.Media3D: ModelVisualBase, a ModelVisual3D showing one GeometryModel3D whose mesh Triangulate fills.
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    public abstract class ModelVisualBase : ModelVisual3D
    {
        public static readonly DependencyProperty MaterialProperty =
            DependencyProperty.Register("Material", typeof(Material), typeof(ModelVisualBase), new PropertyMetadata(null, MaterialChanged));

        public static readonly DependencyProperty BackMaterialProperty =
            DependencyProperty.Register("BackMaterial", typeof(Material), typeof(ModelVisualBase), new PropertyMetadata(null, MaterialChanged));

        private readonly GeometryModel3D m_model = new GeometryModel3D { Geometry = new MeshGeometry3D() };

        protected ModelVisualBase()
        {
            Content = m_model;
        }

        public Material Material
        {
            get => (Material)GetValue(MaterialProperty);
            set => SetValue(MaterialProperty, value);
        }

        public Material BackMaterial
        {
            get => (Material)GetValue(BackMaterialProperty);
            set => SetValue(BackMaterialProperty, value);
        }

        public MeshGeometry3D Geometry => (MeshGeometry3D)m_model.Geometry;

        private static void MaterialChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
            var visual = (ModelVisualBase)obj;
            visual.m_model.Material = visual.Material;
            visual.m_model.BackMaterial = visual.BackMaterial;
        }

        protected static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
        {
            (obj as ModelVisualBase).PropertyChanged(args);
        }

        protected virtual void PropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            Mesh.Rebuild(Geometry, (vertices, normals, indices, textures) => Triangulate(args, vertices, normals, indices, textures));
        }

        protected abstract void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures);
    }
}
