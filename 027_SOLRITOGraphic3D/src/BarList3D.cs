/*
 * Places a bar list for an HDBPosition relative to the slab. Slab, column, margin and rotation
 * sizes are read from a VirtualPosition built from the position in LinearUnit. setTransformation
 * shifts the list in X and Z by the column's half size plus its margin, minus half the slab.
 * getOffsetY puts it at the lower or upper face, inset by the concrete cover.
 */
using System;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Windows.Controls;
using SOLRITO.Contracts;
using SOLRITO.Project;

namespace SOLRITO.Graphic3D
{
	internal class BarList3D : ABarList3D<HDBPosition>
	{
		#region Constructor

		/// <summary>
		/// Initialisiert eine neue Instanz der <see cref="BarList3D"/> Klasse.
		/// </summary>
		public BarList3D() : base()
		{

		}

		#endregion

		#region Methods

		#region Dispose

		protected override void Dispose()
		{
			// Base disposal runs first, and only then is the DataContext detached.
			base.Dispose();

			DataContext = null;
		}

		#endregion

		protected override void setTransformation(HDBPosition position)
		{
			Vector3D slabSize = getSlabSize(position);
			Vector3D columnSize = getColumnSize(position);
			Vector3D columnMargin = getColumnMargin(position);
			Vector3D columnRotation = getColumnRotation(position);

			// For unit case 8, both extents use the larger column side, so the column counts as
			// square.
			double cW = position.Common.UnitCase == 8 ? Math.Max(columnSize.X, columnSize.Z) : columnSize.X;
			double cL = position.Common.UnitCase == 8 ? Math.Max(columnSize.X, columnSize.Z) : columnSize.Z;

			if (position.Common.UnitCase == 9)
			{
				// For unit case 9, a column rotated exactly +90° about Y has width and length
				// swapped.
				if (columnRotation.Y == +90)
				{
					double temp = cW;
					cW = cL;
					cL = temp;
				}
			}

			// Each of the four helpers above builds its own VirtualPosition. For example, slab X =
			// 2000, column width 400 and margin 300 give 200 + 300 − 1000 = −500.
			Transformation.OffsetX = +((cW / 2) + columnMargin.X) - slabSize.X / 2;
			Transformation.OffsetZ = +((cL / 2) + columnMargin.Z) - slabSize.Z / 2;
		}

		protected override Vector3D getSlabSize(HDBPosition position)
		{
			VirtualPosition virtualPosition = new VirtualPosition(position, LinearUnit);
			return getSlabSize(virtualPosition);
		}

		protected override double getOffsetY(HDBPosition position)
		{
			if (position != null)
			{
				Vector3D slabSize = getSlabSize(position);
				// IsDown puts the list at the bottom face plus cover Cu, and otherwise at the top
				// face minus cover Co. For example, a slab 300 thick with Co = 40 gives +150 − 40
				// = 110.
				return IsDown ? -slabSize.Y / 2 + position.Geometry.Slab.Cu.Value(LinearUnit) : +slabSize.Y / 2 - position.Geometry.Slab.Co.Value(LinearUnit);
			}

			// A null position gives offset 0.
			return 0;
		}

		protected Vector3D getSlabSize(VirtualPosition position)
		{
			double width = position.VirtualSlab.X;
			double height = position.VirtualSlab.Y;
			double length = position.VirtualSlab.Z;
			return new Vector3D(width, height, length);
		}

		protected Vector3D getColumnSize(HDBPosition position)
		{
			VirtualPosition virtualPosition = new VirtualPosition(position, LinearUnit);
			return getColumnSize(virtualPosition);
		}

		protected Vector3D getColumnSize(VirtualPosition position)
		{
			double width = position.VirtualSupport.X;
			double height = position.VirtualSupport.Y;
			double length = position.VirtualSupport.Z;
			return new Vector3D(width, height, length);
		}

		protected Vector3D getColumnMargin(HDBPosition position)
		{
			VirtualPosition virtualPosition = new VirtualPosition(position, LinearUnit);
			return getColumnMargin(virtualPosition);
		}

		protected Vector3D getColumnMargin(VirtualPosition position)
		{
			double width = position.VirtualSupport.TranslationX;
			double height = position.VirtualSupport.TranslationY;
			double length = position.VirtualSupport.TranslationZ;
			return new Vector3D(width, height, length);
		}

		protected Vector3D getColumnRotation(HDBPosition position)
		{
			VirtualPosition virtualPosition = new VirtualPosition(position, LinearUnit);
			return getColumnRotation(virtualPosition);
		}

		protected Vector3D getColumnRotation(VirtualPosition position)
		{
			double width = position.VirtualSupport.RotationX;
			double height = position.VirtualSupport.RotationY;
			double length = position.VirtualSupport.RotationZ;
			return new Vector3D(width, height, length);
		}

		#endregion
	}
}
