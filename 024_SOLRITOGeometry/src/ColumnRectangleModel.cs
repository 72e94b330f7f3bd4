/*
 * Rectangular column model whose bounds follow x and y and are recomputed on every set.
 */
using System.Drawing;

using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    public class ColumnRectangleModel : ColumnBaseModel, IColumnRectangleModel
    {
        private double m_x;
        private double m_y;

        /// <summary>
        /// x1 and y1 copy the starting sizes only here; later changes to x or y do not update them.
        /// </summary>
        public ColumnRectangleModel(double x, double y)
        {
          
            this.x = x;
            this.y = y;
            x1 = x;
            y1 = y;
        }

        public override EColumnShape ColumnType => EColumnShape.Rectangular;

        public double x
        {
            get { return m_x; }
            set
            {
                m_x = value;
                SetColumnBounds();
            }
        }
        public double x1 { get; set; }

        public double y
        {
            get { return m_y; }
            set
            {
                m_y = value;
                SetColumnBounds(); 
            }
        }
        public double y1 { get; set; }

        /// <summary>
        /// Builds a rectangle centred on the origin: x = 400 and y = 300 give X = -200, Y = -150,
        /// Width = 400, Height = 300.
        /// </summary>
        protected override void SetColumnBounds()
        {
            m_ColumnBounds.X = (float)-x / 2;
            m_ColumnBounds.Y = (float)-y / 2;
            m_ColumnBounds.Width = (float)x;
            m_ColumnBounds.Height = (float)y;
        }
    }
}
