/*
 * Abstract base for WPF mesh generators that keeps one MeshGeometry3D per instance in a read-only
 * Geometry property and rebuilds it through the Triangulate override supplied by each derived
 * class. The virtual PropertyChanged detaches the geometry's four collections, hands them to
 * Triangulate to fill, then reattaches them; the static callback routes AutoRefresh changes into
 * it. The public AddGeometry overloads use the same detach and reattach pattern to append other
 * meshes, optionally transformed. Static helpers append single triangles or quads, with showsFront
 * reversing the winding order and so the normal direction.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Media3D;


using SellaVia.Measurement;

using ASFrame.Extensions;

namespace SOLRITO.Graphic3D.Mesh
{
  /// <summary>
  /// Lets XAML map x:Name onto the Name dependency property below.
  /// </summary>
  [System.Windows.Markup.RuntimeNameProperty("Name")]
  public abstract class MeshGeneratorBase : Animatable, IMesh
  {
    #region Dependency Properties

    public static readonly DependencyProperty NameProperty = DependencyProperty.Register("Name", typeof(string), typeof(MeshGeneratorBase));

    public static readonly DependencyProperty AutoRefreshProperty = DependencyProperty.Register("AutoRefresh", typeof(bool), typeof(MeshGeneratorBase), new PropertyMetadata(false, new PropertyChangedCallback(PropertyChanged)));

    /// <summary>
    /// The default value in this metadata is one MeshGeometry3D shared by every instance that never
    /// sets its own, which is why the constructor assigns a fresh one.
    /// </summary>
    protected static DependencyPropertyKey GeometryKey = DependencyProperty.RegisterReadOnly("Geometry", typeof(MeshGeometry3D), typeof(MeshGeneratorBase), new PropertyMetadata(new MeshGeometry3D()));
    public static readonly DependencyProperty GeometryProperty = GeometryKey.DependencyProperty;

    #endregion

    #region abstract Methods

    /// <summary>
    /// Receives the geometry's collections while they are detached and with their current contents,
    /// so any clearing before appending is up to the override.
    /// </summary>
    protected abstract void Triangulate(DependencyPropertyChangedEventArgs args, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures);

    #endregion

    #region member

    protected const Double m_scale = 10d;

    #endregion

    #region Constructor

    public MeshGeneratorBase()
    {
      Geometry = new MeshGeometry3D();
    }

    #endregion

    #region Properties

    public String Name
    {
      get { return (String)GetValue(NameProperty); }
      set { SetValue(NameProperty, value); }
    }

    public Boolean AutoRefresh
    {
      get { return (Boolean)GetValue(AutoRefreshProperty); }
      set { SetValue(AutoRefreshProperty, value); }
    }

        public MeshGeometry3D Geometry
        {
            get { return (MeshGeometry3D)GetValue(GeometryProperty); }
            protected set { SetValue(GeometryKey, value); }
        }

        #endregion

        #region Methods

        protected MeasurementUnit<Linear> LinearUnit { get => Linear.m; }

        public Double Scale { get => m_scale; }

        /// <summary>
        /// Static entry point required by PropertyChangedCallback; in this file only AutoRefresh
        /// registers it, and it forwards the change to the instance's virtual overload.
        /// </summary>
        protected static void PropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
    {
      (obj as MeshGeneratorBase).PropertyChanged(args);
    }

    /// <summary>
    /// Builds a standalone one-triangle mesh; with showsFront false, a and c are swapped, which
    /// reverses the winding. For a=(0,0,0), b=(1,0,0), c=(0,1,0) the normal is (0,0,1) when
    /// showsFront is true and (0,0,-1) when false.
    /// </summary>
    public static MeshGeometry3D createTriangel(Point3D a, Point3D b, Point3D c, Boolean showsFront)
    {
      MeshGeometry3D geometry = new MeshGeometry3D();

      geometry.Positions.Add(showsFront ? a : c);
      geometry.Positions.Add(b);
      geometry.Positions.Add(showsFront ? c : a);
      Vector3D normal0 = CalculateNormal(geometry.Positions[0], geometry.Positions[1], geometry.Positions[2]);
      geometry.Normals.Add(normal0);
      geometry.Normals.Add(normal0);
      geometry.Normals.Add(normal0);
      geometry.TriangleIndices.Add(0);
      geometry.TriangleIndices.Add(1);
      geometry.TriangleIndices.Add(2);
      return geometry;
    }

    /// <summary>
    /// Appends to shared collections, so the new indices start at the current vertex count; this
    /// stays correct only while vertices, normals and textures grow in step. The three texture
    /// points are fixed, whatever the triangle's shape.
    /// </summary>
    public static void createTriangel(Point3D a, Point3D b, Point3D c, Boolean showsFront, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
    {
      Int32 counter = vertices.Count;

      vertices.Add(showsFront ? a : c);
      vertices.Add(b);
      vertices.Add(showsFront ? c : a);
      Vector3D normal = CalculateNormal(vertices[counter], vertices[counter + 1], vertices[counter + 2]);
      normals.Add(normal);
      normals.Add(normal);
      normals.Add(normal);
      indices.Add(counter);
      indices.Add(counter + 1);
      indices.Add(counter + 2);
      textures.Add(new Point(0, 1));
      textures.Add(new Point(1, 1));
      textures.Add(new Point(1, 0));
    }

    /// <summary>
    /// The two triangles do not share vertices: six positions are added, each triangle with its own
    /// flat normal, and no texture coordinates are written.
    /// </summary>
    public static MeshGeometry3D createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, Boolean showsFront)
    {
      MeshGeometry3D geometry = new MeshGeometry3D();

      geometry.Positions.Add(showsFront ? a : c);
      geometry.Positions.Add(b);
      geometry.Positions.Add(showsFront ? c : a);
      Vector3D normal = CalculateNormal(geometry.Positions[0], geometry.Positions[1], geometry.Positions[2]);
      geometry.Normals.Add(normal);
      geometry.Normals.Add(normal);
      geometry.Normals.Add(normal);
      geometry.Positions.Add(showsFront ? c : a);
      geometry.Positions.Add(d);
      geometry.Positions.Add(showsFront ? a : c);
      normal = CalculateNormal(geometry.Positions[3], geometry.Positions[4], geometry.Positions[5]);
      geometry.Normals.Add(normal);
      geometry.Normals.Add(normal);
      geometry.Normals.Add(normal);
      geometry.TriangleIndices.Add(0);
      geometry.TriangleIndices.Add(1);
      geometry.TriangleIndices.Add(2);
      geometry.TriangleIndices.Add(3);
      geometry.TriangleIndices.Add(4);
      geometry.TriangleIndices.Add(5);
      return geometry;
    }

    /// <summary>
    /// Splits the quad along the diagonal a–c into (a,b,c) and (a,c,d), and each call swaps a and c
    /// when showsFront is false.
    /// </summary>
    public static void createRectangle(Point3D a, Point3D b, Point3D c, Point3D d, Boolean showsFront, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
    {
      createTriangel(a, b, c, showsFront, vertices, normals, indices, textures);
      createTriangel(a, c, d, showsFront, vertices, normals, indices, textures);
    }

    /// <summary>
    /// Barycentric test: u weights the edge to C and v the edge to B, and because only dot products
    /// are used, P's offset from the triangle's plane is ignored. For A=(0,0,0), B=(1,0,0),
    /// C=(0,1,0), P=(0.25,0.25,0) this gives u=0.25, v=0.25 and returns true. The strict
    /// comparisons make points on an edge or vertex return false.
    /// </summary>
    protected static Boolean isPointinTriangle(Point3D P, Point3D A, Point3D B, Point3D C)
    {
      Vector3D v0 = C - A;
      Vector3D v1 = B - A;
      Vector3D v2 = P - A;

      Double dot00 = Vector3D.DotProduct(v0, v0);
      Double dot01 = Vector3D.DotProduct(v0, v1);
      Double dot02 = Vector3D.DotProduct(v0, v2);
      Double dot11 = Vector3D.DotProduct(v1, v1);
      Double dot12 = Vector3D.DotProduct(v1, v2);

      Double invDenom = 1 / (dot00 * dot11 - dot01 * dot01);
      Double u = (dot11 * dot02 - dot01 * dot12) * invDenom;
      Double v = (dot00 * dot12 - dot01 * dot02) * invDenom;

      return (u > 0) && (v > 0) && (u + v < 1);
    }

    /// <summary>
    /// The cross product is not normalized, so its length is twice the triangle's area and its
    /// direction follows the winding order p0, p1, p2.
    /// </summary>
    protected static Vector3D CalculateNormal(Point3D p0, Point3D p1, Point3D p2)
    {
      Vector3D v0 = new Vector3D(p1.X - p0.X, p1.Y - p0.Y, p1.Z - p0.Z);
      Vector3D v1 = new Vector3D(p2.X - p0.X, p2.Y - p0.Y, p2.Z - p0.Z);

      return Vector3D.CrossProduct(v0, v1);
    }

    /// <summary>
    /// True when both points lie on the same side of the line through a and b, and also when either
    /// point lies on that line, because a zero dot product passes.
    /// </summary>
    protected static Boolean sameSide(Point3D p1, Point3D p2, Point3D a, Point3D b)
    {
      Vector3D cp1 = Vector3D.CrossProduct(b - a, p1 - a);
      Vector3D cp2 = Vector3D.CrossProduct(b - a, p2 - a);
      return (Vector3D.DotProduct(cp1, cp2) >= 0);
    }

    /// <summary>
    /// Existing vertices are kept, and incoming indices are shifted by the starting vertex count:
    /// with 6 vertices already present, indices 0,1,2 become 6,7,8. Vector3D transforms drop
    /// translation, so normals are only rotated or scaled. Texture coordinates are copied
    /// unchanged, and a source that has none leaves textures shorter than vertices.
    /// </summary>
    protected void AddGeometry(MeshGeometry3D geometry, Transform3D transform, Point3DCollection vertices, Vector3DCollection normals, Int32Collection indices, PointCollection textures)
    {
      if (geometry != null)
      {
        Int32 initialOffset = vertices.Count;
        foreach (Point3D point in geometry.Positions)
        {
          if (transform != null)
          {
            vertices.Add(transform.Transform(point));
          }
          else
          {
            vertices.Add(point);
          }
        }
        foreach (Vector3D vector in geometry.Normals)
        {
          if (transform != null)
          {
            normals.Add(transform.Transform(vector));
          }
          else
          {
            normals.Add(vector);
          }
        }
        foreach (Int32 number in geometry.TriangleIndices)
        {
          indices.Add(initialOffset + number);
        }
        foreach (var point in geometry.TextureCoordinates)
        {
          textures.Add(point);
        }
      }
    }

    /// <summary>
    /// Unlike the array overload, a null geometry throws instead of returning quietly.
    /// </summary>
    public void AddGeometry(MeshGeometry3D geometry, Transform3D transform)
    {
      if (geometry != null)
      {
        MeshGeometry3D finalGeometry = Geometry;
        Point3DCollection points = finalGeometry.Positions;
        Vector3DCollection normals = finalGeometry.Normals;
        Int32Collection indices = finalGeometry.TriangleIndices;
        PointCollection texture = finalGeometry.TextureCoordinates;

        // Appending while the collections are attached would notify the geometry on every Add;
        // detaching them lets the filled collections be attached again in one step.
        finalGeometry.Positions = null;
        finalGeometry.Normals = null;
        finalGeometry.TriangleIndices = null;
        finalGeometry.TextureCoordinates = null;

        AddGeometry(geometry, transform, points, normals, indices, texture);

        finalGeometry.TextureCoordinates = texture;
        finalGeometry.TriangleIndices = indices;
        finalGeometry.Normals = normals;
        finalGeometry.Positions = points;
      }
      else
      {
        throw new ArgumentNullException(nameof(geometry));
      }
    }

    /// <summary>
    /// Returns without change when either array is null or empty or their lengths differ. A null
    /// entry in geometry is skipped by the inner call, and a null transform entry appends that mesh
    /// untransformed.
    /// </summary>
    public void AddGeometry(MeshGeometry3D[] geometry, Transform3D[] transforms)
    {
      if(geometry == null || geometry.Length == 0 || transforms == null || transforms.Length == 0 || geometry.Length != transforms.Length)
      {
        return;
      }

      MeshGeometry3D finalGeometry = Geometry;
      Point3DCollection points = finalGeometry.Positions;
      Vector3DCollection normals = finalGeometry.Normals;
      Int32Collection indices = finalGeometry.TriangleIndices;
      PointCollection texture = finalGeometry.TextureCoordinates;

      finalGeometry.Positions = null;
      finalGeometry.Normals = null;
      finalGeometry.TriangleIndices = null;
      finalGeometry.TextureCoordinates = null;
      for (Int32 i = 0; i < geometry.Length; i++)
      {
        AddGeometry(geometry[i], transforms[i], points, normals, indices, texture);
      }

      finalGeometry.TextureCoordinates = texture;
      finalGeometry.TriangleIndices = indices;
      finalGeometry.Normals = normals;
      finalGeometry.Positions = points;
    }

    /// <summary>
    /// Triangulate must not read Geometry's collections during the call, since they are null until
    /// they are reattached afterwards.
    /// </summary>
    protected virtual void PropertyChanged(DependencyPropertyChangedEventArgs args)
    {
      MeshGeometry3D finalGeometry = Geometry;
      Point3DCollection points = finalGeometry.Positions;
      Vector3DCollection normals = finalGeometry.Normals;
      Int32Collection indices = finalGeometry.TriangleIndices;
      PointCollection texture = finalGeometry.TextureCoordinates;

      finalGeometry.Positions = null;
      finalGeometry.Normals = null;
      finalGeometry.TriangleIndices = null;
      finalGeometry.TextureCoordinates = null;

      Triangulate(args, points, normals, indices, texture);

      finalGeometry.TextureCoordinates = texture;
      finalGeometry.TriangleIndices = indices;
      finalGeometry.Normals = normals;
      finalGeometry.Positions = points;
    }
    #endregion
  }
}
