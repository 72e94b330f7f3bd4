/*
 * Builds the slab as a box mesh whose length, height, depth, centre and closed faces are computed
 * from the HDBS position in the data context and, after a calculation, from its rail list. An
 * EdgeableMeshBox supplies the geometry that a GeometryModel3D shows inside this container, and
 * the Size and CenterPoint dependency properties feed the mesh's Size and Center. The service
 * container yields a calculation service whose Calculated and Cleared events set or clear
 * RailList, and each RailList change recomputes size and centre. A new data context, or a relevant
 * property-name notification from it, recomputes the affected values while auto-refresh is
 * suspended.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using ASFrame.Extensions;
using Pririra.Graphic3D;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;
using SellaVia.Measurement;

namespace SOLRITO.Graphic3D.HDBS
{
    internal class Slab3D : AServiceContainerWrapper3D<IPositionHDBS>
    {
        #region Private Fields
        
        /// <summary>
        /// The mesh box computes the slab's geometry from Size, Center and ClosedSides; its
        /// Geometry object is shown through m_geometry.
        /// </summary>
        private EdgeableMeshBox m_mesh = new EdgeableMeshBox();

        private GeometryModel3D m_geometry = new GeometryModel3D();

        #endregion

        #region Protected Fields

        /// <summary>
        /// The <see cref="CalculationServiceKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey CalculationServiceKey =
            AHDBObject.RegisterReadOnly<ICalculationService, Slab3D>(nameof(CalculationService), null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// The <see cref="RailListKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey RailListKey =
            AHDBObject.RegisterReadOnly<IRailList, Slab3D>(nameof(RailList), null, new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// The <see cref="SizeKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey SizeKey =
            AHDBObject.RegisterReadOnly<Vector3D, Slab3D>(nameof(Size), default(Vector3D), new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        /// <summary>
        /// The <see cref="CenterPointKey"/> read-only dependency property key.
        /// </summary>
        protected static readonly DependencyPropertyKey CenterPointKey =
            AHDBObject.RegisterReadOnly<Point3D, Slab3D>(nameof(CenterPoint), default(Point3D), new PropertyChangedCallback(AGraphic3DBase.OnPropertyChanged));

        #endregion

        #region Public Dependency Properties

        /// <summary>
        /// The <see cref="CalculationServiceProperty"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty CalculationServiceProperty =
            CalculationServiceKey.DependencyProperty;

        /// <summary>
        /// The <see cref="RailListProperty"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty RailListProperty =
            RailListKey.DependencyProperty;

        /// <summary>
        /// The <see cref="SizeProperty"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty SizeProperty =
            SizeKey.DependencyProperty;

        /// <summary>
        /// The <see cref="CenterPointProperty"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty CenterPointProperty =
            CenterPointKey.DependencyProperty;
        #endregion

        #region Public Contstructors

        public Slab3D()
        {
            // The mesh's Geometry object is assigned to the model once here. Graphic3D sets the
            // model's front and back materials through the Geometry property.
            this.m_geometry.Geometry = this.m_mesh.Geometry;
            this.Add(this.m_geometry);

            // Starting faces until a data context is set; they match an end support without an L
            // console.
            m_mesh.ClosedSides = EBoxSide.Bottom | EBoxSide.Rear | EBoxSide.Top | EBoxSide.Right;

            // Enabling auto-refresh raises the AutoRefreshProperty change below, which switches on
            // the mesh's own auto-refresh.
            AutoRefresh = true;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the corresponding <see cref="GeometryModel3D"/>.
        /// </summary>
        public GeometryModel3D Geometry
        {
            // Exposes the model so the owner can set its materials; the Transparency branch later
            // changes the opacity of those materials.
            get { return m_geometry; }
        }

        /// <summary>
        /// Gets the <see cref="CalculationServiceProperty"/> dependency property.
        /// </summary>
        public ICalculationService CalculationService
        {
            get { return GetValue<ICalculationService>(CalculationServiceProperty); }
            private set { SetValue(CalculationServiceKey, value); }
        }

        /// <summary>
        /// Gets the value of the <see cref="RailListProperty"/> property.
        /// </summary>
        public IRailList RailList
        {
            get { return GetValue<IRailList>(RailListProperty); }
            private set { SetValue(RailListKey, value); }
        }

        /// <summary>
        /// Gets the value of the <see cref="SizeProperty"/> property.
        /// </summary>
        public Vector3D Size
        {
            // x is the total length across both sides, y is slab H and z is slab Beff, all in
            // LinearUnit. The setter is protected, so only the recalculations in this class change
            // it.
            get { return GetValue<Vector3D>(SizeProperty); }
            protected set { SetValue(SizeKey, value); }
        }

        /// <summary>
        /// Gets the value of the <see cref="CenterPointProperty"/> property.
        /// </summary>
        public Point3D CenterPoint
        {
            get { return GetValue<Point3D>(CenterPointProperty); }
            protected set { SetValue(CenterPointKey, value); }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Releases nothing itself. The calculation-service subscriptions are dropped in the
        /// ServiceContainer branch when the container becomes null, which Graphic3D.Dispose sets
        /// before disposing the slab.
        /// </summary>
        protected override void Dispose()
        {
        }
        /// <summary>
        /// 根据参数值变化，重新设置对应的对象.
        /// 通过用户元素变化事件 
        /// </summary>
        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            // Changes are first collected as deferred actions so that all of them run under one
            // suspension of auto-refresh.
            var changedPropertyList = new List<System.Action>();
            switch (args.PropertyName)
            {
                // A support-type change affects length, centre and faces, because getBoxLength,
                // getBoxCenter and getClosedSide all branch on the support type.
                case "Common.SupportType":
                    changedPropertyList.Add(() => this.Size = this.getBoxSize((IPositionHDBS)this.DataContext));
                    changedPropertyList.Add(() => this.CenterPoint = this.getBoxCenter((IPositionHDBS)this.DataContext));
                    changedPropertyList.Add(() => this.m_mesh.ClosedSides = this.getClosedSide((IPositionHDBS)this.DataContext));
                    break;
                // Beff is the depth, H is the height and the padding at both ends, and D sets the
                // default reach of six times D on each side.
                case "Slab.Beff":
                case "Slab.D":
                case "Slab.H":
                    changedPropertyList.Add(() => Size = this.getBoxSize((IPositionHDBS)DataContext));
                    break;
                // The width option decides only whether the front and left faces are closed.
                case "Slab.SlabWidthOption":
                    changedPropertyList.Add(() => this.m_mesh.ClosedSides = this.getClosedSide((IPositionHDBS)DataContext));
                    break;
                default:
                    break;
            }
            // Property names not listed cause no work and leave AutoRefresh untouched.
            if (changedPropertyList.Count > 0)
            {
                // The previous flag is restored afterwards rather than forced to true, so
                // auto-refresh that was already off stays off.
                var enableAutoRefresh = AutoRefresh;
                AutoRefresh = false;
                foreach (var change in changedPropertyList)
                {
                    // Each Size or CenterPoint assignment runs its branch below and updates the
                    // mesh. A Size change also reaches the size listener in Graphic3D, which
                    // copies it to the support and bar list.
                    change.Invoke();
                }
                AutoRefresh = enableAutoRefresh;
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == DataContextProperty)
            {
                // The same suspend-and-restore pattern applies while the new position's values are
                // written.
                var enableAutoRefresh = AutoRefresh;
                AutoRefresh = false;
                var position = (IPositionHDBS)args.NewValue;
                // This call runs before the null check, so a cleared data context also passes
                // through it.
                this.changeDataContextEvent(args);
                // With a null data context, the box keeps its last size, centre and faces.
                if (position != null)
                {
                    Size = this.getBoxSize(position);
                    CenterPoint = this.getBoxCenter(position);
                    this.m_mesh.ClosedSides = this.getClosedSide(position);
                }

                AutoRefresh = enableAutoRefresh;
            }
            else if (args.Property == TransparencyProperty)
            {
                var transparency = (double)args.NewValue;

                // The percentage is turned into opacity: 40 gives 1 - 0.4 = 0.6, 0 gives 1.0 and
                // 100 gives 0. The as-cast passes null for any material that is not a
                // DiffuseMaterial.
                this.tryMakeTransparent(this.m_geometry.Material as DiffuseMaterial, 1.0d - transparency / 100.0d);
                this.tryMakeTransparent(this.m_geometry.BackMaterial as DiffuseMaterial, 1.0d - transparency / 100.0d);
            }
            else if (args.Property == AutoRefreshProperty)
            {
                // The mesh follows this object's flag, which is how each suspension above reaches
                // the geometry.
                this.m_mesh.AutoRefresh = (bool)args.NewValue;
            }
            else if (args.Property == ServiceContainerProperty)
            {
                var hasValue = args.NewValue != null;
                var serviceContainer = (IApplicationService)args.NewValue;

                // A null container yields a null calculation service, and the branch below then
                // unsubscribes from the previous service.
                CalculationService = hasValue ? serviceContainer.GetService<ICalculationService>() : null;
            }
            else if (args.Property == CalculationServiceProperty)
            {
                // The handlers move from the old service to the new one, so this slab listens to
                // at most one service at a time.
                if (args.OldValue != null)
                {
                    ((ICalculationService)args.OldValue).Calculated -= OnCalculated;
                    ((ICalculationService)args.OldValue).Cleared -= OnCleared;
                }
                if (args.NewValue != null)
                {
                    ((ICalculationService)args.NewValue).Calculated += OnCalculated;
                    ((ICalculationService)args.NewValue).Cleared += OnCleared;
                }
            }
            else if (args.Property == RailListProperty)
            {
                // Rails change the reach on each side, so size and centre are recomputed together;
                // the closed faces do not depend on rails.
                Size = this.getBoxSize((IPositionHDBS)DataContext);
                CenterPoint = this.getBoxCenter((IPositionHDBS)DataContext);
            }
            else if (args.Property == SizeProperty)
            {
                // The mesh's dimensions are written only here and in the CenterPoint branch.
                this.m_mesh.Size = (Vector3D)args.NewValue;
            }
            else if (args.Property == CenterPointProperty)
            {
                this.m_mesh.Center = (Point3D)args.NewValue;
            }
        }

        protected virtual void OnCalculated(object sender, EventArgs e)
        {
            // After each calculation, the rail list is taken from the data context, read as
            // IBasePosition. Assigning it runs the RailList branch, which resizes the box.
            RailList = ((IBasePosition)DataContext).RailList;
        }

        protected virtual void OnCleared(object sender, EventArgs e)
        {
            // With no rail list, getRailLength reports no rails and the box falls back to its
            // default reach.
            RailList = null;
        }

        /// <summary>
        /// 根据支座图座取闭合的面
        /// </summary>
        protected EBoxSide getClosedSide(IPositionHDBS position)
        {
            // An end support also closes the right end. Other support types leave it open, where the
            // slab continues.
            var closedSide = (position.Common.SupportType == ESupportType.EndSupport ? EBoxSide.Bottom | EBoxSide.Rear | EBoxSide.Top | EBoxSide.Right
              : EBoxSide.Bottom | EBoxSide.Rear | EBoxSide.Top);
            // An L console additionally closes the front and left faces for any support type. An
            // end support with an L console therefore closes all six sides, and an intermediate
            // support with one closes every side except the right.
            if (position.Geometry.Slab.SlabWidthOption == ESlabWidthOption.LConsole)
            {
                closedSide |= EBoxSide.Front | EBoxSide.Left;
            }
            return closedSide;
        }
        /// <summary>
        /// 获取方块的位置
        /// </summary>
        protected Point3D getBoxCenter(IPositionHDBS position)
        {
            double x = 0;
            double y = 0;
            double z = 0;
            // Only an intermediate support can extend unevenly to both sides, so only that support type
            // moves the centre along x. Other types keep x at 0.
            if (position.Common.SupportType == ESupportType.IntermediatesSupports)
            {
                var left = 0d;
                var right = 0d;
                getBoxLength(position, out left, out right);
                // x is the midpoint of the span from -|left| to |right|. Both branches compute
                // (|right| - |left|) / 2, with the sign following the longer side. For example,
                // left = -1450 and right = 2050 give x = 300, and equal reaches give 0.
                if (Math.Abs(right) > Math.Abs(left))
                {
                    x += (Math.Abs(right) - Math.Abs(left)) / 2;
                }
                else
                {
                    x -= (Math.Abs(left) - Math.Abs(right)) / 2;
                }
            }
            return new Point3D(x, y, z);
        }
        /// <summary>
        /// 获取方块的大小
        /// </summary>
        protected Vector3D getBoxSize(IPositionHDBS position)
        {
            var left = 0d;
            var right = 0d;
            // The two extents come back signed, with left at or below zero and right at or above
            // it.
            getBoxLength(position, out left, out right);
            // Length is the total span across both sides. For an intermediate support with no rails, D =
            // 200 and H = 250 (in LinearUnit): left = -1200 - 250 = -1450, right = 1450, so x =
            // 2900.
            var x = Math.Abs(left) + Math.Abs(right);
            // y and z take H and Beff as given after unit conversion. x is a sum of absolute
            // values, so it cannot be negative.
            var y = position.Geometry.Slab.H.get_Value(LinearUnit);
            var z = position.Geometry.Slab.Beff.get_Value(LinearUnit);
            //当 x<0, y<0, z< 0 Mesh异常，不能显示
            return new Vector3D(x, y, z);
        }
        /// <summary>
        /// 获取板块长度值
        /// </summary>
        private void getBoxLength(IPositionHDBS position, out double left, out double right)
        {
            left = 0d;
            right = 0d;
            // The default reach on each side is six times D, in LinearUnit.
            var length = 6 * position.Geometry.Slab.D.get_Value(LinearUnit);
            // When rails exist, their reach on each side replaces the defaults directly, and only
            // the H padding below is added.
            if (!this.getRailLength(position, RailList, out left, out right))
            {
                if (position.Common.SupportType == ESupportType.IntermediatesSupports)
                {
                    // Only an intermediate support reaches out on the left side by default.
                    left = -length;
                }
                right = length;
            }
            // Both ends are then padded by H. For example, with no rails, D = 200 and H = 250,
            // right becomes 1200 + 250 = 1450.
            left -= position.Geometry.Slab.H.get_Value(LinearUnit);
            right += position.Geometry.Slab.H.get_Value(LinearUnit);
        }

        /// <summary>
        /// 获取钢轨长度
        /// </summary>
        private bool getRailLength(IPositionHDBS position, IRailList railList, out double left, out double right)
        {
            var hasRail = false;
            // Both sides are seeded with the ±6·D default, so the Max and Min below let rails
            // widen the reach but never shrink it.
            right = 6 * position.Geometry.Slab.D.get_Value(LinearUnit);
            left = -6 * position.Geometry.Slab.D.get_Value(LinearUnit);
            // A null or empty list leaves the defaults in place and returns false.
            if (position != null && railList != null && railList.Count > 0)
            {
                hasRail = true;
                foreach (var item in railList)
                {
                    switch (position.AnchorConfig.Alignment)
                    {
                        case EAnchorAlignment.Plumb:
                            // An insert point at X ≥ 0 widens the right side and a negative one
                            // widens the left; X = 0 counts as right. Rail values are read in
                            // millimetres and converted to LinearUnit before the comparison.
                            if (item.InsertPoint.X >= 0)
                            {
                                // With plumb alignment, a rail runs from its insert point outward
                                // by its length, so its far end sets the reach.
                                right = Math.Max(right, Linear.Create((item.InsertPoint.X + item.Length), Linear.mm).get_Value(LinearUnit));
                            }
                            else
                            {
                                // The far end lies toward more negative x. For example, with
                                // LinearUnit in millimetres and D = 200, a rail at X = -1000 with
                                // length 500 gives -1500, which replaces the default -1200.
                                left = Math.Min(left, Linear.Create((item.InsertPoint.X - item.Length), Linear.mm).get_Value(LinearUnit));
                            }

                            break;
                        case EAnchorAlignment.Parallel:
                            if (item.InsertPoint.X >= 0)
                            {
                                // With parallel alignment, only the insert point counts toward the
                                // reach, not the rail length.
                                right = Math.Max(right, Linear.Create(item.InsertPoint.X, Linear.mm).get_Value(LinearUnit));
                            }
                            else
                            {
                                // Parallel rails on the left compare only their insert point
                                // against the current left reach.
                                left = Math.Min(left, Linear.Create(item.InsertPoint.X, Linear.mm).get_Value(LinearUnit));
                            }
                            break;
                        default:
                            break;
                    }

                }
            }
            // Returns true whenever the list holds any rail, even if no rail passed the defaults
            // or the alignment matched neither case.
            return hasRail;
        }
        #endregion
    }
}
