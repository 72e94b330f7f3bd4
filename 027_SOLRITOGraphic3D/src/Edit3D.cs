/*
 * Shows text as a flat rectangle in 3D space by painting a TextBlock onto it through a VisualBrush
 * inside a DiffuseMaterial. Each dependency property registers the base change callback. The
 * override below pushes Text, TextHeight and Color into the TextBlock, and it rebuilds the
 * rectangle when the text or height change. Mouse handlers turn the text red while the pointer is
 * over the mesh and set IsEditing from whether a click hit it. The rectangle width is estimated
 * from the character count, not measured from the rendered text.
 */
using Pririra.Contracts;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    internal class Edit3D : AGraphic3DBase
    {
        #region fields

        /// <summary>
        /// The single model added to this visual: its Geometry follows Mesh and its Material wraps
        /// m_brush.
        /// </summary>
        private GeometryModel3D m_geometrie = new GeometryModel3D();

        /// <summary>
        /// Paints whatever Visual is in Control onto the rectangle, so TextBlock changes show in 3D
        /// without replacing the material.
        /// </summary>
        private VisualBrush m_brush = new VisualBrush();

        #endregion fields

        #region properties

        public static readonly DependencyProperty ControlProperty =
            DependencyProperty.Register(nameof(Control), typeof(Visual), typeof(Edit3D),
                new PropertyMetadata(null, AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// Set only in the constructor, to a TextBlock. The text, colour and hover helpers act only
        /// when it is a TextBlock.
        /// </summary>
        public Visual Control
        {
            get => GetValue<Visual>(this, ControlProperty);
            private set => SetValue<Visual>(this, ControlProperty, value);
        }

        public static readonly DependencyProperty MeshProperty =
          DependencyProperty.Register(nameof(Mesh), typeof(MeshGeometry3D), typeof(Edit3D),
              new PropertyMetadata(null, AGraphic3DBase.OnPropertyChanged));

        public MeshGeometry3D Mesh
        {
            get => GetValue<MeshGeometry3D>(this, MeshProperty);
            set => SetValue<MeshGeometry3D>(this, MeshProperty, value);
        }

        /// <summary>
        /// Defaults to an empty string, so an element built without text has no mesh until Text
        /// changes. A dependency property change callback does not fire when the value stays the
        /// same.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
          DependencyProperty.Register(nameof(Text), typeof(string), typeof(Edit3D),
              new PropertyMetadata(string.Empty, AGraphic3DBase.OnPropertyChanged));

        public string Text
        {
            get => GetValue<string>(this, TextProperty);
            set => SetValue<string>(this, TextProperty, value);
        }

        /// <summary>
        /// Used both as the rectangle height and as the assumed width of each character.
        /// </summary>
        public static readonly DependencyProperty TextHeightProperty =
          DependencyProperty.Register(nameof(TextHeight), typeof(double), typeof(Edit3D),
              new PropertyMetadata(16.0, AGraphic3DBase.OnPropertyChanged));

        public double TextHeight
        {
            get => GetValue<double>(this, TextHeightProperty);

            set => SetValue<double>(this, TextHeightProperty, value);
        }

        public static readonly DependencyProperty IsEditingProperty =
          DependencyProperty.Register(nameof(IsEditing), typeof(bool), typeof(Edit3D),
              new PropertyMetadata(false, AGraphic3DBase.OnPropertyChanged));

        public bool IsEditing
        {
            get => GetValue<bool>(this, IsEditingProperty);
            set => SetValue<bool>(this, IsEditingProperty, value);
        }

        public static readonly DependencyProperty ColorProperty =
          DependencyProperty.Register(nameof(Color), typeof(System.Windows.Media.Color), typeof(Edit3D),
              new PropertyMetadata(System.Windows.Media.Colors.Black, AGraphic3DBase.OnPropertyChanged));

        public System.Windows.Media.Color Color
        {
            get => GetValue<System.Windows.Media.Color>(this, ColorProperty);
            set => SetValue<System.Windows.Media.Color>(this, ColorProperty, value);
        }

        /// <summary>
        /// Allows one TextHeight per character: "abc" at height 16 gives 48. Null or empty text
        /// gives 0, which produces a zero-width rectangle.
        /// </summary>
        public double Width
        {
            get
            {
                if (Text != null)
                {
                    return Text.Length * TextHeight;
                }
                return 0;
            }
        }

        #endregion properties

        /// <summary>
        /// The brush is wrapped in the material first. Assigning Control then lets the change
        /// handler point the brush at the new TextBlock.
        /// </summary>
        public Edit3D()
        {
            DiffuseMaterial m = new DiffuseMaterial(m_brush);
            Control = new TextBlock();
            m_geometrie.Material = m;
            Add(m_geometrie);
        }

        /// <summary>
        /// Text is set after the default constructor has finished, so the change handler can fill
        /// the TextBlock and build the mesh.
        /// </summary>
        public Edit3D(string text) : this()
        {
            Text = text;
        }

        /// <summary>
        /// Counts as a hit only when the hit mesh shares this element's Positions collection, and
        /// never while Mesh is null.
        /// </summary>
        protected internal override bool testHit(RayMeshGeometry3DHitTestResult result)
        {
            return result != null && Mesh != null && result.MeshHit.Positions == Mesh.Positions;
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == ControlProperty)
            {
                if (args.NewValue != null)
                {
                    m_brush.Visual = Control;
                }
            }
            else if (args.Property == MeshProperty)
            {
                m_geometrie.Geometry = Mesh;
            }
            else if (args.Property == TextProperty)
            {
                // Text and height changes both refresh the TextBlock and then build a new mesh.
                // The Mesh assignment reaches the MeshProperty branch, which installs the mesh in
                // the model.
                setText(Text);
                Mesh = createMeshGeometrie(Text, TextHeight);
            }
            else if (args.Property == TextHeightProperty)
            {
                setText(Text);
                Mesh = createMeshGeometrie(Text, TextHeight);
            }
            else if (args.Property == ColorProperty)
            {
                setColor(Color);
            }
        }

        protected override void OnMouseMove(object sender, MouseEventArgs args, bool isHit, RayMeshGeometry3DHitTestResult result)
        {
            // Hovering overrides any colour set through Color, and leaving falls back to Color.
            if (Control is TextBlock)
            {
                ((TextBlock)Control).Foreground = isHit ? Brushes.Red : new SolidColorBrush(Color);
            }
        }

        /// <summary>
        /// Every click reaching this element sets IsEditing, so a click that misses the mesh ends
        /// editing.
        /// </summary>
        protected override void OnMouseDown(object sender, MouseButtonEventArgs args, bool isHit, RayMeshGeometry3DHitTestResult result)
        {
            IsEditing = isHit;
        }

        private void setColor(System.Windows.Media.Color color)
        {
            if (Control != null && Control is TextBlock)
            {
                ((TextBlock)Control).Foreground = new SolidColorBrush(color);
            }
        }

        private void setText(string text)
        {
            if (Control is TextBlock)
            {
                ((TextBlock)Control).Text = text;
            }
        }

        /// <summary>
        /// Builds a rectangle centred on the origin in the z = 0 plane. Its width comes from Width,
        /// which reads the Text and TextHeight properties rather than these arguments.
        /// </summary>
        private MeshGeometry3D createMeshGeometrie(string text, double height)
        {
            // Fixed at 1, so each back-face block below always runs.
            int doubleside_Triangle = 1;

            var width = Width;

            var point01 = new Point3D(-width / 2, -height / 2, 0);
            var point02 = new Point3D(-width / 2, height / 2, 0);
            var point03 = new Point3D(width / 2, -height / 2, 0);
            var point04 = new Point3D(width / 2, height / 2, 0);

            MeshGeometry3D mesh = new MeshGeometry3D();

            mesh.Positions = new Point3DCollection();
            mesh.Positions.Add(point01);
            mesh.Positions.Add(point02);
            mesh.Positions.Add(point03);
            mesh.Positions.Add(point04);

            // The four corners are added a second time so the back face can carry its own texture
            // coordinates.
            if (doubleside_Triangle != 0)
            {
                mesh.Positions.Add(point01);
                mesh.Positions.Add(point02);
                mesh.Positions.Add(point03);
                mesh.Positions.Add(point04);
            }

            // Triangles 0-3-1 and 0-2-3 run counterclockwise seen from +Z, which WPF treats as the
            // front. The copies 4-5-7 and 4-7-6 reverse that order so they face -Z.
            mesh.TriangleIndices.Add(0);
            mesh.TriangleIndices.Add(3);
            mesh.TriangleIndices.Add(1);
            mesh.TriangleIndices.Add(0);
            mesh.TriangleIndices.Add(2);
            mesh.TriangleIndices.Add(3);
            if (doubleside_Triangle != 0)
            {
                mesh.TriangleIndices.Add(4);
                mesh.TriangleIndices.Add(5);
                mesh.TriangleIndices.Add(7);
                mesh.TriangleIndices.Add(4);
                mesh.TriangleIndices.Add(7);
                mesh.TriangleIndices.Add(6);
            }
            // Texture V is 1 at the lower corners because texture space grows downward, which
            // keeps the text upright. The back copies swap U so the text reads left to right when
            // seen from behind.
            mesh.TextureCoordinates.Add(new System.Windows.Point(0, 1));
            mesh.TextureCoordinates.Add(new System.Windows.Point(0, 0));
            mesh.TextureCoordinates.Add(new System.Windows.Point(1, 1));
            mesh.TextureCoordinates.Add(new System.Windows.Point(1, 0));
            if (doubleside_Triangle != 0)
            {
                mesh.TextureCoordinates.Add(new System.Windows.Point(1, 1));
                mesh.TextureCoordinates.Add(new System.Windows.Point(1, 0));
                mesh.TextureCoordinates.Add(new System.Windows.Point(0, 1));
                mesh.TextureCoordinates.Add(new System.Windows.Point(0, 0));
            }

            return mesh;
        }
    }
}
