/*
 * Builds a 3D frame of boxes around a central square gap of side B, and reports where a circular
 * opening of radius B/2 sits beside a column on each of four sides. addSkeleton stores the radius
 * in m_openingRadius, and the four opening queries read it, so they return radius 0 until
 * addSkeleton has run. Each query halves a column dimension from the base class and places the
 * circle's centre that far out plus one radius, so the circle touches the column face.
 */
using Pririra.Graphic3D;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using SellaVia.Windows;
using Petzold.Media3D;
using System.Windows.Media.Media3D;

namespace SOLRITO.Graphic3D
{
    class SteelShearHeadDN3D : ASteelShearHead3D
    {
        #region Variables

        /// <summary>
        /// Half of profile.B, set in addSkeleton and read by every opening query.
        /// </summary>
        private double m_openingRadius;

        #endregion

        #region Constructors

        public SteelShearHeadDN3D(SteelShearHeadProfile profile, SteelShearHeadUProfile uProfile, IOptionsService optionsService)
            : base(profile, uProfile, optionsService)
        {

        }

        #endregion

        #region Functions

        /// <summary>
        /// Two bars run along Z with full length E, with inner faces at X = ±B/2. Two rows along X
        /// at Z = ±(B+D1)/2 are split into side pieces and a middle piece of width B, so they butt
        /// against the Z bars without overlapping them.
        /// </summary>
        protected override void addSkeleton(SteelShearHeadProfile profile, Material material)
        {
            Linear B = profile.B;

            m_openingRadius = B.Value(LinearUnit) / 2;

            MeshBox meshBox;
            MeshWrapper3D<MeshBox> meshWrapper;

            // bot-left
            meshBox = new MeshBox();
            meshBox.Height = profile.H.Value(LinearUnit);
            meshBox.Depth = profile.E.Value(LinearUnit);
            meshBox.Width = profile.D1.Value(LinearUnit);
            // Both Z bars share this meshBox instance and differ only in their X offset.
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetX = -B.Value(LinearUnit) / 2 - profile.D1.Value(LinearUnit) / 2;
            Add(meshWrapper);

            // bot-right
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetX = (B.Value(LinearUnit) + profile.D1.Value(LinearUnit)) / 2;
            Add(meshWrapper);

            // top
            meshBox = new MeshBox();
            meshBox.Height = profile.H.Value(LinearUnit);
            meshBox.Depth = profile.D1.Value(LinearUnit);
            // This is the gap from the outer face of a Z bar to the frame edge at ±E/2. For
            // example, E=100, B=20 and D1=5 give 50-10-5=35, so the left piece spans X from -50 to
            // -15 and the bar spans -15 to -10.
            meshBox.Width = profile.E.Value(LinearUnit) / 2 - B.Value(LinearUnit) / 2 - profile.D1.Value(LinearUnit);
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            // Putting the centre at (-E+W)/2 pins the piece's outer edge to -E/2.
            meshWrapper.Center.OffsetX = (-profile.E.Value(LinearUnit) + meshBox.Width) / 2;
            meshWrapper.Center.OffsetZ = -(B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetX = (-profile.E.Value(LinearUnit) + meshBox.Width) / 2;
            meshWrapper.Center.OffsetZ = (B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);

            // bot
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            // Mirror of the top pieces on the positive-X side, reusing the same side-piece mesh.
            meshWrapper.Center.OffsetX = (profile.E.Value(LinearUnit) - meshBox.Width) / 2;
            meshWrapper.Center.OffsetZ = -(B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetX = (profile.E.Value(LinearUnit) - meshBox.Width) / 2;
            meshWrapper.Center.OffsetZ = (B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);

            // groove middle
            meshBox = new MeshBox();
            meshBox.Height = profile.H.Value(LinearUnit);
            meshBox.Depth = profile.D1.Value(LinearUnit);
            // Fills X from -B/2 to B/2, which is the span left between the two Z bars.
            meshBox.Width = B.Value(LinearUnit);
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetZ = -(B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);
            meshWrapper = new MeshWrapper3D<MeshBox>(meshBox, material);
            meshWrapper.Center.OffsetZ = (B.Value(LinearUnit) + meshBox.Depth) / 2;
            Add(meshWrapper);
        }

        protected override bool tryGetOpeningDataBottom(HDBPosition position, out double r, out Point3D p)
        {
            r = 0;
            p = default;
            // For example, a column height of 40 gives 20. With B=20 (r=10), the centre lands at
            // Z=30.
            var height = getColumnHeight(position) / 2;
            var success = height > 0;
            // A non-positive column height yields false with r=0 and a default point.
            if (height > 0)
            {
                r = m_openingRadius;
                // Bottom goes to +Z and top to -Z, which is the reverse of the sign used for left
                // and right along X.
                p = new Point3D(0, 0, height + r);
            }
            return success;
        }

        protected override bool tryGetOpeningDataLeft(HDBPosition position, out double r, out Point3D p)
        {
            r = 0;
            p = default;
            var width = getColumnWidth(position) / 2;
            var success = width > 0;
            if (width > 0)
            {
                r = m_openingRadius;
                // The centre sits at -(half width + r), so the circle's inner edge meets the
                // column's left face.
                p = new Point3D(-(width + r), 0, 0);
            }
            return success;
        }

        protected override bool tryGetOpeningDataRight(HDBPosition position, out double r, out Point3D p)
        {
            r = 0;
            p = default;
            var width = getColumnWidth(position) / 2;
            var success = width > 0;
            if (width > 0)
            {
                r = m_openingRadius;
                p = new Point3D(width + r, 0, 0);
            }
            return success;
        }

        protected override bool tryGetOpeningDataTop(HDBPosition position, out double r, out Point3D p)
        {
            r = 0;
            p = default;
            var height = getColumnHeight(position) / 2;
            var success = height > 0;
            if (height > 0)
            {
                r = m_openingRadius;
                p = new Point3D(0, 0, -(height + r));
            }
            return success;
        }

        #endregion
    }
}
