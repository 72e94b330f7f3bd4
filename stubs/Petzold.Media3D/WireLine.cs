// Stand-in for Petzold.Media3D: WireLine, a 3D line from Point1 to Point2 of a Thickness in pixels; the stand-in keeps its values and draws nothing.
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    /// <summary>
    /// Derives from ModelVisual3D here, not from Petzold.Media3D's WireBase, which declares
    /// Thickness and Color there.
    /// </summary>
    public class WireLine : ModelVisual3D
    {
        public static readonly DependencyProperty Point1Property =
            DependencyProperty.Register("Point1", typeof(Point3D), typeof(WireLine), new PropertyMetadata(new Point3D()));

        public static readonly DependencyProperty Point2Property =
            DependencyProperty.Register("Point2", typeof(Point3D), typeof(WireLine), new PropertyMetadata(new Point3D()));

        public static readonly DependencyProperty ThicknessProperty =
            DependencyProperty.Register("Thickness", typeof(double), typeof(WireLine), new PropertyMetadata(1.0));

        public static readonly DependencyProperty ColorProperty =
            DependencyProperty.Register("Color", typeof(Color), typeof(WireLine), new PropertyMetadata(Colors.Black));

        public Point3D Point1 { get => (Point3D)GetValue(Point1Property); set => SetValue(Point1Property, value); }

        public Point3D Point2 { get => (Point3D)GetValue(Point2Property); set => SetValue(Point2Property, value); }

        public double Thickness { get => (double)GetValue(ThicknessProperty); set => SetValue(ThicknessProperty, value); }

        public Color Color { get => (Color)GetValue(ColorProperty); set => SetValue(ColorProperty, value); }
    }
}
