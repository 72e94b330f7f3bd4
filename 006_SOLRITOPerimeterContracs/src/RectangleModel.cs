/*
 * Describes a rectangular column by side lengths x and y. Setting either one recomputes
 * ColumnBounds as a rectangle centered on the origin. x1 and y1 start equal to x and y, but later
 * changes to x or y do not update them.
 */
using SellaVia.Math;
using System;
using System.Drawing;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class RectangleModel : PerimeterBaseModel, IColumnRectangleModel
    {
        private double m_x;
        private double m_y;

        public RectangleModel(double x, double y)
        {
            // Setting x runs SetColumnBounds while y is still 0. The y assignment then completes
            // the bounds.
            this.x = x;
            this.y = y;
            x1 = x;
            y1 = y;
        }

        public override EColumnType ColumnType => EColumnType.Rectangle;

        public double x
        {
            get => m_x;
            set
            {
                m_x = value;
                SetColumnBounds();
            }
        }

        public double x1 { get; set; }

        public double y
        {
            get => m_y;
            set
            {
                m_y = value;
                SetColumnBounds();
            }
        }

        public double y1 { get; set; }

        protected override void SetColumnBounds()
        {
            // Example: x = 0.3 and y = 0.5 give X = -0.15, Y = -0.25, Width = 0.3 and Height =
            // 0.5.
            m_ColumnBounds.X = (float)(-x / 2);
            m_ColumnBounds.Y = (float)(-y / 2);
            m_ColumnBounds.Width = (float)x;
            m_ColumnBounds.Height = (float)y;
        }
    }
}
