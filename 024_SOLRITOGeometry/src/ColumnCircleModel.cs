/*
 * Circular column model whose bounds are recomputed each time the diameter d is set, including the
 * set done by the constructor.
 */
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    public class ColumnCircleModel : ColumnBaseModel, IColumnCircleModel
    {
        private double m_d;
        public ColumnCircleModel(double d)
        {
            this.d = d;
        }

        public override EColumnShape ColumnType => EColumnShape.Circular;

        public double d
        {
            get { return m_d; }
            set
            {
                m_d = value;
                SetColumnBounds();
            }
        }

        public double Radius
        {
            get { return d / 2; }
        }

        /// <summary>
        /// Builds a square of side d centred on the origin; for d = 300 this gives X = Y = -150 and
        /// Width = Height = 300.
        /// </summary>
        protected override void SetColumnBounds()
        {
           
            m_ColumnBounds.X = (float)-d / 2;
            m_ColumnBounds.Y = (float)-d / 2;
            m_ColumnBounds.Width = (float)d;
            m_ColumnBounds.Height = (float)d;
        }
    }
}
