/*
 * Builds a WPF 3D visual whose Content is one Model3DGroup, transformed by one Transform3DGroup
 * made of a centre translation, a further translation and three rotations. All of this state lives
 * in read-only dependency properties created in the constructor. Their change callbacks go to
 * OnInternalPropertyChanged, which re-links the group, the model and the transforms whenever one
 * of them is replaced. Reads and writes go through helpers that run synchronously on the owning
 * dispatcher when called from another thread. Mouse events from EventSource are hit-tested against
 * Viewport and passed to overridable handlers along with any mesh hit.
 */
using ASFrame.Extensions;
using Petzold.Media3D;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Threading;
using SOLRITO.Contracts;
using System.Diagnostics;
using SellaVia.Measurement;
using DependencyProperty = System.Windows.DependencyProperty;

namespace SOLRITO.Graphic3D
{
	/// <summary>
	/// Subclasses put models in with Add, place them with center, transform and the rotate methods,
	/// and handle public property changes by implementing OnPropertyChanged.
	/// </summary>
	internal abstract class AGraphic3DBase : ModelVisual3D
	{
		/// <summary>
		/// Raised only through requestZoom, with empty arguments.
		/// </summary>
		public event EventHandler ZoomRequest;

		/// <summary>
		/// These keyed properties can only be written inside this class or its subclasses. Every
		/// change, including the first assignment in the constructor, runs
		/// OnInternalPropertyChanged.
		/// </summary>
		protected static readonly DependencyPropertyKey ModelGroupKey = AHDBObject.RegisterReadOnly<Model3DGroup, AGraphic3DBase>(nameof(ModelGroup), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty ModelGroupProperty = ModelGroupKey.DependencyProperty;
		protected static readonly DependencyPropertyKey TransformGroupKey = AHDBObject.RegisterReadOnly<Transform3DGroup, AGraphic3DBase>(nameof(TransformGroup), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty TransformGroupProperty = TransformGroupKey.DependencyProperty;
		protected static readonly DependencyPropertyKey CenterKey = AHDBObject.RegisterReadOnly<TranslateTransform3D, AGraphic3DBase>(nameof(Center), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty CenterProperty = CenterKey.DependencyProperty;
		protected static readonly DependencyPropertyKey TransformationKey = AHDBObject.RegisterReadOnly<TranslateTransform3D, AGraphic3DBase>(nameof(Transformation), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty TransformationProperty = TransformationKey.DependencyProperty;
		protected static readonly DependencyPropertyKey RotationXKey = AHDBObject.RegisterReadOnly<RotateTransform3D, AGraphic3DBase>(nameof(RotationX), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty RotationXProperty = RotationXKey.DependencyProperty;
		protected static readonly DependencyPropertyKey RotationYKey = AHDBObject.RegisterReadOnly<RotateTransform3D, AGraphic3DBase>(nameof(RotationY), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty RotationYProperty = RotationYKey.DependencyProperty;
		protected static readonly DependencyPropertyKey RotationZKey = AHDBObject.RegisterReadOnly<RotateTransform3D, AGraphic3DBase>(nameof(RotationZ), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty RotationZProperty = RotationZKey.DependencyProperty;
		/// <summary>
		/// Transparency, Viewport and AutoRefresh go straight to the subclass's OnPropertyChanged.
		/// EventSource is first rewired in OnInternalPropertyChanged and then forwarded.
		/// </summary>
		public static readonly DependencyProperty TransparencyProperty = AHDBObject.Register<double, AGraphic3DBase>(nameof(Transparency), 0, OnPropertyChanged);
		public static readonly DependencyProperty ViewportProperty = AHDBObject.Register<Viewport3D, AGraphic3DBase>(nameof(Viewport), null, OnPropertyChanged);
		public static readonly DependencyProperty EventSourceProperty = AHDBObject.Register<FrameworkElement, AGraphic3DBase>(nameof(EventSource), null, OnInternalPropertyChanged);
		public static readonly DependencyProperty AutoRefreshProperty = AHDBObject.Register<bool, AGraphic3DBase>(nameof(AutoRefresh), false, OnPropertyChanged);

		/// <summary>
		/// The five transforms are assigned while TransformGroup is still null, so their callbacks
		/// add nothing. Setting TransformGroup next makes its callback append all five in the order
		/// Center, Transformation, RotationX, RotationY, RotationZ. ModelGroup comes last so that
		/// its callback can attach the finished group.
		/// </summary>
		protected AGraphic3DBase()
		{
			Center = new TranslateTransform3D();
			Transformation = new TranslateTransform3D();
			RotationX = new RotateTransform3D();
			RotationY = new RotateTransform3D();
			RotationZ = new RotateTransform3D();
			TransformGroup = new Transform3DGroup();
			ModelGroup = new Model3DGroup();
		}

		protected Model3DGroup ModelGroup { [DebuggerStepThrough] get => GetValue<Model3DGroup>(this, ModelGroupProperty); [DebuggerStepThrough] private set => SetValue(this, ModelGroupKey, value); }
		protected Transform3DGroup TransformGroup { [DebuggerStepThrough] get => GetValue<Transform3DGroup>(this, TransformGroupProperty); [DebuggerStepThrough] private set => SetValue(this, TransformGroupKey, value); }

		public TranslateTransform3D Center { [DebuggerStepThrough] get => GetValue<TranslateTransform3D>(this, CenterProperty); [DebuggerStepThrough] private set => SetValue(this, CenterKey, value); }
		public TranslateTransform3D Transformation { [DebuggerStepThrough] get => GetValue<TranslateTransform3D>(this, TransformationProperty); [DebuggerStepThrough] private set => SetValue(this, TransformationKey, value); }
		public RotateTransform3D RotationX { [DebuggerStepThrough] get => GetValue<RotateTransform3D>(this, RotationXProperty); [DebuggerStepThrough] protected set => SetValue(this, RotationXKey, value); }
		public RotateTransform3D RotationY { [DebuggerStepThrough] get => GetValue<RotateTransform3D>(this, RotationYProperty); [DebuggerStepThrough] protected set => SetValue(this, RotationYKey, value); }
		public RotateTransform3D RotationZ { [DebuggerStepThrough] get => GetValue<RotateTransform3D>(this, RotationZProperty); [DebuggerStepThrough] protected set => SetValue(this, RotationZKey, value); }

		protected MeasurementUnit<Linear> LinearUnit => Linear.m;
		protected MeasurementUnit<Degree> DegreeUnit => Degree.DEG;

		public double Transparency { [DebuggerStepThrough] get => GetValue<double>(this, TransparencyProperty); [DebuggerStepThrough] set => SetValue(this, TransparencyProperty, value); }
		public bool AutoRefresh { [DebuggerStepThrough] get => GetValue<bool>(this, AutoRefreshProperty); [DebuggerStepThrough] set => SetValue(this, AutoRefreshProperty, value); }
		public Viewport3D Viewport { [DebuggerStepThrough] get => GetValue<Viewport3D>(this, ViewportProperty); [DebuggerStepThrough] set => SetValue(this, ViewportProperty, value); }
		public FrameworkElement EventSource { [DebuggerStepThrough] get => GetValue<FrameworkElement>(this, EventSourceProperty); [DebuggerStepThrough] set => SetValue(this, EventSourceProperty, value); }

		[DebuggerStepThrough]
		protected static void OnPropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
			=> (obj as AGraphic3DBase).OnPropertyChanged(args);
		private static void OnInternalPropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs args)
			=> (obj as AGraphic3DBase).OnInternalPropertyChanged(args);

		/// <summary>
		/// On the owning thread this reads directly. On any other thread it calls itself through
		/// Dispatcher.Invoke at Normal priority, so the caller blocks until the UI thread has done
		/// the read.
		/// </summary>
		[DebuggerStepThrough]
		protected static T GetValue<T>(DependencyObject obj, DependencyProperty dp)
			=> obj.CheckAccess() ? (T)obj.GetValue(dp) : (T)obj.Dispatcher.Invoke(DispatcherPriority.Normal, new Func<DependencyObject, DependencyProperty, T>(GetValue<T>), obj, dp);

		/// <summary>
		/// This is the write counterpart of GetValue for ordinary properties. From another thread
		/// it waits until the dispatcher has applied the value.
		/// </summary>
		[DebuggerStepThrough]
		protected static void SetValue<T>(DependencyObject obj, DependencyProperty dp, T value)
		{
			if (obj.CheckAccess())
				obj.SetValue(dp, value);
			else obj.Dispatcher.Invoke(DispatcherPriority.Normal,
					new Action<DependencyObject, DependencyProperty, T>(SetValue), obj, dp, value);
		}

		/// <summary>
		/// Read-only properties can only be written through their key, so this overload exists for
		/// the keyed properties above.
		/// </summary>
		[DebuggerStepThrough]
		protected static void SetValue<T>(DependencyObject obj, DependencyPropertyKey dpk, T value)
		{
			if (obj.CheckAccess())
				obj.SetValue(dpk, value);
			else obj.Dispatcher.Invoke(DispatcherPriority.Normal,
					new Action<DependencyObject, DependencyPropertyKey, T>(SetValue), obj, dpk, value);
		}

		/// <summary>
		/// The same reads and writes on this element.
		/// </summary>
		[DebuggerStepThrough]
		protected T GetValue<T>(DependencyProperty dp) => GetValue<T>(this, dp);

		/// <summary>
		/// This overload only takes a key, so it writes keyed properties only.
		/// </summary>
		[DebuggerStepThrough]
		protected void SetValue<T>(DependencyPropertyKey dpk, T value) => SetValue(this, dpk, value);

		#region Add/Remove Model

		/// <summary>
		/// Returns false and changes nothing when the model is already a child, so a model is never
		/// listed twice. Returns true after appending it.
		/// </summary>
		public bool Add(Model3D child)
		{
			var retVal = !ModelGroup.Children.Contains(child);
			if (retVal)
				ModelGroup.Children.Add(child);
			return retVal;
		}

		/// <summary>
		/// Returns false when the model is not a child, and true after removing it.
		/// </summary>
		public bool Remove(Model3D child)
		{
			var retVal = ModelGroup.Children.Contains(child);
			if (retVal)
				ModelGroup.Children.Remove(child);
			return retVal;
		}

		/// <summary>
		/// Adds the visual's Content model rather than the visual itself. A null visual gives
		/// false.
		/// </summary>
		public bool Add(ModelVisual3D child)
		{
			return null != child && Add(child.Content);
		}
		public bool Remove(ModelVisual3D child)
		{
			return null != child && Remove(child.Content);
		}
		#endregion

		#region Coordinate system
		/// <summary>
		/// Moves only the Center offset and leaves Transformation as it is. For example, after
		/// transform(1,2,3) that offset remains, whereas the x,y,z overload below resets it to
		/// zero.
		/// </summary>
		public void center(Point3D center)
		{
			Center.OffsetX = center.X;
			Center.OffsetY = center.Y;
			Center.OffsetZ = center.Z;
		}

		public void center(double x, double y, double z)
		{
			Transformation.OffsetX = 0;
			Transformation.OffsetY = 0;
			Transformation.OffsetZ = 0;
			Center.OffsetX = x;
			Center.OffsetY = y;
			Center.OffsetZ = z;
		}

		/// <summary>
		/// Offsets are absolute, not cumulative. Calling transform(1,0,0) twice leaves OffsetX at
		/// 1.
		/// </summary>
		public void transform(double x, double y, double z)
		{
			Transformation.OffsetX = x;
			Transformation.OffsetY = y;
			Transformation.OffsetZ = z;
		}


		#endregion

		#region Rotation
		/// <summary>
		/// The pivot of all three rotations is the current Center offset.
		/// </summary>
		public virtual void rotate(double x, double y, double z)
		{
			rotate(new Point3D(Center.OffsetX, Center.OffsetY, Center.OffsetZ), x, y, z);
		}

		/// <summary>
		/// The whole angle is applied about the normalised vector through RotationX; the Y and Z
		/// rotations are reset to zero.
		/// </summary>
		public void rotate(Vector3D vector, double angle)
		{
			vector.Normalize();
			RotationX.Rotation = new AxisAngleRotation3D(vector, angle);
			// Only the angles of the Y and Z rotations become zero. Their pivots are left as they
			// were.
			rotateY(0);
			rotateZ(0);
		}

		/// <summary>
		/// Each axis gets its pivot before its angle. In the group, the X rotation is applied
		/// before Y, and Y before Z.
		/// </summary>
		public void rotate(Point3D center, double x, double y, double z)
		{
			rotateX(center, x);
			rotateY(center, y);
			rotateZ(center, z);
		}

		public void centerRotation(Point3D center)
		{
			centerRotationX(center);
			centerRotationY(center);
			centerRotationZ(center);
		}

		/// <summary>
		/// Sets a separate pivot for each axis rotation.
		/// </summary>
		public void centerRotation(Point3D centerX, Point3D centerY, Point3D centerZ)
		{
			centerRotationX(centerX);
			centerRotationY(centerY);
			centerRotationZ(centerZ);
		}
		public void rotateX(Point3D center, double value)
		{
			centerRotationX(center);
			rotateX(value);
		}
		public void rotateX(double value)
		{
			rotateX(value, 1);
		}
		/// <summary>
		/// The sign of xAxis sets the axis direction. rotateX(30, -1) turns the same way as
		/// rotateX(-30).
		/// </summary>
		public void rotateX(double value, double xAxis)
		{
			// Only the Rotation of the existing RotateTransform3D changes. The object stays in
			// TransformGroup, so no group callback runs.
			RotationX.Rotation = new AxisAngleRotation3D(new Vector3D(xAxis, 0, 0), value);
		}
		public void centerRotationX(Point3D center)
		{
			RotationX.CenterX = center.X;
			RotationX.CenterY = center.Y;
			RotationX.CenterZ = center.Z;
		}

		public void rotateY(Point3D center, double value)
		{
			centerRotationY(center);
			rotateY(value);
		}
		public void rotateY(double value)
		{
			rotateY(value, 1);
		}
		public void rotateY(double value, double yAxis)
		{
			RotationY.Rotation = new AxisAngleRotation3D(new Vector3D(0, yAxis, 0), value);
		}
		public void centerRotationY(Point3D center)
		{
			RotationY.CenterX = center.X;
			RotationY.CenterY = center.Y;
			RotationY.CenterZ = center.Z;
		}

		public void rotateZ(Point3D center, double value)
		{
			centerRotationZ(center);
			rotateZ(value);
		}
		public void rotateZ(double value)
		{
			rotateZ(value, 1);
		}
		public void rotateZ(double value, double zAxis)
		{
			RotationZ.Rotation = new AxisAngleRotation3D(new Vector3D(0, 0, zAxis), value);
		}
		public void centerRotationZ(Point3D center)
		{
			RotationZ.CenterX = center.X;
			RotationZ.CenterY = center.Y;
			RotationZ.CenterZ = center.Z;
		}
		#endregion Rotation

		protected abstract void OnPropertyChanged(DependencyPropertyChangedEventArgs args);
		private void OnInternalPropertyChanged(DependencyPropertyChangedEventArgs args)
		{
			// A replaced model group gets the current transform group and becomes the visual's
			// Content. A null group clears Content.
			if (args.Property == ModelGroupProperty)
			{
				if (null != ModelGroup)
					ModelGroup.Transform = TransformGroup;

				Content = ModelGroup;
			}
			else
			if (args.Property == TransformGroupProperty)
			{
				if (null != TransformGroup && null != TransformGroup)
				{
					// The Contains checks keep each transform in the group once. Append order is
					// composition order: Center, then Transformation, then the X, Y and Z
					// rotations, each about its own pivot.
					if (!TransformGroup.Children.Contains(Center))
						TransformGroup.Children.Add(Center);
					if (!TransformGroup.Children.Contains(Transformation))
						TransformGroup.Children.Add(Transformation);
					if (!TransformGroup.Children.Contains(RotationX))
						TransformGroup.Children.Add(RotationX);
					if (!TransformGroup.Children.Contains(RotationY))
						TransformGroup.Children.Add(RotationY);
					if (!TransformGroup.Children.Contains(RotationZ))
						TransformGroup.Children.Add(RotationZ);
				}

				// The new group has to be reattached because ModelGroup still points at the old
				// one.
				if (null != ModelGroup)
					ModelGroup.Transform = TransformGroup;

				// The visual's own Transform stays identity, as the group already applies through
				// ModelGroup.
				Transform = Transform3D.Identity;
			}
			else
			if (args.Property == CenterProperty)
			{
				// A replaced transform is removed and the new one is appended at the end. So
				// replacing RotationX after construction makes it apply after RotationZ, not
				// first.
				if (null != TransformGroup)
				{
					if (TransformGroup.Children.Contains((Transform3D)args.OldValue))
						TransformGroup.Children.Remove((Transform3D)args.OldValue);

					if (!TransformGroup.Children.Contains((Transform3D)args.NewValue))
						TransformGroup.Children.Add((Transform3D)args.NewValue);
				}
			}
			else
			if (args.Property == TransformationProperty)
			{
				if (null != TransformGroup)
				{
					if (TransformGroup.Children.Contains((Transform3D)args.OldValue))
						TransformGroup.Children.Remove((Transform3D)args.OldValue);

					if (!TransformGroup.Children.Contains((Transform3D)args.NewValue))
						TransformGroup.Children.Add((Transform3D)args.NewValue);
				}
			}
			else
			if (args.Property == RotationXProperty)
			{
				if (null != TransformGroup)
				{
					if (TransformGroup.Children.Contains((Transform3D)args.OldValue))
						TransformGroup.Children.Remove((Transform3D)args.OldValue);

					if (!TransformGroup.Children.Contains((Transform3D)args.NewValue))
						TransformGroup.Children.Add((Transform3D)args.NewValue);
				}
			}
			else
			if (args.Property == RotationYProperty)
			{
				if (null != TransformGroup)
				{
					if (TransformGroup.Children.Contains((Transform3D)args.OldValue))
						TransformGroup.Children.Remove((Transform3D)args.OldValue);

					if (!TransformGroup.Children.Contains((Transform3D)args.NewValue))
						TransformGroup.Children.Add((Transform3D)args.NewValue);
				}
			}
			else
			if (args.Property == RotationZProperty)
			{
				if (null != TransformGroup)
				{
					if (TransformGroup.Children.Contains((Transform3D)args.OldValue))
						TransformGroup.Children.Remove((Transform3D)args.OldValue);

					if (!TransformGroup.Children.Contains((Transform3D)args.NewValue))
						TransformGroup.Children.Add((Transform3D)args.NewValue);
				}
			}
			else
			if (args.Property == EventSourceProperty)
			{
				// Handlers move from the old element to the new one, so only the current
				// EventSource drives hit tests.
				var fe = args.OldValue as FrameworkElement;
				if (null != fe)
				{
					fe.MouseDown -= OnViewportMouseDown;
					fe.MouseMove -= OnViewportMouseMove;
					fe.MouseUp -= OnViewportMouseUp;
				}
				fe = args.NewValue as FrameworkElement;
				if (null != fe)
				{
					fe.MouseDown += OnViewportMouseDown;
					fe.MouseMove += OnViewportMouseMove;
					fe.MouseUp += OnViewportMouseUp;
				}

				// The subclass also sees EventSource changes, after the rewiring.
				OnPropertyChanged(args);
			}

		}

		/// <summary>
		/// Mouse-up does nothing in the base and is not hit-tested.
		/// </summary>
		protected virtual void OnViewportMouseUp(object sender, MouseButtonEventArgs args)
		{ }
		protected virtual void OnViewportMouseMove(object sender, MouseEventArgs args)
			=> OnViewportMouseEvent(sender, args, OnMouseMove);

		protected virtual void OnViewportMouseDown(object sender, MouseButtonEventArgs args)
			=> OnViewportMouseEvent(sender, args, OnMouseDown);

		/// <summary>
		/// Skipped when Viewport is unset or the event is already handled. Otherwise the handler is
		/// always called, with isHit false on a miss. The position is taken relative to Viewport.
		/// </summary>
		protected void OnViewportMouseEvent<T>(object sender, T args, MouseEventHandler<T> handler) where T : MouseEventArgs
		{
			if (null != Viewport && !args.Handled)
			{
				var pos = args.GetPosition(Viewport);
				RayMeshGeometry3DHitTestResult rayMeshResult = null;

				bool isHit = testHit(VisualTreeHelper.HitTest(Viewport, pos), out rayMeshResult);

				handler(sender, args, isHit, rayMeshResult);
			}
		}

		protected virtual void OnMouseMove(object sender, MouseEventArgs args, bool isHit, RayMeshGeometry3DHitTestResult result)
		{ }
		protected virtual void OnMouseDown(object sender, MouseButtonEventArgs args, bool isHit, RayMeshGeometry3DHitTestResult result)
		{ }

		/// <summary>
		/// Only ray hits on a mesh go to the overridable check; anything else gives false and a
		/// null result. A mesh result is still passed out when the check says false, so handlers
		/// can receive a non-null result with isHit false.
		/// </summary>
		bool testHit(HitTestResult result, out RayMeshGeometry3DHitTestResult rayMeshResult)
		{
			rayMeshResult = null;
			bool ret = false;

			var ray = result as RayHitTestResult;
			if (null != ray)
			{
				rayMeshResult = ray as RayMeshGeometry3DHitTestResult;
				if (null != rayMeshResult)
					ret = testHit(rayMeshResult);
			}

			return ret;
		}

		/// <summary>
		/// The base never reports a hit. Overrides decide which mesh hits count.
		/// </summary>
		protected internal virtual bool testHit(RayMeshGeometry3DHitTestResult result)
		{ return false; }

		protected virtual void OnOptionsChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args) { }

		/// <summary>
		/// Sets the opacity on the material's brush, not on the material. Returns false only for a
		/// null material.
		/// </summary>
		protected bool tryMakeTransparent(DiffuseMaterial material, double opacity)
		{
			var retVal = material != null;
			if (null != material)
				material.Brush.Opacity = opacity;

			return retVal;
		}

		/// <summary>
		/// Does nothing when no one subscribes to ZoomRequest.
		/// </summary>
		protected void requestZoom()
		{
			if (ZoomRequest != null)
				ZoomRequest(this, EventArgs.Empty);
		}

		/// <summary>
		/// Mouse handlers receive the original arguments plus the hit outcome from testHit.
		/// </summary>
		protected delegate void MouseEventHandler<T>(object sender, T args, bool isHit, RayMeshGeometry3DHitTestResult result) where T : MouseEventArgs;
	}
}
