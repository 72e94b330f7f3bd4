/*
 * Builds a shear head skeleton from three boxes of height H that form a cross in plan, and reports
 * no openings for any side or position.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;
using Petzold.Media3D;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
	class SteelShearHeadAN3D : ASteelShearHead3D
	{
		public SteelShearHeadAN3D(SteelShearHeadProfile profile, SteelShearHeadUProfile uProfile, IOptionsService optionsService) : base(profile, uProfile, optionsService)
		{
		}

		protected override void addSkeleton(SteelShearHeadProfile profile, Material material)
		{
			MeshWrapper3D<MeshBox> box3D = new MeshWrapper3D<MeshBox>(new MeshBox(), material);
			box3D.Mesh.Height = profile.H.Value(LinearUnit);
			box3D.Mesh.Depth = profile.E.Value(LinearUnit);
			box3D.Mesh.Width = profile.D1.Value(LinearUnit);

			Add(box3D);

			// Both side arms use this one mesh, each (E - D1)/2 wide, so the two arms plus the
			// central D1 span exactly E; for example, E=100 and D1=20 give 40-wide arms.
			MeshBox box = new MeshBox
			{
				Height = profile.H.Value(LinearUnit),
				Depth = profile.D1.Value(LinearUnit),
				Width = (profile.E.Value(LinearUnit) - profile.D1.Value(LinearUnit)) / 2.0
			};

			MeshWrapper3D<MeshBox> box3DAN = new MeshWrapper3D<MeshBox>(box, material);
			// Shifts the arm so its outer edge meets -E/2; with E=100 and width 40 the offset is
			// -30, covering -50 to -10.
			box3DAN.Center.OffsetX = (-profile.E.Value(LinearUnit) + box.Width) / 2.0;


			Add(box3DAN);

			MeshWrapper3D<MeshBox> box3DAZ = new MeshWrapper3D<MeshBox>(box, material);
			box3DAZ.Center.OffsetX = (profile.E.Value(LinearUnit) - box.Width) / 2.0;


			Add(box3DAZ);
		}

		protected override bool tryGetOpeningDataBottom(HDBPosition position, out double r, out Point3D p)
		{
			// The out values are set because C# requires it; returning false signals there is no
			// bottom opening.
			r = 0.0;
			p = new Point3D();
			return false;
		}

		protected override bool tryGetOpeningDataLeft(HDBPosition position, out double r, out Point3D p)
		{
			r = 0.0;
			p = new Point3D();
			return false;
		}

		protected override bool tryGetOpeningDataRight(HDBPosition position, out double r, out Point3D p)
		{
			r = 0.0;
			p = new Point3D();
			return false;
		}

		protected override bool tryGetOpeningDataTop(HDBPosition position, out double r, out Point3D p)
		{
			r = 0.0;
			p = new Point3D();
			return false;
		}
	}
}
