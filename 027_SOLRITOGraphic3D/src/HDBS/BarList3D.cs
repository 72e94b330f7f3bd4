using System.Diagnostics;
using System.Windows;
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SOLRITO.Contracts.HDBS;

namespace SOLRITO.Graphic3D.HDBS
{
    /// <summary>
    /// Places the rails of an HDB-S position in the slab that <see cref="Slab3D"/> draws; the
    /// graphic passes the slab's size on through SlabSize.
    /// </summary>
    internal class BarList3D : ABarList3D<IPositionHDBS>
    {
        public static readonly DependencyProperty SlabSizeProperty = AHDBObject.Register<Vector3D, BarList3D>("SlabSize", default(Vector3D), AGraphic3DBase.OnPropertyChanged);

        public Vector3D SlabSize
        {
            [DebuggerStepThrough]
            get { return GetValue<Vector3D>(this, SlabSizeProperty); }
            [DebuggerStepThrough]
            set { SetValue<Vector3D>(this, SlabSizeProperty, value); }
        }

        protected override Vector3D getSlabSize(IPositionHDBS position)
        {
            return SlabSize;
        }

        /// <summary>
        /// Rails lie at the slab face less the cover: Cu at the bottom when IsDown, Co at the top
        /// otherwise.
        /// </summary>
        protected override double getOffsetY(IPositionHDBS position)
        {
            if (position != null)
                return IsDown ? -SlabSize.Y / 2 + position.Geometry.Slab.Cu.get_Value(LinearUnit) : +SlabSize.Y / 2 - position.Geometry.Slab.Co.get_Value(LinearUnit);

            return 0;
        }

        /// <summary>
        /// The rail coordinates start at the middle of the support, which Support3D puts at the
        /// slab's negative X end for an end support and at the origin otherwise; across the slab
        /// they are centred like the slab.
        /// </summary>
        protected override void setTransformation(IPositionHDBS position)
        {
            Transformation.OffsetX = position.Common.SupportType == ESupportType.EndSupport ? -SlabSize.X / 2 + position.Geometry.Support.T.get_Value(LinearUnit) / 2 : 0;
            Transformation.OffsetZ = 0;
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
        {
            if (args.Property == SlabSizeProperty && DataContext != null)
                setTransformation(DataContext);
            else
                base.OnPropertyChanged(args);
        }
    }
}
