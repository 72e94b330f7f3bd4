/*
 * Builds a steel shear head model from a profile and a U-profile. The constructor creates one
 * diffuse material whose brush follows the steel shear head colour option, adds four U-shaped edge
 * pieces around a square frame, and then lets the subclass add its skeleton. AddOpenings turns the
 * openings flagged on a position into 48-point circle outlines in the X–Z plane and publishes them
 * as OpeningList. Subclasses supply the skeleton and the centre and radius of each opening.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

using SOLRITO.Contracts;
using SellaVia.Measurement;
using SellaVia.Math;
using SOLRITO.Project;
using ASFrame.Extensions;
using Hardcodet.Util.Dependencies;

namespace SOLRITO.Graphic3D
{
	internal abstract class ASteelShearHead3D : AGraphic3DBase
	{
		#region OpeningList DependencyPropertyKey

		protected static readonly DependencyPropertyKey OpeningListKey = AHDBObject.RegisterReadOnly<IList<List<PointD>>, ASteelShearHead3D>(nameof(OpeningList), null, OnPropertyChanged);

		#endregion

		#region OpeningList DependencyProperty

		public static readonly DependencyProperty OpeningListProperty = OpeningListKey.DependencyProperty;

		public IList<List<PointD>> OpeningList
		{
			get { return GetValue<IList<List<PointD>>>(this, OpeningListProperty); }
			protected set { SetValue(this, OpeningListKey, value); }
		}

		#endregion

		#region Fields

		/// <summary>
		/// Kept in a field so that the binding object stays referenced while this model exists, and
		/// the brush keeps following the colour option.
		/// </summary>
		private readonly LambdaBinding m_materialBinding;

		#endregion

		#region Constructors

		public ASteelShearHead3D(SteelShearHeadProfile profile, SteelShearHeadUProfile uProfile, IOptionsService optionsservice)
		{
			// Fails before optionsservice is dereferenced for the colour below.
			optionsservice.ThrowIfNull("optionsService");

			DiffuseMaterial material = new DiffuseMaterial(new SolidColorBrush(optionsservice.Options3D.SteelShearHeadColorOption.Value));
			// Each change of the colour option replaces material.Brush with a new SolidColorBrush.
			// All edge pieces share this one material, so they all follow the change.
			m_materialBinding = LambdaBinding.BindOneWay(
				() => optionsservice.Options3D.SteelShearHeadColorOption.Value,
				() => material.Brush,
				color => new SolidColorBrush(color));

			#region Edge

			addEdge(profile, uProfile, material);

			#endregion

			#region Skeleton

			// addSkeleton is called from this constructor, before any derived constructor body
			// runs. An override can rely only on its arguments and on field initialisers.
			addSkeleton(profile, material);

			#endregion
		}

		#endregion

		#region Methods

		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs args)
		{

		}

		protected void addEdge(SteelShearHeadProfile profile, SteelShearHeadUProfile uProfile, Material material)
		{
			// The side length of the square frame. For example, E = 200 and B = 50 give 250, so
			// the pieces below are centred at x = ±125 and z = ±125.
			double lateralLength = profile.E.Value(LinearUnit) + uProfile.B.Value(LinearUnit);

			// The same mesh instance is passed to all four wrappers below.
			SteelShearHeadUMesh mesh = new SteelShearHeadUMesh();
			mesh.AutoRefresh = false;
			mesh.Profile = uProfile;
			mesh.Length = lateralLength;
			mesh.AutoRefresh = true;

			#region Width 1

			MeshWrapper3D<SteelShearHeadUMesh> left = new MeshWrapper3D<SteelShearHeadUMesh>(mesh, material);
			// The two width pieces are rotated ±90° about Z and sit at opposite ends of the X
			// axis.
			left.rotateZ(+90);
			left.centerRotation(new Point3D(-lateralLength / 2, 0, uProfile.B.Value(LinearUnit)));

			left.Center.OffsetZ = -uProfile.B.Value(LinearUnit) / 2;

			left.Transformation.OffsetX = -lateralLength / 2;
			left.Transformation.OffsetZ = uProfile.B.Value(LinearUnit);

			Add(left);

			#endregion

			#region Width 2

			MeshWrapper3D<SteelShearHeadUMesh> right = new MeshWrapper3D<SteelShearHeadUMesh>(mesh, material);
			right.rotateZ(-90);
			right.centerRotation(new Point3D(lateralLength / 2, 0, -uProfile.B.Value(LinearUnit)));

			right.Center.OffsetZ = -uProfile.B.Value(LinearUnit) / 2;
			right.Transformation.OffsetX = lateralLength / 2;

			Add(right);

			#endregion

			#region Length 1

			MeshWrapper3D<SteelShearHeadUMesh> bottom = new MeshWrapper3D<SteelShearHeadUMesh>(mesh, material);
			// The two length pieces are rotated about Y and then X, and sit at opposite ends of
			// the Z axis.
			bottom.rotateY(+90);
			bottom.rotateX(-90);
			bottom.centerRotation(new Point3D(uProfile.B.Value(LinearUnit), 0, -lateralLength / 2));

			bottom.Center.OffsetX = -uProfile.B.Value(LinearUnit) / 2;
			bottom.Transformation.OffsetZ = -lateralLength / 2;

			Add((ModelVisual3D)bottom);

			#endregion

			#region Length 2

			MeshWrapper3D<SteelShearHeadUMesh> top = new MeshWrapper3D<SteelShearHeadUMesh>(mesh, material);
			top.rotateY(+90);
			top.rotateX(+90);
			top.centerRotation(new Point3D(uProfile.B.Value(LinearUnit), 0, lateralLength / 2));

			top.Center.OffsetX = uProfile.B.Value(LinearUnit) / 2;
			top.Transformation.OffsetZ = lateralLength / 2;

			Add((ModelVisual3D)top);

			#endregion
		}

		protected abstract void addSkeleton(SteelShearHeadProfile profile, Material material);

		protected double getColumnWidth(HDBPosition position)
		{
			return position.Geometry.Column.get_a(LinearUnit);
		}

		/// <summary>
		/// Unit cases 1–4 and 10 read the column through its indexer, and 5–7 read get_a. Any other
		/// case, such as 8 or 9, yields 0.
		/// </summary>
		protected double getColumnHeight(HDBPosition position)
		{
			switch (position.Common.UnitCase)
			{
				case 1:
				case 2:
				case 3:
				case 4:
				case 10:
					return position.Geometry.Column[LinearUnit];

				case 5:
				case 6:
				case 7:
					return position.Geometry.Column.get_a(LinearUnit);
			}

			return 0;
		}

		protected abstract bool tryGetOpeningDataTop(HDBPosition position, out double r, out Point3D p);
		protected abstract bool tryGetOpeningDataLeft(HDBPosition position, out double r, out Point3D p);
		protected abstract bool tryGetOpeningDataBottom(HDBPosition position, out double r, out Point3D p);
		protected abstract bool tryGetOpeningDataRight(HDBPosition position, out double r, out Point3D p);

		/// <summary>
		/// Uses only p.X and p.Z; p.Y is ignored.
		/// </summary>
		protected List<PointD> getOpening(double r, Point3D p)
		{
			List<PointD> points = new List<PointD>();

			int count = 48;
			// Walks from index 47 down to 0 in 7.5° steps, so the points run in decreasing angle.
			// For r = 10 around the origin, the first point is about (9.91, −1.31) at 352.5°, and
			// the last is (10, 0).
			for (int index = count - 1; index >= 0; index--)
			{
				double angle = ((double)index / (double)count) * (Math.PI * 2);
				points.Add(new PointD(p.X + r * Math.Cos(angle), p.Z + r * Math.Sin(angle)));
			}

			return points;
		}

		public void AddOpenings(HDBPosition position)
		{
			// A null position leaves OpeningList unchanged. Otherwise a new list, possibly empty,
			// always replaces it.
			if (position != null)
			{
				IList<List<PointD>> openings = new List<List<PointD>>();

				double r = 0;
				Point3D p = new Point3D();

				// Openings are appended in the order top, bottom, left, right. A flagged side
				// whose try method returns false is skipped, and r and p are reused across the
				// four calls.
				if (position.StealShearHead.IsOpeningTop)
				{
					if (tryGetOpeningDataTop(position, out r, out p))
					{
						openings.Add(getOpening(r, p));
					}
				}

				if (position.StealShearHead.IsOpeningBottom)
				{
					if (tryGetOpeningDataBottom(position, out r, out p))
					{
						openings.Add(getOpening(r, p));
					}
				}

				if (position.StealShearHead.IsOpeningLeft)
				{
					if (tryGetOpeningDataLeft(position, out r, out p))
					{
						openings.Add(getOpening(r, p));
					}
				}

				if (position.StealShearHead.IsOpeningRight)
				{
					if (tryGetOpeningDataRight(position, out r, out p))
					{
						openings.Add(getOpening(r, p));
					}
				}

				OpeningList = openings;
			}
		}

		#endregion
	}
}
