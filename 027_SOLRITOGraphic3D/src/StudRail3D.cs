/*
 * Builds the 3D view of a stud rail. StudRail3D holds one StudRailElement3D per rail element, and
 * each of those holds a box for the strip plus one anchor mesh per anchor. Setting StudRail
 * assigns the rail's elements to Values, and CreateObject3D places each element along X by its
 * distance to the insert point and binds its colours to the 3D options. IsDown is passed from the
 * rail to every element, where it moves the strip and the anchors to the other side.
 * HasPseudoElements adds or removes two grey copies beyond the ends of the rail.
 */
#region Using Directives

using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Graphic3D.Mesh;
using SellaVia.Measurement;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Petzold.Media3D;
using Hardcodet.Util.Dependencies;

#endregion

namespace SOLRITO.Graphic3D
{
  internal class StudRail3D : AGraphic3DList<INotifyPropertyChanged,
                              IStudRailElement, StudRailElement3D>
  {
    #region Constructors

    public StudRail3D(IApplicationService serviceContainer, IStudRail studRail)
    {
        // The list is created before any property is set, because CreateObject3D adds bindings to
        // it.
        m_bindings = new List<LambdaBinding>();

      // ServiceContainer is assigned before StudRail because CreateObject3D reads the options
      // service from it.
      ServiceContainer = serviceContainer;
      StudRail = studRail;
    }

    #endregion

    #region Methods

    protected override void Dispose()
    {
      // Nothing to do
    }

    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
    {
      if (args.Property == StudRailProperty)
      {
        if (args.NewValue != null)
        {
          IStudRail studRail = (IStudRail)args.NewValue;

          // The elements are copied into a new collection. A null rail leaves the current Values
          // in place.
          Values = new ObservableCollection<IStudRailElement>(studRail.Elements);
        }
      }
      else if (args.Property == IsDownProperty)
      {
        bool isDown = (bool)args.NewValue;

        // Existing elements get the new value here; elements created later take it in
        // CreateObject3D.
        if (Objects3D != null)
        {
          foreach (StudRailElement3D element3d in Objects3D)
          {
            element3d.IsDown = IsDown;
          }
        }
      }
      else if (args.Property == HasPseudoElementsProperty)
      {
        bool hasPseudoElements = (bool)args.NewValue;

        ObservableCollection<StudRailElement3D> elements3d = Objects3D;
        ObservableCollection<IStudRailElement> elements = Values;

        if (hasPseudoElements && elements3d.Count > 0)
        {
          // By default the spacing is twice the first element's centre X, which StudRailElement3D
          // sets to half the strip length. With two or more elements it is the gap between the
          // first two translations. For example, translations of 0 and 300 give 300, so the copies
          // sit at -300 and at the last element's position plus 300.
          double offsetBaseObject = elements3d[0].Center.OffsetX * 2;

          if (elements3d.Count > 1)
          {
            offsetBaseObject = Math.Abs(elements3d[0].Transformation.OffsetX - elements3d[1].Transformation.OffsetX);
          }

          // Copies are added only when the rail direction has no X component, within 0.0001.
          if (Math.Abs(StudRail.Direction.X) <= 0.0001)
          {
            DiffuseMaterial material = new DiffuseMaterial(System.Windows.Media.Brushes.LightGray);

            // The copies reuse the data of the first and last elements. One light grey material is
            // shared by the strip and the anchors of both copies.
            StudRailElement3D element3d = CreateObject3D(elements[0]);

            element3d.Transformation.OffsetX -= offsetBaseObject;

            element3d.BarMaterial = material;
            element3d.AnchorMaterial = material;
            elements3d.Insert(0, element3d);

            element3d = CreateObject3D(elements[elements.Count - 1]);

            element3d.Transformation.OffsetX += offsetBaseObject;

            element3d.BarMaterial = material;
            element3d.AnchorMaterial = material;
            elements3d.Add(element3d);
          }
        }
        else
        {
          // Copies are removed only when there are exactly two more objects than elements, so
          // switching the flag off again does not remove real elements. The second RemoveAt reads
          // the count after the first removal, so it removes the new last item.
          if (elements3d.Count == (elements.Count + 2))
          {
            elements3d.RemoveAt(0);
            elements3d.RemoveAt(Objects3D.Count - 1);
          }
        }
      }
      else
      {
        base.OnPropertyChanged(args);
      }
    }

    protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
    {
    }

    protected override StudRailElement3D CreateObject3D(IStudRailElement value)
    {
        IOptionsService optionService = ServiceContainer.GetService<IOptionsService>();

      // setup model
      StudRailElement3D element = new StudRailElement3D(optionService.Options3D.StudRailBarColorOption.Value,
        optionService.Options3D.StudRailAnchorColorOption.Value, value);

        // These one-way bindings push later changes of the option colours into the element's
        // materials as new diffuse materials. The list holds them for the life of the rail.
        m_bindings.Add(LambdaBinding.BindOneWay<Color, Material>(() => optionService.Options3D.StudRailBarColorOption.Value,
            () => element.BarMaterial, color => new DiffuseMaterial(new SolidColorBrush(color))));

        m_bindings.Add(LambdaBinding.BindOneWay<Color, Material>(() => optionService.Options3D.StudRailAnchorColorOption.Value,
            () => element.AnchorMaterial, color => new DiffuseMaterial(new SolidColorBrush(color))));

        element.IsDown = IsDown;

        // DistanceToInsertPoint is in millimetres; it is converted to the display unit and becomes
        // the element's X translation.
        double offset = Linear.Create(value.DistanceToInsertPoint,
          Linear.mm).Value(LinearUnit);
      element.Transformation.OffsetX = offset;

      return element;
    }

    #endregion

        #region Fields

        /// <summary>
        /// Holds two bindings for each element created by CreateObject3D.
        /// </summary>
        private readonly List<LambdaBinding> m_bindings;

        #endregion

        #region Properties

    #region StudRail

    public IStudRail StudRail
    {
      get { return (IStudRail)GetValue(StudRailProperty); }
      set { SetValue(StudRailProperty, value); }
    }

    #endregion

    #region IsDown

    public bool IsDown
    {
      get { return (bool)GetValue(IsDownProperty); }
      set { SetValue(IsDownProperty, value); }
    }

    #endregion

    #region HasPseudoElements

    public bool HasPseudoElements
    {
      get { return (bool)GetValue(HasPseudoElementsProperty); }
      set { SetValue(HasPseudoElementsProperty, value); }
    }

    #endregion

    #endregion

    #region Dependency Properties

    /// <summary>
    /// StudRail defaults to null, and IsDown and HasPseudoElements default to false.
    /// </summary>
    public static readonly DependencyProperty StudRailProperty
      = AHDBObject.Register<IStudRail, StudRail3D>("StudRail", null, OnPropertyChanged);

    public static readonly DependencyProperty IsDownProperty
      = AHDBObject.Register<bool, StudRail3D>("IsDown", false, OnPropertyChanged);

    public static readonly DependencyProperty HasPseudoElementsProperty
      = AHDBObject.Register<bool, StudRail3D>("HasPseudoElements", false, OnPropertyChanged);

    #endregion
  }

