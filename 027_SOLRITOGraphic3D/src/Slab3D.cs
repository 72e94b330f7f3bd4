/*
 * Builds a WPF 3D model of a slab from a project position and keeps it in step with the data. When
 * the DataContext is set, the position is wrapped in a VirtualPosition, and setGeometry copies the
 * slab's sizes, open sides, angles, column data and openings into a SolritoSlabMesh, whose
 * geometry is shown through one GeometryModel3D. Later change notifications are routed by name and
 * rerun setGeometry, with or without reloading the openings. Each time the mesh reports a
 * triangulation, a thin strip is built along every opening contour of each open side and handed
 * back to the mesh. AutoRefresh is switched off around each batch of changes, restored afterwards,
 * and its value is passed on to the mesh.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// The slab surface and the edge groups become children of this wrapper through its inherited
	/// Add and Remove.
	/// </summary>
	internal class Slab3D : AServiceContainerWrapper3D<HDBPosition>
	{
		/// <summary>
		/// There are four read-only dependency properties, one per side, holding optional edge
		/// groups. The keys are protected, so only this class hierarchy can set them, while the
		/// public properties can be read and bound by others.
		/// </summary>
		protected static readonly DependencyPropertyKey EdgesFrontKey = AHDBObject.RegisterReadOnly<Model3DGroup, Slab3D>(nameof(EdgesFront), null, OnPropertyChanged);
		public static readonly DependencyProperty EdgesFrontProperty = EdgesFrontKey.DependencyProperty;
		protected static readonly DependencyPropertyKey EdgesRearKey = AHDBObject.RegisterReadOnly<Model3DGroup, Slab3D>(nameof(EdgesRear), null, OnPropertyChanged);
		public static readonly DependencyProperty EdgesRearProperty = EdgesRearKey.DependencyProperty;
		protected static readonly DependencyPropertyKey EdgesLeftKey = AHDBObject.RegisterReadOnly<Model3DGroup, Slab3D>(nameof(EdgesLeft), null, OnPropertyChanged);
		public static readonly DependencyProperty EdgesLeftProperty = EdgesLeftKey.DependencyProperty;
		protected static readonly DependencyPropertyKey EdgesRightKey = AHDBObject.RegisterReadOnly<Model3DGroup, Slab3D>(nameof(EdgesRight), null, OnPropertyChanged);
		public static readonly DependencyProperty EdgesRightProperty = EdgesRightKey.DependencyProperty;

		/// <summary>
		/// This view of the current position is built in the DataContext branch and stays null
		/// until a non-null position is assigned. Both setGeometry and AddOpenings read it.
		/// </summary>
		private IGeometry m_vGeometry;
		/// <summary>
		/// This mesh does the triangulation. Its Geometry object is handed to m_geometry once, in
		/// the constructor.
		/// </summary>
		private SolritoSlabMesh m_mesh = new SolritoSlabMesh();
		private GeometryModel3D m_geometry = new GeometryModel3D();

		public Slab3D()
		{
			// The edge strips are rebuilt each time the mesh raises Triangulated.
			m_mesh.Triangulated += OnMeshTriangulated;
			center(0, 0, 0);
			m_geometry.Geometry = m_mesh.Geometry;
			Add(m_geometry);

			// Assigning this dependency property runs the AutoRefresh branch of the handler below,
			// which passes the value on to the mesh. WPF raises no change if the value is already
			// true.
			AutoRefresh = true;
		}

		public GeometryModel3D Geometry => m_geometry;
		/// <summary>
		/// The setters are private; a new group reaches the model only through the matching branch
		/// of the dependency-property handler.
		/// </summary>
		public Model3DGroup EdgesFront { get => GetValue<Model3DGroup>(EdgesFrontProperty); private set => SetValue<Model3DGroup>(EdgesFrontKey, value); }
		public Model3DGroup EdgesRear { get => GetValue<Model3DGroup>(EdgesRearProperty); private set => SetValue<Model3DGroup>(EdgesRearKey, value); }
		public Model3DGroup EdgesLeft { get => GetValue<Model3DGroup>(EdgesLeftProperty); private set => SetValue<Model3DGroup>(EdgesLeftKey, value); }
		public Model3DGroup EdgesRight { get => GetValue<Model3DGroup>(EdgesRightProperty); private set => SetValue<Model3DGroup>(EdgesRightKey, value); }

		protected override void Dispose()
		{
		}

		/// <summary>
		/// Maps a data-change name to a geometry update. A design code change keeps the opening
		/// list, while the unit case and any name starting with Slab., Column., OpeningList. or
		/// Opening. also reload the openings; other names do nothing. The updates run with
		/// AutoRefresh off and the old value restored, so the mesh gets all settings before it may
		/// refresh.
		/// </summary>
		protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
		{
			List<Action> actions = new List<Action>();

			switch (args.PropertyName)
			{
				case "Common.DesignCode":
					// Design code changes only resize the mesh. The opening list is left
					// as it is.
					actions.Add(() => setGeometry(false));
					break;
				case "Common.UnitCase":
					// The openings are placed by the unit case, so they are rebuilt with the mesh.
					actions.Add(() => setGeometry(true));
					break;
				default:
					if (args.PropertyName.StartsWith("Slab.") ||
						args.PropertyName.StartsWith("Column.") ||
						args.PropertyName.StartsWith("OpeningList.") ||
						args.PropertyName.StartsWith("Opening."))
						actions.Add(() => setGeometry(true));
					break;
			}

			if (actions.Count > 0)
			{
				bool autoRefresh = AutoRefresh;
				AutoRefresh = false;

				foreach (var action in actions) action.Invoke(); // try to invoke only one time all action

				AutoRefresh = autoRefresh;
			}
		}

		/// <summary>
		/// WPF calls this for each dependency-property change on the object. The branches handle
		/// the data context, AutoRefresh, Transparency and the four edge groups.
		/// </summary>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
		{
			if (args.Property == DataContextProperty)
			{
				// AutoRefresh stays off across changeDataContextEvent and setGeometry. setGeometry
				// saves and restores the false it finds, so the mesh is paused until this outer
				// restore.
				bool autoRefresh = AutoRefresh;
				AutoRefresh = false;

				// A DataContext that is not an IPosition throws here. A null one leaves the
				// previous m_vGeometry and mesh settings in place.
				IPosition position = (IPosition)args.NewValue;

				changeDataContextEvent(args);

				if (position != null)
				{
					// The VirtualPosition takes the LinearUnit current at this moment; setGeometry
					// also reads c and e in LinearUnit.
					m_vGeometry = new VirtualPosition((HDBPosition)position, LinearUnit);
					setGeometry(true);
				}

				AutoRefresh = autoRefresh;
			}
			else if (args.Property == AutoRefreshProperty)
			{
				// Keeping the mesh's refresh switch equal to this wrapper's is how the
				// save-and-restore pattern in the other methods reaches the mesh.
				m_mesh.AutoRefresh = (bool)args.NewValue;
			}
			else if (args.Property == TransparencyProperty)
			{
				double transparency = (double)args.NewValue;
				// Transparency is read as a percentage turned into alpha. 0 gives 255 (opaque) and
				// 100 gives 0, while 50 gives 255 - 127.5 = 127.5, which the byte cast truncates
				// to 127.
				setTransparency(ModelGroup, (Byte)(255 - (2.55 * transparency)));
			}
			else if (args.Property == EdgesFrontProperty)
			{
				// The old group is removed before the new one is added, so a replaced group does
				// not stay in the model beside its successor.
				if (args.OldValue != null) Remove((Model3DGroup)args.OldValue);
				if (args.NewValue != null) Add((Model3DGroup)args.NewValue);
			}
			else if (args.Property == EdgesRearProperty)
			{
				if (args.OldValue != null) Remove((Model3DGroup)args.OldValue);
				if (args.NewValue != null) Add((Model3DGroup)args.NewValue);
			}
			else if (args.Property == EdgesLeftProperty)
			{
				if (args.OldValue != null) Remove((Model3DGroup)args.OldValue);
				if (args.NewValue != null) Add((Model3DGroup)args.NewValue);
			}
			else if (args.Property == EdgesRightProperty)
			{
				if (args.OldValue != null) Remove((Model3DGroup)args.OldValue);
				if (args.NewValue != null) Add((Model3DGroup)args.NewValue);
			}
		}

		/// <summary>
		/// Copies the virtual slab into the mesh: sizes, open sides, angles, column c and e, and
		/// column bounds. When openingResynch is true, it also copies the whole opening list.
		/// m_vGeometry must already be set.
		/// </summary>
		private void setGeometry(bool openingResynch)
		{
			// Calls from any thread other than the application's dispatcher thread return without
			// touching the mesh, so those updates are dropped, not deferred.
			if (System.Threading.Thread.CurrentThread != Application.Current.Dispatcher.Thread)
				return;

			bool autoRefresh = AutoRefresh;

			// Pausing refresh lets the mesh take all the assignments below as one batch instead of
			// reacting to each one.
			AutoRefresh = false;

			IVirtualSlab virtualSlab = m_vGeometry.VirtualSlab;

			// Width, Height and Depth take the virtual slab's X, Y and Z. The column bounds take
			// the column's X and Z.
			m_mesh.Width = virtualSlab.X;
			m_mesh.Height = virtualSlab.Y;
			m_mesh.Depth = virtualSlab.Z;
			m_mesh.FrontOpen = virtualSlab.FrontOpen;
			m_mesh.RearOpen = virtualSlab.RearOpen;
			m_mesh.LeftOpen = virtualSlab.LeftOpen;
			m_mesh.RightOpen = virtualSlab.RightOpen;
			m_mesh.TopOpen = virtualSlab.TopOpen;
			m_mesh.BottomOpen = virtualSlab.BottomOpen;
			m_mesh.AngleC = virtualSlab.AngleC;
			m_mesh.AngleE = virtualSlab.AngleE;
			m_mesh.C = m_vGeometry.Position.Geometry.Column.get_c(LinearUnit);
			m_mesh.E = m_vGeometry.Position.Geometry.Column.get_e(LinearUnit);
			m_mesh.ColumnBoundsX = virtualSlab.Column.X;
			m_mesh.ColumnBoundsY = virtualSlab.Column.Z;

			if (openingResynch)
			{
				// Clearing first makes openings removed from the data disappear. It also drops any
				// extra openings added by AddOpenings.
				m_mesh.OpeningsClear();
				List<List<PointD>> openings = virtualSlab.Openings;
				for (int i = 0; i < openings.Count; i++)
					m_mesh.OpeningsAdd(openings[i]);
			}

			AutoRefresh = autoRefresh;
		}


		/// <summary>
		/// Replaces the mesh openings with the slab's own openings followed by the given ones.
		/// Because the list is cleared first, extras from an earlier call are not kept, and a later
		/// setGeometry(true) drops these too. Unlike setGeometry, it has no dispatcher-thread
		/// check.
		/// </summary>
		public void AddOpenings(IEnumerable<List<PointD>> openings)
		{
			bool autoRefresh = AutoRefresh;

			AutoRefresh = false;

			m_mesh.OpeningsClear();

			foreach (List<PointD> opening in m_vGeometry.VirtualSlab.Openings)
				m_mesh.OpeningsAdd(opening);

			foreach (List<PointD> opening in openings)
				m_mesh.OpeningsAdd(opening);

			AutoRefresh = autoRefresh;
		}

		// ---------------------------------------------------------------------------------------------------------------
		// Edge Geometry

		private void OnMeshTriangulated(object sender, EventArgs e)
		{
			// Each open side adds its own batch of strips to the mesh; a closed side adds nothing.
			setEdgeFront();
			setEdgeRear();
			setEdgeLeft();
			setEdgeRight();
		}

		/// <summary>
		/// For each front opening contour, builds a box spanning the contour's X range, 0.05 thick
		/// and as tall as the mesh, and places it at the front face, z = Depth / 2. Each contour
		/// needs at least two points, and only the first two are read.
		/// </summary>
		private void setEdgeFront()
		{
			if (m_mesh.FrontOpen)
			{
				// With no contours the arrays are empty, but AddGeometry is still called with
				// them.
				int numGeometries = m_mesh.FrontContourOpening.Count;
				MeshGeometry3D[] geometries = new MeshGeometry3D[numGeometries];
				Transform3D[] transforms = new Transform3D[numGeometries];
				for (int contour = 0; contour < numGeometries; contour++)
				{
					double x1 = m_mesh.FrontContourOpening[contour][0].X;
					double x2 = m_mesh.FrontContourOpening[contour][1].X;

					// The box has its length along X, 0.05 of thickness along Y and the mesh
					// height along Z. The 90 degree turn about X below moves the thickness onto Z
					// and the height onto Y.
					Vector3D size = new Vector3D(Math.Abs(x2 - x1), 0.05, m_mesh.Height);
					EdgeTriangulator triangulator = getEdgeTriangulator(new Point3D(), size);

					geometries[contour] = triangulator.triangulate();

					Transform3DGroup transformGroup = new Transform3DGroup();
					TranslateTransform3D translateTransform = new TranslateTransform3D();
					RotateTransform3D rotateTransform = new RotateTransform3D();

					// If triangulator.Size.X equals the length given above, this is the contour's
					// midpoint: x1 = 1, x2 = 3 gives 3 - 2 / 2 = 2. The Z offset adds half the
					// thickness, 0.025, past the front face.
					translateTransform.OffsetX = Math.Max(x1, x2) - triangulator.Size.X / 2;
					translateTransform.OffsetZ = m_mesh.Depth / 2 + triangulator.Size.Y / 2;
					rotateTransform.Rotation = new AxisAngleRotation3D(new Vector3D(1, 0, 0), 90);

					// Transform3DGroup applies its children in order, so the box is rotated about
					// the origin before it is moved. Reversed, the rotation would swing the
					// already moved strip around the X axis.
					transformGroup.Children.Add(rotateTransform);
					transformGroup.Children.Add(translateTransform);
					transforms[contour] = transformGroup;
				}
				m_mesh.AddGeometry(geometries, transforms);
			}
		}

		/// <summary>
		/// Mirrors the front case for the rear face. The strip goes to z = -Depth / 2 minus half
		/// its thickness and is turned -90 degrees about X.
		/// </summary>
		private void setEdgeRear()
		{
			if (m_mesh.RearOpen)
			{
				int numGeometries = m_mesh.RearContourOpening.Count;
				MeshGeometry3D[] geometries = new MeshGeometry3D[numGeometries];
				Transform3D[] transforms = new Transform3D[numGeometries];
				for (int contour = 0; contour < numGeometries; contour++)
				{
					double x1 = m_mesh.RearContourOpening[contour][0].X;
					double x2 = m_mesh.RearContourOpening[contour][1].X;

					Vector3D size = new Vector3D(Math.Abs(x2 - x1), 0.05, m_mesh.Height);
					EdgeTriangulator triangulator = getEdgeTriangulator(new Point3D(), size);

					geometries[contour] = triangulator.triangulate();

					Transform3DGroup transformGroup = new Transform3DGroup();
					TranslateTransform3D translateTransform = new TranslateTransform3D();
					RotateTransform3D rotateTransform = new RotateTransform3D();

					// Min plus half the length gives the same midpoint as the front case: x1 = 1,
					// x2 = 3 gives 1 + 1 = 2.
					translateTransform.OffsetX = Math.Min(x1, x2) + triangulator.Size.X / 2;
					translateTransform.OffsetZ = -m_mesh.Depth / 2 - triangulator.Size.Y / 2;
					rotateTransform.Rotation = new AxisAngleRotation3D(new Vector3D(1, 0, 0), -90);

					transformGroup.Children.Add(rotateTransform);
					transformGroup.Children.Add(translateTransform);
					transforms[contour] = transformGroup;
				}
				m_mesh.AddGeometry(geometries, transforms);
			}
		}

		/// <summary>
		/// For the left face, the contour range is read from Z, and the strip is placed at x =
		/// -Width / 2 minus half its thickness.
		/// </summary>
		private void setEdgeLeft()
		{
			if (m_mesh.LeftOpen)
			{
				int numGeometries = m_mesh.LeftContourOpening.Count;
				MeshGeometry3D[] geometries = new MeshGeometry3D[numGeometries];
				Transform3D[] transforms = new Transform3D[numGeometries];
				for (int contour = 0; contour < numGeometries; contour++)
				{
					double z1 = m_mesh.LeftContourOpening[contour][0].Z;
					double z2 = m_mesh.LeftContourOpening[contour][1].Z;

					Vector3D size = new Vector3D(Math.Abs(z2 - z1), 0.05, m_mesh.Height);
					EdgeTriangulator triangulator = getEdgeTriangulator(new Point3D(), size);

					geometries[contour] = triangulator.triangulate();

					Transform3DGroup transformGroup = new Transform3DGroup();
					TranslateTransform3D translateTransform = new TranslateTransform3D();
					RotateTransform3D rotateTransform = new RotateTransform3D();
					RotateTransform3D rotateTransform2 = new RotateTransform3D();

					translateTransform.OffsetX = -m_mesh.Width / 2 - triangulator.Size.Y / 2;
					translateTransform.OffsetZ = Math.Min(z1, z2) + triangulator.Size.X / 2;
					// Turning -90 degrees about X and then 90 degrees about Y carries the box's
					// length from X onto Z, its thickness onto X, and its height onto Y.
					rotateTransform.Rotation = new AxisAngleRotation3D(new Vector3D(1, 0, 0), -90);
					rotateTransform2.Rotation = new AxisAngleRotation3D(new Vector3D(0, 1, 0), 90);

					transformGroup.Children.Add(rotateTransform);
					transformGroup.Children.Add(rotateTransform2);
					transformGroup.Children.Add(translateTransform);
					transforms[contour] = transformGroup;
				}
				m_mesh.AddGeometry(geometries, transforms);
			}
		}

		private void setEdgeRight()
		{
			if (m_mesh.RightOpen)
			{
				int numGeometries = m_mesh.RightContourOpening.Count;
				MeshGeometry3D[] geometries = new MeshGeometry3D[numGeometries];
				Transform3D[] transforms = new Transform3D[numGeometries];
				for (int contour = 0; contour < numGeometries; contour++)
				{
					double z1 = m_mesh.RightContourOpening[contour][0].Z;
					double z2 = m_mesh.RightContourOpening[contour][1].Z;

					Vector3D size = new Vector3D(Math.Abs(z2 - z1), 0.05, m_mesh.Height);
					EdgeTriangulator triangulator = getEdgeTriangulator(new Point3D(), size);

					geometries[contour] = triangulator.triangulate();

					Transform3DGroup transformGroup = new Transform3DGroup();
					TranslateTransform3D translateTransform = new TranslateTransform3D();
					RotateTransform3D rotateTransform = new RotateTransform3D();
					RotateTransform3D rotateTransform2 = new RotateTransform3D();

					// The right face lies at x = Width / 2 plus half the thickness. Max minus half
					// the length again gives the Z midpoint: z1 = -2, z2 = 0 gives 0 - 1 = -1.
					translateTransform.OffsetX = m_mesh.Width / 2 + triangulator.Size.Y / 2;
					translateTransform.OffsetZ = Math.Max(z1, z2) - triangulator.Size.X / 2;
					rotateTransform.Rotation = new AxisAngleRotation3D(new Vector3D(1, 0, 0), 90);
					rotateTransform2.Rotation = new AxisAngleRotation3D(new Vector3D(0, 1, 0), 90);

					transformGroup.Children.Add(rotateTransform);
					transformGroup.Children.Add(rotateTransform2);
					transformGroup.Children.Add(translateTransform);
					transforms[contour] = transformGroup;
				}
				m_mesh.AddGeometry(geometries, transforms);
			}
		}

		//----Common Method---------------------------------------------------------------------------

		private void setTransparency(Model3DGroup model, Byte alfa)
		{
			// Walks nested groups recursively and gives each GeometryModel3D front and back
			// brushes with the same RGB and the new alpha. Both materials must be a
			// DiffuseMaterial with a SolidColorBrush, or the color read throws.
			if (model == null) return;

			for (int i = 0; i < model.Children.Count; i++)
			{
				Model3D model3D = model.Children[i];
				if (model3D is Model3DGroup)
					setTransparency(model3D as Model3DGroup, alfa);
				else if (model3D is GeometryModel3D)
				{
					GeometryModel3D geometryModel = model3D as GeometryModel3D;
					var color = ((geometryModel.BackMaterial as DiffuseMaterial).Brush as System.Windows.Media.SolidColorBrush).Color;
					// New materials and brushes are assigned instead of editing the existing
					// brush's color.
					geometryModel.BackMaterial = new DiffuseMaterial(new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(alfa, color.R, color.G, color.B)));
					color = ((geometryModel.Material as DiffuseMaterial).Brush as System.Windows.Media.SolidColorBrush).Color;
					geometryModel.Material = new DiffuseMaterial(new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(alfa, color.R, color.G, color.B)));
				}
			}
		}

		private EdgeTriangulator getEdgeTriangulator(Point3D center, Vector3D size)
		{
			// Subdivision counts are ten per unit of size, with at least 5 along X and at least 1
			// along Y and Z; a 2 x 0.05 x 3 box gives 20, 1 and 30. Every box side except Bottom
			// is closed.
			return new EdgeTriangulator(center, size, Math.Max((int)(size.X * 10), 5), Math.Max((int)(size.Y * 10), 1), Math.Max((int)(size.Z * 10), 1))
			{ ClosedSides = EBoxSide.All & ~EBoxSide.Bottom };
		}
	}
}
