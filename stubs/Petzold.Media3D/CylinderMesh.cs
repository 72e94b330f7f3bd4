// Stand-in for Petzold.Media3D: CylinderMesh, a closed cylinder of Radius round the Y axis, Length long, centred on the origin.
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    public class CylinderMesh : MeshGeneratorBase
    {
        public static readonly DependencyProperty LengthProperty =
            DependencyProperty.Register("Length", typeof(double), typeof(CylinderMesh), new PropertyMetadata(1.0, PropertyChanged));

        public static readonly DependencyProperty RadiusProperty =
            DependencyProperty.Register("Radius", typeof(double), typeof(CylinderMesh), new PropertyMetadata(1.0, PropertyChanged));

        private const int Slices = 36;

        public CylinderMesh()
        {
            PropertyChanged(new DependencyPropertyChangedEventArgs());
        }

        public double Length
        {
            get => (double)GetValue(LengthProperty);
            set => SetValue(LengthProperty, value);
        }

        public double Radius
        {
            get => (double)GetValue(RadiusProperty);
            set => SetValue(RadiusProperty, value);
        }

        protected override void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices,
            Vector3DCollection normals, Int32Collection indices, PointCollection textures)
        {
            vertices.Clear();
            normals.Clear();
            indices.Clear();
            textures.Clear();
            Cylinder.AddCylinder(new Point3D(0, Length / 2, 0), new Point3D(0, -Length / 2, 0), Radius, Radius, Slices, 1,
                vertices, normals, indices, textures);
        }

        protected override Freezable CreateInstanceCore()
        {
            return new CylinderMesh();
        }
    }
}
