/*
 * Draws a support as a box mesh beside a slab, with its size and placement taken from an HDBS
 * position. The first OnPropertyChanged maps named data changes to updates of the mesh's size,
 * center or closed sides. The dependency-property handler sets all three when the data context
 * changes and recenters the box when SlabSize changes. Both handlers make their updates with
 * AutoRefresh off and then restore the previous value, so the mesh's auto refresh stays off while
 * several values change.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.HDBS;
using SellaVia.Measurement;
using System.Collections.Generic;
using System.ComponentModel;

namespace SOLRITO.Graphic3D.HDBS
{
    internal class Support3D : AServiceContainerWrapper3D<IPositionHDBS>
    {
        private EdgeableMeshBox m_mesh = new EdgeableMeshBox();
        private GeometryModel3D m_geometry = new GeometryModel3D();

        // Dependencyproperties
        public static readonly DependencyProperty SlabSizeProperty = AHDBObject.Register<Vector3D, Support3D>("SlabSize", default(Vector3D), AGraphic3DBase.OnPropertyChanged);

        public Support3D()
        {
            // The model gets the mesh's geometry here, once, and later mesh changes are made
            // through m_mesh alone.
            m_geometry.Geometry = (MeshGeometry3D)m_mesh.Geometry;
            this.Add(m_geometry);
            // XOR clears the Front and Rear bits from All, leaving Left, Right, Top and Bottom
            // closed. This is the same value getClosedSide returns for every option except
            // SlabWidth.
            this.m_mesh.ClosedSides = EBoxSide.All ^ EBoxSide.Front ^ EBoxSide.Rear;
            // Set last, after the mesh is wired up, so that the AutoRefresh branch of the
            // dependency-property handler can pass true on to the mesh.
            this.AutoRefresh = true;
        }
        public GeometryModel3D Geometry
        {
            get { return m_geometry; }
        }
        public Vector3D SlabSize
        {
            [DebuggerStepThrough]
            get { return AGraphic3DBase.GetValue<Vector3D>(this, SlabSizeProperty); }
            [DebuggerStepThrough]
            set { AGraphic3DBase.SetValue<Vector3D>(this, SlabSizeProperty, value); }
        }
        protected override void Dispose()
        {
        }

        protected override void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            // Updates are gathered first so they can all run with auto refresh off. Property names
            // not listed below leave the mesh unchanged.
            List<Action> onNeedRefresh = new List<Action>();
            switch (args.PropertyName)
            {
                case "Common.SupportType":
                    onNeedRefresh.Add(() => { m_mesh.Center = getBoxCenter(this.DataContext); } );
                    break;
                case "Slab.Beff":
                    onNeedRefresh.Add(() => { m_mesh.Size = getBoxSize(this.DataContext); });
                    break;
                // A change in thickness needs both steps, because getBoxCenter uses the box's X
                // size for end supports.
                case "Support.T":
                    onNeedRefresh.Add(() => { m_mesh.Size = getBoxSize(this.DataContext); });
                    onNeedRefresh.Add(() => { m_mesh.Center = getBoxCenter(this.DataContext); });
                    break;
                case "Slab.SlabType":
                    onNeedRefresh.Add(() => { m_mesh.Center = getBoxCenter(this.DataContext); });
                    break;
                case "Slab.SlabWidthOption":
                    onNeedRefresh.Add(() => { m_mesh.ClosedSides = getClosedSide(this.DataContext); });
                    break;
            }
            if(onNeedRefresh.Count > 0)
            {
                // The earlier value is restored rather than true, so an auto refresh that was
                // already off stays off.
                bool backup = this.AutoRefresh;
                this.AutoRefresh = false;
                foreach (Action action in onNeedRefresh)
                {
                    action();
                }
                this.AutoRefresh = backup;
            }
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == AGraphic3DBase<IPositionHDBS>.DataContextProperty)
            {
                bool backup = this.AutoRefresh;
                this.AutoRefresh = false;
                var position = (IPositionHDBS)args.NewValue;
                this.changeDataContextEvent(args);
                if (position != null)
                {
                    
                    m_mesh.Size = getBoxSize(position);
                    m_mesh.Center = getBoxCenter(position);
                    m_mesh.ClosedSides = this.getClosedSide(this.DataContext);
                }
                this.AutoRefresh = backup;
            }
            else if (args.Property == AGraphic3DBase.AutoRefreshProperty)
            {
                m_mesh.AutoRefresh = (bool)args.NewValue;
            }
            else if (args.Property == SlabSizeProperty && this.DataContext != null)
            {
                // Only the center depends on SlabSize, so the size and closed sides are left as
                // they are.
                m_mesh.Center = getBoxCenter(this.DataContext);
            }
        }

        protected EBoxSide getClosedSide(IPositionHDBS position)
        {
            // SlabWidth closes all six sides. Every other option leaves front and rear open.
            if(position.Geometry.Slab.SlabWidthOption == ESlabWidthOption.SlabWidth)
            {
                return EBoxSide.All;
            }
            else
            {
                return EBoxSide.All ^ EBoxSide.Front ^ EBoxSide.Rear;
            }
        }

        protected Vector3D getBoxSize(IPositionHDBS position)
        {
            // The box is T along X, a fixed 30 cm along Y and Beff along Z, all given in the
            // current LinearUnit.
            var T = position.Geometry.Support.T.get_Value(this.LinearUnit);
            var L = Linear.Create(30,Linear.cm).get_Value(this.LinearUnit);
            var B = position.Geometry.Slab.Beff.get_Value(this.LinearUnit);
            return new Vector3D(T, L, B);
        }
        /// <summary>
        /// Puts the box just below the slab edge, or above it for a bottom plate, and at an end support
        /// flush with the slab's negative X edge.
        /// </summary>
        protected Point3D getBoxCenter(IPositionHDBS position)
        {
            var size = this.getBoxSize(position);
            // Example: slab X 200 and thickness 30 give x = -100 + 15 = -85, so the support's outer
            // face meets the slab edge.
            var x = position.Common.SupportType == ESupportType.EndSupport ? this.SlabSize.X * (-0.5) + size.X * 0.5 : 0;
            // Example: slab Y 40 and box Y 30 give y = -20 - 15 = -35, so the box's top face meets
            // the slab's lower face. A bottom plate flips this to +35.
            var y = this.SlabSize.Y * (-0.5) - size.Y * 0.5;
            // Z is always 0, which keeps the box centred in depth.
            return new Point3D(x, this.IsBottomPlate(position) ? -y : y, 0);
        }

        private bool IsBottomPlate(IPositionHDBS position)
        {
            return position.Geometry.Slab.SlabType == SlabTyp.BottomPlate;
        }
    }
}