  /// <summary>
  /// Draws one rail element: a box for the strip in m_bar and one anchor wrapper per anchor. All
  /// anchor wrappers share the single AnchorTemplate mesh.
  /// </summary>
  internal class StudRailElement3D : AGraphic3DList<INotifyPropertyChanged,
        IAnchor, MeshWrapper3D<AnchorMesh>>
  {
    #region Fields

    /// <summary>
    /// m_mesh is kept so that its Size can be changed in place when the element changes. m_bar
    /// wraps it and is added as a child only once, in the constructor.
    /// </summary>
    private MeshWrapper3D<EdgeableMeshBox> m_bar;
    private EdgeableMeshBox m_mesh = new EdgeableMeshBox();

    #endregion

    #region Constructors

    protected StudRailElement3D(Color color)
    {
      DiffuseMaterial material = new DiffuseMaterial(new SolidColorBrush(color));

      m_bar = new MeshWrapper3D<EdgeableMeshBox>(m_mesh, material);
      Add(m_bar);
    }

    public StudRailElement3D(Color color, Color anchorColor, IStudRailElement element) : this(color)
    {
      // AnchorMaterial is set before StudRailElement because assigning the element builds the
      // anchors, and CreateObject3D gives each of them AnchorMaterial.
      AnchorMaterial = new DiffuseMaterial(new SolidColorBrush(anchorColor));
      StudRailElement = element;
    }

    #endregion

    #region Properties

    #region StudRailElement

    public IStudRailElement StudRailElement
    {
      get { return GetValue<IStudRailElement>(this, StudRailElementProperty); }
      set { SetValue(StudRailElementProperty, value); }
    }

    #endregion

    #region BarMaterial

    public Material BarMaterial
    {
      get { return GetValue<Material>(this, BarMaterialProperty); }
      set { SetValue(BarMaterialProperty, value); }
    }

    #endregion

    #region AnchorMaterial

    public Material AnchorMaterial
    {
      get { return GetValue<Material>(this, AnchorMaterialProperty); }
      set { SetValue(AnchorMaterialProperty, value); }
    }

    #endregion

    #region IsDown

    public bool IsDown
    {
      get { return GetValue<bool>(this, IsDownProperty); }
      set { SetValue(IsDownProperty, value); }
    }

    #endregion

    #endregion

    #region Properties

    #region MeshTemplate

    /// <summary>
    /// Built from the first anchor of the element and reused by every anchor wrapper.
    /// </summary>
    public AnchorMesh AnchorTemplate { get; protected set; }

    #endregion

    #endregion

    #region Methods

    protected override void Dispose()
    {
      Clear();
    }

    protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
    {
      if (args.Property == TransparencyProperty)
      {
        // Transparency is a percentage that is turned into opacity. For example, 30 gives 0.7 and
        // 0 gives full opacity.
        double transparency = (double)args.NewValue;

        tryMakeTransparent((DiffuseMaterial)m_bar.Material, 1d - transparency / 100d);
        tryMakeTransparent((DiffuseMaterial)AnchorMaterial, 1d - transparency / 100d);
      }
      else if (args.Property == StudRailElementProperty)
      {
        if (args.NewValue != null)
        {
          IStudRailElement studRailElement = (IStudRailElement)args.NewValue;
          
          ObservableCollection<IAnchor> value = new ObservableCollection<IAnchor>(studRailElement.Anchors);

          if (value.Count > 0)
          {
            // An element whose anchors are of mixed types is drawn with the shape of its first
            // anchor.
            AnchorTemplate = getTemplate(value[0]);
          }

          Vector3D size = getBarSize(studRailElement);

          m_mesh.Size = size;
          // Half the strip length; StudRail3D doubles this value to estimate the spacing between
          // elements.
          Center.OffsetX = size.X / 2;
          setMeshTransformation();

          // Values is assigned last because CreateObject3D needs AnchorTemplate and the new bar
          // size.
          Values = value;
        }
      }
      else if (args.Property == BarMaterialProperty)
      {
        m_bar.Material = (Material)args.NewValue;
      }
      else if (args.Property == AnchorMaterialProperty)
      {
        ObservableCollection<MeshWrapper3D<AnchorMesh>> objects3d = Objects3D;
        Material anchorMaterial = (Material)args.NewValue;

        if (objects3d != null)
        {
          foreach (MeshWrapper3D<AnchorMesh> object3d in objects3d)
          {
            object3d.Material = anchorMaterial;
          }
        }
      }
      else if (args.Property == IsDownProperty)
      {
        bool isDown = (bool)args.NewValue;

        Vector3D size = getBarSize(StudRailElement);

        setMeshTransformation();

        foreach (MeshWrapper3D<AnchorMesh> object3d in Objects3D)
        {
          // Only BHF3 anchors are mirrored when the rail is down and turned back when it is up.
          // Other types are just moved below the strip.
          if (AnchorTemplate.Type == HDBArt.BHF3)
          {
            // An angle of 0 turns the anchor back when the rail is raised again.
            object3d.rotateX(isDown ? 180 : 0);
          }

          // Each anchor is centred on half its own height, then moved by half the strip thickness
          // up or down. For example, a 6 mm strip gives +3 mm or -3 mm.
          object3d.Center.OffsetY = -(AnchorTemplate.Geometry.Bounds.SizeY / 2);
          object3d.Transformation.OffsetY = isDown ? -size.Y : size.Y;
          object3d.Transformation.OffsetY *= 1.0 / 2.0;
        }
      }
      else
      {
        base.OnPropertyChanged(args);
      }
    }

    protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
    {
    }

    protected override MeshWrapper3D<AnchorMesh> CreateObject3D(IAnchor value)
    {
      // setup model
      Vector3D barSize = getBarSize(StudRailElement);
      // The first anchor starts from the strip's left end. Later anchors start from the centre of
      // the last anchor in Objects3D, so Distance counts from the preceding anchor. For example, a
      // length of 500 and distances of 50 and 100 give centres at -200 and -100.
      double offsetX = -barSize.X / 2;

      ObservableCollection<MeshWrapper3D<AnchorMesh>> objects3d = Objects3D;

      if (objects3d.Count > 0)
      {
        offsetX = objects3d[objects3d.Count - 1].Center.OffsetX;
      }

      var anchor3d = new MeshWrapper3D<AnchorMesh>(AnchorTemplate, AnchorMaterial)
        {
          Center = 
            {
              OffsetX = Linear.Create(value.Distance,
                SellaVia.Measurement.Linear.mm).Value(LinearUnit) + offsetX,
              OffsetY = -(AnchorTemplate.Geometry.Bounds.SizeY / 2)
            },
          Transformation =
            {
              OffsetY = IsDown ? -barSize.Y : barSize.Y
            },
          AutoRefresh = true
        };

        // Halving leaves the anchor half a strip thickness above or below the strip, matching the
        // IsDown branch of OnPropertyChanged.
        anchor3d.Transformation.OffsetY *= 1.0 / 2.0;

      return anchor3d;
    }

    private void setMeshTransformation()
    {
      IStudRailElement element = StudRailElement;

      if (element != null)
      {
        Vector3D size = getBarSize(element);
        double anchorHeight = 0;

        if (AnchorTemplate != null)
        {
          anchorHeight = AnchorTemplate.Geometry.Bounds.SizeY;
        }

        // The strip's centre Y is set to a full thickness on the IsDown side, and the strip is
        // moved half the anchor height to that same side. Without a template the move is zero.
        m_bar.Center.OffsetY = IsDown ? -size.Y : size.Y;
        m_bar.Transformation.OffsetY = (IsDown ? -anchorHeight : anchorHeight) / 2d;
      }
    }

    private Vector3D getBarSize(IStudRailElement element)
    {
      if (element != null)
      {
        // Length maps to X, strip thickness to Y and strip width to Z, all converted from
        // millimetres. A null element gives a zero vector, so callers compute zero offsets.
        double width = Linear.Create(element.Length, Linear.mm).Value(
          LinearUnit);
        double height = Linear.Create(element.StripThickness,
          Linear.mm).Value(LinearUnit);
        double length = Linear.Create(element.StripWidth,
          Linear.mm).Value(LinearUnit);

        return new Vector3D(width, height, length);
      }

      return default(Vector3D);
    }

    private Linear getHeightByAnchor(IAnchor anchor)
    {
      // Returns 15 mm for BHF3 anchors and 4 mm for every other type and for null.
      if (anchor != null && anchor.Type == HDBArt.BHF3)
      {
        // template [3] see example 1088 for add height of the base part
        return MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(15d, Linear.mm);
      }
      else
      {
        // template [1] see example 1088 for add height of the base part
        return MeasurementBase<Linear, MeasurementUnit<Linear>>.Create(4d, Linear.mm);
      }
    }

    protected AnchorMesh getTemplate(IAnchor anchor)
    {
      // Anchor dimensions arrive in millimetres. The neck is a fixed 5 mm, the shaft is hk minus
      // the neck, and the rail is ha minus two shafts. For example, hk 25 and ha 125 give a shaft
      // of 20 and a rail of 85.
      AnchorMesh anchorMesh = new AnchorMesh();

      // OST ist gleich dk
      double head = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert((double)anchor.dk, Linear.mm, LinearUnit);
      // BolzenDurchmesser ist gleich da 
      double diameter = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert((double)anchor.da, Linear.mm, LinearUnit);
      // Plus Zugzeichung aus a.10195
      double neck = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert(5d, Linear.mm, LinearUnit);
      // Laenge des SchiftTeils ist gleich hk - Plus Zugzeichung aus a.10195
      double shaftHeigth = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert((double)anchor.hk, Linear.mm,
        LinearUnit) - neck;
      // Laenge der Schiene ist gleich ha - Plus Zugzeichung aus a.10195 auf jeweilner Seite
      double railHeight = MeasurementBase<Linear, MeasurementUnit<Linear>>.Convert((double)anchor.ha,
        Linear.mm, LinearUnit) - 2*shaftHeigth;
      // Type of Anchor
      HDBArt type = anchor.Type;

      anchorMesh.CreateGeometry(head, diameter, shaftHeigth, neck, railHeight, type);

      return anchorMesh;
    }

    #endregion

    #region Dependency Properties

    public static readonly DependencyProperty StudRailElementProperty
      = AHDBObject.Register<IStudRailElement, StudRailElement3D>("StudRailElement", null, OnPropertyChanged);

    /// <summary>
    /// This IsDown is registered apart from the one on StudRail3D, which copies its value into each
    /// element.
    /// </summary>
    public static readonly DependencyProperty IsDownProperty
      = AHDBObject.Register<bool, StudRailElement3D>("IsDown", false, OnPropertyChanged);

    /// <summary>
    /// The material properties are protected, so other code sets them through BarMaterial and
    /// AnchorMaterial.
    /// </summary>
    protected static readonly DependencyProperty BarMaterialProperty
      = AHDBObject.Register<Material, StudRailElement3D>("BarMaterial", null, OnPropertyChanged);
    protected static readonly DependencyProperty AnchorMaterialProperty
      = AHDBObject.Register<Material, StudRailElement3D>("AnchorMaterial", null, OnPropertyChanged);

    #endregion
  }
}
