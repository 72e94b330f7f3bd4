// Stand-in for _3DTools: Trackport3D, a Viewport3D host that shows added models under a camera; mouse tracking is left out.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace _3DTools
{
    public enum ViewMode
    {
        Trackball,
        PanZoom
    }

    public class Trackball
    {
        public enum View
        {
            Axonometric
        }
    }

    /// <summary>
    /// Has no points and draws nothing, unlike 3DTools, whose ScreenSpaceLines3D renders its Points
    /// in its Color as lines of constant screen thickness.
    /// </summary>
    public class ScreenSpaceLines3D : ModelVisual3D
    {
        public Color Color { get; set; } = Colors.White;
    }

    public class Trackport3D : UserControl
    {
        private readonly Model3DGroup m_models = new Model3DGroup();
        private readonly PerspectiveCamera m_camera = new PerspectiveCamera { FieldOfView = 45 };

        public Trackport3D()
        {
            var viewport = new Viewport3D { Camera = m_camera };
            viewport.Children.Add(new ModelVisual3D { Content = m_models });
            viewport.Children.Add(WireFrame);
            Content = viewport;
        }

        public ScreenSpaceLines3D WireFrame { get; } = new ScreenSpaceLines3D();

        public ViewMode ViewMode { get; set; } = ViewMode.Trackball;

        public Brush BackgroundColor
        {
            get => Background;
            set => Background = value;
        }

        public void Add(Model3D model)
        {
            m_models.Children.Add(model);
        }

        public void Remove(Model3D model)
        {
            m_models.Children.Remove(model);
        }

        /// <summary>Looks at the models' centre along (-1, -1, -1) from a distance of twice their size.</summary>
        public void SetViewPosition(Trackball.View view)
        {
            Rect3D bounds = m_models.Bounds;
            Point3D centre = bounds.IsEmpty ? new Point3D() : new Point3D(bounds.X + bounds.SizeX / 2, bounds.Y + bounds.SizeY / 2, bounds.Z + bounds.SizeZ / 2);
            double distance = bounds.IsEmpty ? 10 : 2 * new Vector3D(bounds.SizeX, bounds.SizeY, bounds.SizeZ).Length;
            var direction = new Vector3D(-1, -1, -1);
            direction.Normalize();
            m_camera.Position = centre - direction * distance;
            m_camera.LookDirection = direction * distance;
            m_camera.UpDirection = new Vector3D(0, 1, 0);
        }
    }
}
