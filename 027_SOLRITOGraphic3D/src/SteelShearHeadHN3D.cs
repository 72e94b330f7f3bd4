/*
 * Builds a 3D steel shear head from one central web box and four flange boxes, and reports where a
 * circular opening sits beside a column on each side. addSkeleton clears the orientation state and
 * stores the opening radius. The four tryGetOpeningData methods share m_isRotated, so the first
 * one that succeeds fixes the orientation. A top or bottom call turns the model 90 degrees about Y
 * once, and a left or right call leaves it unturned. After that, only calls that match the chosen
 * orientation succeed.
 */
using System.Windows.Media.Media3D;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.Graphic3D
{
    internal class SteelShearHeadHN3D : ASteelShearHead3D
    {
        private double m_openingRadius;
        /// <summary>
        /// Null means no side has been chosen yet, true means turned for top/bottom openings, and
        /// false means left/right openings.
        /// </summary>
        private bool? m_isRotated;

        public SteelShearHeadHN3D(SteelShearHeadProfile profile, SteelShearHeadUProfile uProfile, IOptionsService optionsService) : base(profile, uProfile, optionsService) { }

        protected override void addSkeleton(SteelShearHeadProfile profile, Material material)
        {
            m_isRotated = null;
            // Half of B, which is half the clear gap between the flange pairs, since their inner
            // faces lie at plus and minus B/2 in Z.
            m_openingRadius = profile.B.get_Value(LinearUnit) / 2.0;

            MeshWrapper3D<MeshBox> meshWrapper = new MeshWrapper3D<MeshBox>(new MeshBox(), material);
            meshWrapper.Mesh.Height = profile.H.get_Value(LinearUnit);
            meshWrapper.Mesh.Depth = profile.E.get_Value(LinearUnit);
            meshWrapper.Mesh.Width = profile.D1.get_Value(LinearUnit);
            Add(meshWrapper);

            MeshBox meshFlange = new MeshBox();
            meshFlange.Height = profile.H.get_Value(LinearUnit);
            meshFlange.Depth = profile.D2.get_Value(LinearUnit);
            // Each flange fills the X span between the outer edge and the web. For example, E=200
            // and D1=20 give a width of 90.
            meshFlange.Width = (profile.E.get_Value(LinearUnit) - profile.D1.get_Value(LinearUnit)) / 2.0;

            // All four wrappers share this one meshFlange instance, so a change to it affects
            // every flange.
            MeshWrapper3D<MeshBox> meshWrapperLeftTop = new MeshWrapper3D<MeshBox>(meshFlange, material);
            // With the example numbers, the centre is (-200+90)/2 = -55, so the flange spans -100
            // to -10 and butts against the web face at -D1/2.
            meshWrapperLeftTop.Center.OffsetX = (-profile.E.get_Value(LinearUnit) + meshFlange.Width) / 2.0;
            // Puts the flange's inner face at -B/2. For example, B=100 and D2=10 give a centre of
            // -55, so the flange spans -60 to -50.
            meshWrapperLeftTop.Center.OffsetZ = -profile.B.get_Value(LinearUnit) / 2.0 - profile.D2.get_Value(LinearUnit) / 2.0;
            Add(meshWrapperLeftTop);

            MeshWrapper3D<MeshBox> meshWrapperLeftBottom = new MeshWrapper3D<MeshBox>(meshFlange, material);
            meshWrapperLeftBottom.Center.OffsetX = (-profile.E.get_Value(LinearUnit) + meshFlange.Width) / 2.0;
            meshWrapperLeftBottom.Center.OffsetZ = profile.B.get_Value(LinearUnit) / 2.0 + profile.D2.get_Value(LinearUnit) / 2.0;
            Add(meshWrapperLeftBottom);

            MeshWrapper3D<MeshBox> meshWrapperRightTop = new MeshWrapper3D<MeshBox>(meshFlange, material);
            meshWrapperRightTop.Center.OffsetX = (profile.E.get_Value(LinearUnit) - meshFlange.Width) / 2.0;
            meshWrapperRightTop.Center.OffsetZ = -profile.B.get_Value(LinearUnit) / 2.0 - profile.D2.get_Value(LinearUnit) / 2.0;
            Add(meshWrapperRightTop);

            MeshWrapper3D<MeshBox> meshWrapperRightBottom = new MeshWrapper3D<MeshBox>(meshFlange, material);
            meshWrapperRightBottom.Center.OffsetX = (profile.E.get_Value(LinearUnit) - meshFlange.Width) / 2.0;
            meshWrapperRightBottom.Center.OffsetZ = profile.B.get_Value(LinearUnit) / 2.0 + profile.D2.get_Value(LinearUnit) / 2.0;
            Add(meshWrapperRightBottom);
        }

        protected override bool tryGetOpeningDataBottom(HDBPosition position, out double r, out Point3D p)
        {
            r = 0.0;
            p = new Point3D();

            // Despite its name, this holds half the column width, measured from the centre to the
            // column face.
            double columnWidth = getColumnWidth(position) / 2.0;
            // Succeeds only for a positive column and an orientation that is either unset or
            // already turned.
            bool success = columnWidth > 0.0 && (!m_isRotated.HasValue || (m_isRotated.HasValue && m_isRotated.Value));
            if (success)
            {
                if (!m_isRotated.HasValue)
                {
                    // Turn Plate
                    m_isRotated = true;
                    // Rotates about a vertical axis through the horizontal centre of the content
                    // bounds, so the model turns in place. This happens only on the first
                    // successful top or bottom call.
                    Point3D center = new Point3D(Content.Bounds.X + Content.Bounds.SizeX / 2.0, 0.0, Content.Bounds.Z + Content.Bounds.SizeZ / 2.0);
                    rotateY(center, 90.0);
                }

                r = m_openingRadius;
                // The opening centre lies r beyond the column face, so the circle just touches it.
                // For example, a 300 column and r=50 give Z=200.
                p = new Point3D(0.0, 0.0, columnWidth + r);
            }

            return success;
        }

        protected override bool tryGetOpeningDataLeft(HDBPosition position, out double r, out Point3D p)
        {
            r = 0.0;
            p = new Point3D();

            double columnWidth = getColumnWidth(position) / 2.0;
            // Left and right openings need the unturned orientation, and fixing it to false here
            // makes later top or bottom calls fail.
            bool success = columnWidth > 0.0 && (!m_isRotated.HasValue || (m_isRotated.HasValue && !m_isRotated.Value));
            if (success)
            {
                if (!m_isRotated.HasValue)
                {
                    m_isRotated = false;
                }

                r = m_openingRadius;
                p = new Point3D(-(columnWidth + r), 0.0, 0.0);
            }

            return success;
        }

        protected override bool tryGetOpeningDataRight(HDBPosition position, out double r, out Point3D p)
        {
            r = 0.0;
            p = new Point3D();

            double columnWidth = getColumnWidth(position) / 2.0;
            bool success = columnWidth > 0.0 && (!m_isRotated.HasValue || (m_isRotated.HasValue && !m_isRotated.Value));
            if (success)
            {
                if (!m_isRotated.HasValue)
                {
                    m_isRotated = false;
                }

                r = m_openingRadius;
                // Mirrors the left case on +X.
                p = new Point3D(columnWidth + r, 0.0, 0.0);
            }

            return success;
        }

        protected override bool tryGetOpeningDataTop(HDBPosition position, out double r, out Point3D p)
        {
            r = 0.0;
            p = new Point3D();

            double columnWidth = getColumnWidth(position) / 2.0;
            bool success = columnWidth > 0.0 && (!m_isRotated.HasValue || (m_isRotated.HasValue && m_isRotated.Value));
            if (success)
            {
                if (!m_isRotated.HasValue)
                {
                    // Turn Plate
                    m_isRotated = true;
                    Point3D center = new Point3D(Content.Bounds.X + Content.Bounds.SizeX / 2.0, 0.0, Content.Bounds.Z + Content.Bounds.SizeZ / 2.0);
                    rotateY(center, 90.0);
                }

                r = m_openingRadius;
                // Mirrors the bottom case on -Z, relying on the same single rotation.
                p = new Point3D(0.0, 0.0, -(columnWidth + r));
            }

            return success;
        }
    }
}
