/*
 * Describes an internal corner by influence length and wall thickness. Setting either property
 * recomputes ColumnBounds. The bounds depend only on LengthOfInfluence, a square of that side
 * centered on the origin, so changing the wall thickness leaves them as they are.
 */
using SellaVia.Math;
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class InternalCornerModel : PerimeterBaseModel
    {
        private double m_LengthOfInfluence;
        private double m_Wallthickness;

        public InternalCornerModel(double lengthOfInfluence, double wallthickness)
        {
            LengthOfInfluence = lengthOfInfluence;
            Wallthickness = wallthickness;
        }

        public override EColumnType ColumnType { get => EColumnType.InternalCorner; }

        public double LengthOfInfluence { get => m_LengthOfInfluence; set { m_LengthOfInfluence = value; SetColumnBounds(); } }

        public double Wallthickness { get => m_Wallthickness; set { m_Wallthickness = value; SetColumnBounds(); } }

        protected override void SetColumnBounds()
        {
            // Example: LengthOfInfluence = 2 gives X = Y = -1 and Width = Height = 2.
            m_ColumnBounds.X = (float)(-LengthOfInfluence / 2);
            m_ColumnBounds.Y = (float)(-LengthOfInfluence / 2);
            m_ColumnBounds.Width = (float)LengthOfInfluence;
            m_ColumnBounds.Height = (float)LengthOfInfluence;
        }
    }
}
