/*
 * Describes a circular column by its diameter d. Each assignment to d, including the one in the
 * constructor, recomputes the inherited ColumnBounds as a square of side d centered on the origin.
 */
using SellaVia.Math;
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class CircleModel : PerimeterBaseModel
    {
        private double m_d;

        public CircleModel(double d)
        {
            this.d = d;
        }

        public override EColumnType ColumnType { get => EColumnType.Circle; }

        public double d { get => m_d; set { m_d = value; SetColumnBounds(); } }

        public double Radius { get => d / 2; }

        protected override void SetColumnBounds()
        {
            // Example: d = 0.4 gives X = Y = -0.2 and Width = Height = 0.4.
            m_ColumnBounds.X = (float)(-d / 2);
            m_ColumnBounds.Y = (float)(-d / 2);
            m_ColumnBounds.Width = (float)d;
            m_ColumnBounds.Height = (float)d;
        }
    }
}
