/*
 * Supplies a cylinder triangle mesh whose size comes from the Radius and Length dependency
 * properties, both defaulting to 0. On a rebuild, Triangulate empties the supplied collections and
 * fills them from a Petzold.Media3D CylinderMesh configured with those values.
 */
using SOLRITO.Contracts;
using SOLRITO.Graphic3D.Mesh;
using System.Windows;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    /// <summary>
    /// 柱体Mesh
    /// </summary>
    internal class CylinderMesh : MeshGeneratorBase, IMesh
    {
        /// <summary>
        /// 半径
        /// </summary>
        public static DependencyProperty RadiusProperty = AHDBObject.Register<double, CylinderMesh>(
                     nameof(Radius), 0, PropertyChanged);

        /// <summary>
        /// 半径
        /// </summary>
        public double Radius { get => (double)GetValue(RadiusProperty); set => SetValue(RadiusProperty, value); }

        /// <summary>
        /// 高度，长度
        /// </summary>
        public static DependencyProperty LengthProperty = AHDBObject.Register<double, CylinderMesh>(
                     nameof(Length), 0, PropertyChanged);

        /// <summary>
        /// 高度，长度
        /// </summary>
        public double Length { get => (double)GetValue(LengthProperty); set => SetValue(LengthProperty, value); }

        /// <summary>
        /// 创建实例
        /// </summary>
        protected override System.Windows.Freezable CreateInstanceCore()
        {
            // Freezable creates its clones through this method, so it must return this same type.
            return new CylinderMesh();
        }

        /// <summary>
        /// 三角网刷新
        /// </summary>
        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices,
                                            Vector3DCollection normals, System.Windows.Media.Int32Collection indices,
                                            System.Windows.Media.PointCollection textures)
        {
            // All four collections are emptied first, so each rebuild replaces the previous
            // cylinder instead of appending to it.
            vertices.Clear();
            indices.Clear();
            normals.Clear();
            textures.Clear();

            Petzold.Media3D.CylinderMesh mesh = new Petzold.Media3D.CylinderMesh();

            // Radius and Length are read at rebuild time, so the generated geometry follows the
            // current property values.
            mesh.Radius = Radius;

            mesh.Length = Length;

            AddGeometry(mesh.Geometry, null, vertices, normals, indices, textures);
        }
    }
}
