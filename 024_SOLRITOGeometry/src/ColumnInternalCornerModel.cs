/*
 * Wall-corner column model whose bounds are recomputed whenever either of its two lengths is set.
 */
using System.Drawing;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    public class ColumnInternalCornerModel : ColumnBaseModel, IColumnInternalCornerModel
    {
        private double m_LengthOfInfluence;
        private double m_Wallthickness;
        /// <summary>
        /// Each setter recomputes the bounds, so the rectangle is already current when the
        /// constructor returns.
        /// </summary>
        public ColumnInternalCornerModel(double wallthickness, double lengthOfInfluence)
        {
            LengthOfInfluence = lengthOfInfluence;
            Wallthickness = wallthickness;
        }
        public override EColumnShape ColumnType => EColumnShape.Rectangular;

        public double LengthOfInfluence
        {
            get { return m_LengthOfInfluence; }
            set { m_LengthOfInfluence = value; SetColumnBounds(); }
        }
       
        public double Wallthickness
        {
            get { return m_Wallthickness; }
            set { m_Wallthickness = value; SetColumnBounds(); }
        }

        /// <summary>
        /// Only LengthOfInfluence shapes the result: a square of that side centred on the origin,
        /// so 500 gives X = Y = -250 and Width = Height = 500; Wallthickness is stored but not read
        /// here.
        /// </summary>
        protected override void SetColumnBounds()
        {
            m_ColumnBounds.X = (float)-LengthOfInfluence / 2;
            m_ColumnBounds.Y = (float)-LengthOfInfluence / 2;
            m_ColumnBounds.Width = (float)LengthOfInfluence;
            m_ColumnBounds.Height = (float)LengthOfInfluence;
        }
    }
}
