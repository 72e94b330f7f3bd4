/*
 * Describes a wall end by influence length, wall thickness and a reduced thickness. Setting
 * LengthOfInfluence, Wallthickness, EdgeX or EdgeY recomputes ColumnBounds. With EdgeY set, the
 * long side runs along x; with EdgeY null, it runs along y. ReducedWallthickness starts equal to
 * the wall thickness and takes no part in the bounds.
 */
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class WallendModel : PerimeterBaseModel, IColumnWallendModel
    {
        private double m_LengthOfInfluence;
        private double m_Wallthickness;

        /// <summary>
        /// EdgeY is null during construction, so the bounds start in the vertical orientation until
        /// EdgeY is assigned.
        /// </summary>
        public WallendModel(double lengthOfInfluence, double wallthickness)
        {
            LengthOfInfluence = lengthOfInfluence;
            Wallthickness = wallthickness;
            ReducedWallthickness = wallthickness;
        }

        public override EColumnType ColumnType => EColumnType.Wallend;

        public double LengthOfInfluence
        {
            get => m_LengthOfInfluence;
            set
            {
                m_LengthOfInfluence = value;
                SetColumnBounds();
            }
        }

        public double Wallthickness
        {
            get => m_Wallthickness;
            set
            {
                m_Wallthickness = value;
                SetColumnBounds();
            }
        }

        public double ReducedWallthickness { get; set; }

        /// <summary>
        /// Overridden only to recompute the bounds; the EdgeX value itself does not enter
        /// SetColumnBounds.
        /// </summary>
        public override IEdgeModel EdgeX
        {
            get => base.EdgeX;
            set
            {
                base.EdgeX = value;
                SetColumnBounds();
            }
        }

        public override IEdgeModel EdgeY
        {
            get => base.EdgeY;
            set
            {
                base.EdgeY = value;
                SetColumnBounds();
            }
        }

        protected override void SetColumnBounds()
        {
            // Example: LengthOfInfluence = 1.2 and Wallthickness = 0.2 give X = -0.6, Y = -0.1,
            // Width = 1.2 and Height = 0.2 when EdgeY is set. Otherwise they give X = -0.1, Y =
            // -0.6, Width = 0.2 and Height = 1.2.
            if (EdgeY != null)
            {
                m_ColumnBounds.X = (float)(-LengthOfInfluence / 2);
                m_ColumnBounds.Y = (float)(-Wallthickness / 2);
                m_ColumnBounds.Width = (float)LengthOfInfluence;
                m_ColumnBounds.Height = (float)Wallthickness;
            }
            else
            {
                m_ColumnBounds.X = (float)(-Wallthickness / 2);
                m_ColumnBounds.Y = (float)(-LengthOfInfluence / 2);
                m_ColumnBounds.Width = (float)Wallthickness;
                m_ColumnBounds.Height = (float)LengthOfInfluence;
            }
        }
    }
}
