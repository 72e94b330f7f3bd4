/*
 * Draws a linear dimension in a WPF Viewport3D. It has two extension lines that rise from Point1
 * and Point2 along Vector, a dimension line split at its midpoint into two halves, a slanted tick
 * at each end, and an Edit3D label showing the Point1–Point2 distance in DisplayUnit. Changes to
 * the geometry properties call setLines, which recomputes every endpoint and the label position.
 * Changes to Viewport, the parts, LineThickness and Color go to OnPropertyChanged, which moves
 * WireLine children between viewports and restyles them. When the viewport raises Loaded, the
 * lines are rebuilt, re-added and laid out again.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Media3D;
using Petzold.Media3D;
using SOLRITO.Graphic3D;
using SellaVia.Measurement;
using SOLRITO.Contracts;

namespace SOLRITO.Graphic3D
{
  internal class DimensionLine3D : AGraphic3DBase, IDisposable
  {
    #region Constants and Fields
    /// <summary>
    /// Edit and the six WireLine parts are read-only dependency properties, so only this class and
    /// subclasses can replace them through the protected keys. Each replacement is routed to
    /// AGraphic3DBase.OnPropertyChanged.
    /// </summary>
    protected static readonly DependencyPropertyKey EditKey = DependencyProperty.RegisterReadOnly (
          "Edit", typeof (Edit3D), typeof (DimensionLine3D),
          new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
                 );

    protected static readonly DependencyPropertyKey LeftVLineKey = DependencyProperty.RegisterReadOnly (
            "LeftVLine", typeof (WireLine), typeof (DimensionLine3D),
            new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
                   );
    protected static readonly DependencyPropertyKey RightVLineKey = DependencyProperty.RegisterReadOnly (
          "RightVLine", typeof (WireLine), typeof (DimensionLine3D),
          new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
                 );
    protected static readonly DependencyPropertyKey LeftHLineKey = DependencyProperty.RegisterReadOnly (
      "LeftHLine", typeof (WireLine), typeof (DimensionLine3D),
      new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
             );
    protected static readonly DependencyPropertyKey RightHLineKey = DependencyProperty.RegisterReadOnly (
      "RightHLine", typeof (WireLine), typeof (DimensionLine3D),
      new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
             );
    protected static readonly DependencyPropertyKey LeftDLineKey = DependencyProperty.RegisterReadOnly (
      "LeftDLine", typeof (WireLine), typeof (DimensionLine3D),
      new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
             );
    protected static readonly DependencyPropertyKey RightDLineKey = DependencyProperty.RegisterReadOnly (
      "RightDLine", typeof (WireLine), typeof (DimensionLine3D),
      new PropertyMetadata (null, AGraphic3DBase.OnPropertyChanged)
             );

    public static readonly DependencyProperty EditProperty       = EditKey.DependencyProperty;
    public static readonly DependencyProperty LeftVLineProperty  = LeftVLineKey.DependencyProperty;
    public static readonly DependencyProperty RightVLineProperty = RightVLineKey.DependencyProperty;
    public static readonly DependencyProperty LeftHLineProperty  = LeftHLineKey.DependencyProperty;
    public static readonly DependencyProperty RightHLineProperty = RightHLineKey.DependencyProperty;
    public static readonly DependencyProperty LeftDLineProperty  = LeftDLineKey.DependencyProperty;
    public static readonly DependencyProperty RightDLineProperty = RightDLineKey.DependencyProperty;

    /// <summary>
    /// LineThickness and Color only restyle the existing parts, so they use the shared handler
    /// rather than OnLinePropertyChanged and cause no geometry recalculation.
    /// </summary>
    public static readonly DependencyProperty LineThicknessProperty = DependencyProperty.Register (
            "LineThickness", typeof (double), typeof (DimensionLine3D),
            new PropertyMetadata (1.0, AGraphic3DBase.OnPropertyChanged)
                   );
    public static readonly DependencyProperty ColorProperty = DependencyProperty.Register (
          "Color", typeof (Color), typeof (DimensionLine3D),
          new PropertyMetadata (Colors.Black, AGraphic3DBase.OnPropertyChanged)
                 );

    /// <summary>
    /// Point1, Point2, Vector, Offset, Supernatant and DisplayUnit all feed setLines, so changing
    /// any one of them relays out every part and the label.
    /// </summary>
    public static readonly DependencyProperty Point1Property = DependencyProperty.Register (
          "Point1", typeof (Point3D), typeof (DimensionLine3D),
          new PropertyMetadata (default (Point3D),
                                OnLinePropertyChanged)
                 );

    public static readonly DependencyProperty Point2Property = DependencyProperty.Register (
          "Point2", typeof (Point3D), typeof (DimensionLine3D),
          new PropertyMetadata (default (Point3D),
                                OnLinePropertyChanged)
                 );

    /// <summary>
    /// Vector runs from the measured points to the dimension line; with the default (0, 25, 0) the
    /// dimension line sits 25 units from the points along Y.
    /// </summary>
    public static readonly DependencyProperty VectorProperty = DependencyProperty.Register (
          "Vector", typeof (Vector3D), typeof (DimensionLine3D),
          new PropertyMetadata (new Vector3D (0, 25, 0),
                                OnLinePropertyChanged)
                 );

    /// <summary>
    /// Offset is added to both Point1 and Point2 in setLines, so it shifts the extension line
    /// starts, the dimension line, the ticks and the label together.
    /// </summary>
    public static readonly DependencyProperty OffsetProperty = DependencyProperty.Register (
          "Offset", typeof (Vector3D), typeof (DimensionLine3D),
          new PropertyMetadata (new Vector3D (0, 0, 0),
                                OnLinePropertyChanged)
                 );

    /// <summary>
    /// Supernatant is the overshoot length. Extension lines run past the dimension line by it, each
    /// half of the dimension line runs past its extension line by it, and it also sizes the ticks
    /// and the gap to the label.
    /// </summary>
    public static readonly DependencyProperty SupernatantProperty = DependencyProperty.Register (
          "Supernatant", typeof (double), typeof (DimensionLine3D),
          new PropertyMetadata (10.0, OnLinePropertyChanged)
                 );
    public static readonly DependencyProperty DisplayUnitProperty =
      AHDBObject.Register<MeasurementUnit <Linear>, DimensionLine3D> (
                 "DisplayUnit", Linear.mm, OnLinePropertyChanged);


    #endregion

    #region Constructors

    /// <summary>
    /// Each assignment goes through a read-only key setter, so the matching branch of
    /// OnPropertyChanged gives the part the current thickness and colour, or registers the Edit.
    /// </summary>
    public DimensionLine3D ()
    {
      LeftVLine    = new WireLine ();
      RightVLine   = new WireLine ();
      LeftHLine    = new WireLine ();
      RightHLine   = new WireLine ();
      LeftDLine    = new WireLine ();
      RightDLine   = new WireLine ();
      Edit         = new Edit3D ();
      
    }
    #endregion

    #region Public Properties

    public WireLine LeftVLine {
      get { return (WireLine) GetValue (LeftVLineProperty); }
      protected set {SetValue (LeftVLineKey, value); }
    }

    public WireLine RightVLine {
      get { return (WireLine) GetValue (RightVLineProperty); }
      protected set { SetValue (RightVLineKey, value); }
    }

    public WireLine LeftHLine {
      get { return (WireLine)GetValue (LeftHLineProperty); }
      protected set { SetValue (LeftHLineKey, value); }
    }

    public WireLine RightHLine {
      get { return (WireLine)GetValue (RightHLineProperty); }
      protected set { SetValue (RightHLineKey, value); }
    }
    public WireLine LeftDLine {
      get { return (WireLine)GetValue (LeftDLineProperty); }
      protected set { SetValue (LeftDLineKey, value); }
    }

    public WireLine RightDLine {
      get { return (WireLine)GetValue (RightDLineProperty); }
      protected set { SetValue (RightDLineKey, value); }
    }

    public double LineThickness {
      get { return (double) GetValue (LineThicknessProperty); }
      set { SetValue (LineThicknessProperty, value); }
    }

    public Color Color {
      get { return (Color) GetValue (ColorProperty); }
      set { SetValue (ColorProperty, value); }
    }

    public Point3D Point1 {
      get { return (Point3D) GetValue (Point1Property); }
      set { SetValue (Point1Property, value); }
    }

    public Point3D Point2 {
      get { return (Point3D) GetValue (Point2Property); }
      set { SetValue (Point2Property, value); }
    }

    public Vector3D Vector {
      get { return (Vector3D) GetValue (VectorProperty); }
      set { SetValue (VectorProperty, value); }
    }

    public Vector3D Offset {
      get { return (Vector3D)GetValue (OffsetProperty); }
      set { SetValue (OffsetProperty, value); }
    }

    public double Supernatant {
      get { return (double) GetValue (SupernatantProperty); }
      set { SetValue (SupernatantProperty, value); }
    }

    public Edit3D Edit {
      get { return (Edit3D) GetValue (EditProperty); }
      protected set { SetValue (EditKey, value); }
    }

    public MeasurementUnit<Linear> DisplayUnit {
      get { return (MeasurementUnit<Linear>) GetValue (DisplayUnitProperty); }
      set { SetValue (DisplayUnitProperty, value); }
    }

    #endregion
    #region Methods
    /// <summary>
    /// Viewport is cleared first, so the Viewport branch takes the six lines out of the viewport's
    /// children while they still exist; clearing Edit passes it to Remove.
    /// </summary>
    public void Dispose ()
    {
      Viewport     = null;
      EventSource  = null;
      Edit         = null;
      LeftVLine    = null;
      RightVLine   = null;
      LeftHLine    = null;
      RightHLine   = null;
      LeftDLine    = null;
      RightDLine   = null;
    }
    /// <summary>
    /// Shared change callback for the geometry properties; it ignores which property changed and
    /// always rebuilds the whole layout.
    /// </summary>
    static protected void OnLinePropertyChanged (DependencyObject obj,
      DependencyPropertyChangedEventArgs args)
    {
      DimensionLine3D theObj = (DimensionLine3D)obj;
      theObj.setLines ();
    }
     
    /// <summary>
    /// Dispatches on the changed property: viewport moves, replacement of one part, or restyling of
    /// all parts.
    /// </summary>
    protected override void OnPropertyChanged (DependencyPropertyChangedEventArgs args)
    {
      if (args.Property == AGraphic3DBase.ViewportProperty) {
        // The old viewport loses the Loaded handler and the six lines, so it stops rebuilding this
        // dimension.
        Viewport3D viewport = (Viewport3D) args.OldValue;

        if (viewport != null) {
          viewport.Loaded -= OnViewPortLoaded;
          if (LeftVLine != null)
            viewport.Children.Remove (LeftVLine);
          if (RightVLine != null)
            viewport.Children.Remove (RightVLine);
          if (LeftHLine != null)
            viewport.Children.Remove (LeftHLine);
          if (RightHLine != null)
            viewport.Children.Remove (RightHLine);
          if (LeftDLine != null)
            viewport.Children.Remove (LeftDLine);
          if (RightDLine != null)
            viewport.Children.Remove (RightDLine);
        }
        // The new viewport gets the handler and every non-null line; Edit is not added here.
        viewport = (Viewport3D)args.NewValue;
        if (viewport != null) {
          viewport.Loaded += OnViewPortLoaded;
          if (LeftVLine != null)
            viewport.Children.Add (LeftVLine);
          if (RightVLine != null)
            viewport.Children.Add (RightVLine);
          if (LeftHLine != null)
            viewport.Children.Add (LeftHLine);
          if (RightHLine != null)
            viewport.Children.Add (RightHLine);
          if (LeftDLine != null)
            viewport.Children.Add (LeftDLine);
          if (RightDLine != null)
            viewport.Children.Add (RightDLine);
        }
      }
      else if (args.Property == LeftVLineProperty) {
        // Swaps one part in the current viewport's children and styles the new line; the next five
        // branches repeat these steps for the other parts.
        WireLine oldLine = (WireLine) args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine) args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }
      else if (args.Property == RightVLineProperty) {
        WireLine oldLine = (WireLine)args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine)args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }
      else if (args.Property == LeftHLineProperty) {
        WireLine oldLine = (WireLine)args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine)args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }
      else if (args.Property == RightHLineProperty) {
        WireLine oldLine = (WireLine)args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine)args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }
      else if (args.Property == LeftDLineProperty) {
        WireLine oldLine = (WireLine)args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine)args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }
      else if (args.Property == RightDLineProperty) {
        WireLine oldLine = (WireLine)args.OldValue;

        if (Viewport != null)
          Viewport.Children.Remove (oldLine);

        WireLine newLine = (WireLine)args.NewValue;

        if (Viewport != null)
          Viewport.Children.Add (newLine);
        if (newLine != null) {
          newLine.Thickness = LineThickness;
          newLine.Color = Color;
        }
      }

      else if (args.Property == EditProperty) {
        // The old label is passed to Remove, the new one to Add, and only the colour is copied to
        // it.
        if (args.OldValue != null)
          Remove ((Edit3D)args.OldValue);
        if (args.NewValue != null) {
          Edit3D edit = (Edit3D)args.NewValue;
          Add (edit);
          edit.Color = Color;
        }
      }
      else if (args.Property == LineThicknessProperty) {
        // Thickness applies only to the six lines, not to Edit.
        if (LeftVLine != null)
          LeftVLine.Thickness = LineThickness;
        if (RightVLine != null)
          RightVLine.Thickness = LineThickness;
        if (LeftHLine != null)
          LeftHLine.Thickness = LineThickness;
        if (RightHLine != null)
          RightHLine.Thickness = LineThickness;
        if (LeftDLine != null)
          LeftDLine.Thickness = LineThickness;
        if (RightDLine != null)
          RightDLine.Thickness = LineThickness;
      }
      else if (args.Property == ColorProperty) {
        // Colour goes to the six lines and also to the label.
        if (LeftVLine != null)
          LeftVLine.Color = Color;
        if (RightVLine != null)
          RightVLine.Color = Color;
        if (LeftHLine != null)
          LeftHLine.Color = Color;
        if (RightHLine != null)
          RightHLine.Color = Color;
        if (LeftDLine != null)
          LeftDLine.Color = Color;
        if (RightDLine != null)
          RightDLine.Color = Color;
        if (Edit != null)
          Edit.Color = Color;
      }
    }

    

    /// <summary>
    /// Only the label counts as a hit; the wire lines never report one, and a null result gives
    /// false.
    /// </summary>
    protected internal override bool testHit (RayMeshGeometry3DHitTestResult result)
    {
      if (result == null)
        return (false);
      if (Edit != null)
        if (Edit.testHit (result))
          return (true);

      return (false);
     
    }

    /// <summary>
    /// Viewport is cleared while the six lines are replaced with fresh WireLine objects. With
    /// Viewport null, the line branches only style the new lines and do not add them. Restoring
    /// Viewport then adds all six and re-subscribes Loaded once, and setLines positions them.
    /// </summary>
    void OnViewPortLoaded (object sender, RoutedEventArgs e)
    {

      Viewport3D viewport = Viewport;

      Viewport = null;
      LeftVLine = new WireLine ();
      RightVLine = new WireLine ();
      LeftHLine = new WireLine ();
      RightHLine = new WireLine ();
      LeftDLine = new WireLine ();
      RightDLine = new WireLine ();

      Viewport = viewport;
      setLines ();

    }

    /// <summary>
    /// Lays out every part from Point1, Point2, Vector, Offset and Supernatant, and sets the label
    /// text and position when Edit exists.
    /// </summary>
    private void setLines ()
    {
      // With multi at 1.0, over is simply Supernatant, for example 10.
      double multi = 1.0;
      double over = Supernatant * multi;
      // Midpoint of the two points, shifted by Vector and Offset. Example: Point1 (100,0,0),
      // Point2 (0,0,0), Vector (0,25,0) and Offset 0 give (50,25,0).
      Point3D dimPoint1 = Point1 - (Point1 - Point2) / 2.0 + Vector + Offset;
      // Точка перпендикуляра
      Vector3D offset = (Point1 + Offset + Vector) - dimPoint1;

      // offset works out to (Point1 - Point2) / 2, which is (50,0,0) in the example. measureDir
      // (0,1,0) points across the dimension line and offsetDir (1,0,0) along it.
      Vector3D   measureDir = Vector;
      measureDir.Normalize ();
      Vector3D offsetDir = offset;
      offsetDir.Normalize ();

      if (Edit != null) {
        // The label sits over units beyond the midpoint, at (50,35,0) in the example.
        Point3D pos = dimPoint1 + measureDir * over;
        Vector3D diff = Point1 - Point2;
        // The length is the distance between the raw points, unaffected by Vector or Offset. It is
        // created in LinearUnit, converted to DisplayUnit and printed with at most two decimals,
        // so 12.345 shows as "12.35".
        Linear len = Linear.Create (diff.Length, LinearUnit);

        Edit.Text = len.get_Value (DisplayUnit).ToString ("0.##");
        Edit.TextHeight = 5;
        // Shifting by half the fixed text height of 5 puts the text centre at (50,37.5,0), so the
        // text clears the line.
        Point3D textPoint = pos + measureDir * (Edit.TextHeight / 2.0);
        Edit.center (textPoint);
        Edit.centerRotation (textPoint);
      }
      
      // Вертикальные начальные линии
      updateLine (LeftVLine, Point1 + Offset, Vector, over);
      // In the example, the extension lines run from (100,0,0) to (100,35,0) and from (0,0,0) to
      // (0,35,0), ending over past the dimension line at y 25.
      updateLine (RightVLine, Point2 + Offset, Vector, over);
      // Горизонтальные линии
      updateLine (LeftHLine, dimPoint1, offset, over);
      // Negating offset mirrors the second half, so LeftHLine runs (50,25,0) to (110,25,0) and
      // RightHLine runs (50,25,0) to (-10,25,0).
      offset.Negate ();
      updateLine (RightHLine, dimPoint1, offset, over);

      offset.Negate ();
      offsetDir.Negate ();
      // diag is over / 2 times the square root of 2, about 7.07 for over 10, so each tick reaches
      // over / 2 along both axes from its centre.
      double diag = Math.Sqrt (2*Math.Pow (over / 2, 2));
      Point3D arrowBeg1 = Point1 + Offset + Vector;
      Point3D arrowBeg2 = Point2 + Offset + Vector;
      // After the negation, offsetDir is (-1,0,0), so diagDir1 is (1,1,0) normalised and diagDir2
      // is its opposite; both ticks are parallel 45° slashes.
      Vector3D diagDir1 = measureDir - offsetDir;
      diagDir1.Normalize ();
      // Ticks are centred where the dimension line meets each extension line. In the example,
      // LeftDLine runs (105,30,0) to (95,20,0) and RightDLine runs (5,30,0) to (-5,20,0).
      LeftDLine.Point1 = arrowBeg1 + diagDir1 * diag;
      RightDLine.Point1 = arrowBeg2 + diagDir1 * diag;
      Vector3D diagDir2 = offsetDir - measureDir;
      diagDir2.Normalize ();
      LeftDLine.Point2 = arrowBeg1 + diagDir2 * diag;
      RightDLine.Point2 = arrowBeg2 + diagDir2 * diag;
      offsetDir.Negate ();
    }

    /// <summary>
    /// Draws a line from point1 along vector, then extends it by over in the same direction, so its
    /// length is |vector| + over. A null line is skipped.
    /// </summary>
    private void updateLine (WireLine line, Point3D point1, Vector3D vector,
      double over)
    {
      if (line == null)
        return;
      Vector3D dir = vector;
      // A zero vector gets a tiny X direction, so the line still ends over × 0.000001 away from
      // its start instead of on it.
      if (dir.Length != 0)
        dir.Normalize ();
      else
        dir = new Vector3D (0.000001, 0, 0);
      
      line.Point1 = point1;
      line.Point2 = point1 + vector + dir * over;
    }

    /// <summary>
    /// Copies the coordinates across between point and vector types one component at a time.
    /// </summary>
    private Vector3D toVector (Point3D point)
    {
      return (new Vector3D (point.X, point.Y, point.Z));
    }
    private Point3D toPoint (Vector3D vector)
    {
      return (new Point3D (vector.X, vector.Y, vector.Z));
    }
    #endregion
  }
}
