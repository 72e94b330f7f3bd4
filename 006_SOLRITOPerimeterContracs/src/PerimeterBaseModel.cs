/*
 * Holds the state shared by all column models: openings, design code, a slab contour factor
 * defaulting to 6, edge settings, dm, the blade-column flags and ColumnBounds. Subclasses supply
 * ColumnType and SetColumnBounds, and they call SetColumnBounds from their dimension setters.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public abstract class PerimeterBaseModel : IPerimeterModel
    {
        /// <summary>
        /// Kept as a field so subclasses can set X, Y, Width and Height in place. RectangleF is a
        /// struct, and the ColumnBounds property returns a copy, so those members can't be changed
        /// through it.
        /// </summary>
        protected RectangleF m_ColumnBounds;

        public abstract EColumnType ColumnType { get; }

        public IList<IOpening> Openings { get; } = new List<IOpening>();

        public string DesignCode { get; set; } = string.Empty;

        public double SlabContourFactor { get; set; } = 6;

        public IPerimeterShapeProperties CurrentPerimeterShape { get; } = new PerimeterShapeProperties();

        public PerimeterBaseModel()
        {
        }

        public RectangleF ColumnBounds { get => m_ColumnBounds; set => m_ColumnBounds = value; }

        public EEdgeType EdgeType { get; set; }

        public virtual IEdgeModel EdgeX { get; set; }

        public virtual IEdgeModel EdgeY { get; set; }

        public double dm { get; set; }

        public bool IsBladeColumn { get; set; }
        public bool aIsBladeColumn { get; set; }
        public bool bIsBladeColumn { get; set; }

        protected abstract void SetColumnBounds();
    }
}
