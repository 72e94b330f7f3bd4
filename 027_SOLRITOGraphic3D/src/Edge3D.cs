/*
 * Shows an edge-shaped mesh as a single GeometryModel3D, whose geometry comes from a MeshEdge. The
 * three constructors differ only in how the front and back materials are made: from a texture,
 * from a colour, or passed in directly. Each dependency property here, and AutoRefresh, forwards
 * its new value to the mesh when it changes.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// Representiert ein 3D-Rechteck.
	/// </summary>
	internal class Edge3D : AGraphic3DBase
	{
		#region Depth DependencyProperty

		/// <summary>
		/// Registered defaults: Depth 1, Width 5, Height 0.25, Stacks 1, Slices 50, Layers 1,
		/// Frequency 5. They are not forwarded at construction, because the callback runs only when
		/// a value changes. Until each property is set, the mesh keeps its own initial values.
		/// </summary>
		public static readonly DependencyProperty DepthProperty = DependencyProperty.Register(nameof(Depth), typeof(double), typeof(Edge3D), new PropertyMetadata(1d, OnPropertyChanged));

		public double Depth
		{
			get { return GetValue<double>(this, DepthProperty); }
			set { SetValue(this, DepthProperty, value); }
		}

		#endregion

		#region Width DependencyProperty

		public static readonly DependencyProperty WidthProperty = DependencyProperty.Register(nameof(Width), typeof(double), typeof(Edge3D), new PropertyMetadata(5d, OnPropertyChanged));

		public double Width
		{
			get { return GetValue<double>(this, WidthProperty); }
			set { SetValue(this, WidthProperty, value); }
		}

		#endregion

		#region Height DependencyProperty

		public static readonly DependencyProperty HeightProperty = DependencyProperty.Register(nameof(Height), typeof(double), typeof(Edge3D), new PropertyMetadata(0.25, OnPropertyChanged));

		public double Height
		{
			get { return GetValue<double>(this, HeightProperty); }
			set { SetValue(this, HeightProperty, value); }
		}

		#endregion

		#region Stacks DependencyProperty

		public static readonly DependencyProperty StacksProperty = DependencyProperty.Register(nameof(Stacks), typeof(int), typeof(Edge3D), new PropertyMetadata(1, OnPropertyChanged));

		public int Stacks
		{
			get { return GetValue<int>(this, StacksProperty); }
			set { SetValue(this, StacksProperty, value); }
		}

		#endregion

		#region Slices DependencyProperty

		public static readonly DependencyProperty SlicesProperty = DependencyProperty.Register(nameof(Slices), typeof(int), typeof(Edge3D), new PropertyMetadata(50, OnPropertyChanged));

		public int Slices
		{
			get { return GetValue<int>(this, SlicesProperty); }
			set { SetValue(this, SlicesProperty, value); }
		}

		#endregion

		#region Layers DependencyProperty

		public static readonly DependencyProperty LayersProperty = DependencyProperty.Register(nameof(Layers), typeof(int), typeof(Edge3D), new PropertyMetadata(1, OnPropertyChanged));

		public int Layers
		{
			get { return GetValue<int>(this, LayersProperty); }
			set { SetValue(this, LayersProperty, value); }
		}

		#endregion

		#region Frequency DependencyProperty

		public static readonly DependencyProperty FrequencyProperty = DependencyProperty.Register(nameof(Frequency), typeof(double), typeof(Edge3D), new PropertyMetadata(5d, OnPropertyChanged));

		public double Frequency
		{
			get { return GetValue<double>(this, FrequencyProperty); }
			set { SetValue(this, FrequencyProperty, value); }
		}

		#endregion

		#region Fields

		/// <summary>
		/// Holds the mesh geometry and materials and is the only model added to this visual.
		/// </summary>
		private GeometryModel3D m_geometry = new GeometryModel3D();
		private MeshEdge m_mesh = new MeshEdge();

		#endregion

		#region Constructor

		public Edge3D(ImageSource texture)
		{
			// Front and back get separate brush instances built from the same texture.
			DiffuseMaterial material = new DiffuseMaterial(new ImageBrush(texture));
			DiffuseMaterial backMaterial = new DiffuseMaterial(new ImageBrush(texture));
			// The geometry object is assigned once here; later mesh settings reach the scene only
			// through this same reference.
			m_geometry.Geometry = m_mesh.Geometry;
			m_geometry.Material = material;
			m_geometry.BackMaterial = backMaterial;
			Add(m_geometry);
		}

		public Edge3D(Color color)
		{
			// Front and back get separate SolidColorBrush instances of the same colour.
			DiffuseMaterial material = new DiffuseMaterial(new SolidColorBrush(color));
			DiffuseMaterial backMaterial = new DiffuseMaterial(new SolidColorBrush(color));
			m_geometry.Geometry = m_mesh.Geometry;
			m_geometry.Material = material;
			m_geometry.BackMaterial = backMaterial;
			Add(m_geometry);
		}

		public Edge3D(Material material, Material backMaterial)
		{
			// The caller's materials are used as given, so materials shared with other models
			// change together.
			m_geometry.Geometry = m_mesh.Geometry;
			m_geometry.Material = material;
			m_geometry.BackMaterial = backMaterial;
			Add(m_geometry);
		}

		#endregion

		#region Methods

		/// <summary>
		/// Tritt auf, wenn sich der Wert einer <see cref="P:System.Windows.DependencyObject.DependencyProperty"/> geändert hat.
		/// </summary>
		/// <param name="args">Daten zur Abhängigkeitseigenschaft, die diesen Ereignisaufruf generiert haben.</param>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
		{
			// Each branch copies the current property value to the matching mesh setting.
			// Properties not listed are ignored.
			if (args.Property == DepthProperty)
			{
				m_mesh.Depth = Depth;
			}
			else if (args.Property == WidthProperty)
			{
				m_mesh.Width = Width;
			}
			else if (args.Property == HeightProperty)
			{
				m_mesh.Height = Height;
			}
			else if (args.Property == StacksProperty)
			{
				m_mesh.Stacks = Stacks;
			}
			else if (args.Property == SlicesProperty)
			{
				m_mesh.Slices = Slices;
			}
			else if (args.Property == LayersProperty)
			{
				m_mesh.Layers = Layers;
			}
			else if (args.Property == FrequencyProperty)
			{
				m_mesh.Frequency = Frequency;
			}
			else if (args.Property == AutoRefreshProperty)
			{
				// AutoRefresh is inherited from the base class and is passed through to the mesh
				// as well.
				m_mesh.AutoRefresh = AutoRefresh;
			}
		}

		#endregion
	}
}
