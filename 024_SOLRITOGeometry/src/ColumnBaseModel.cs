/*
 * Abstract base for column geometry models. Shared settings such as edge type, slab type, edges,
 * openings and single-foundation lengths live here. Each subclass supplies its shape and keeps
 * m_ColumnBounds current by implementing SetColumnBounds and calling it from its own setters;
 * until then the bounds stay all zero.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices.WindowsRuntime;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    public abstract class ColumnBaseModel : IGeometryModel
    {
        protected RectangleF m_ColumnBounds;
        public List<IOpeningModel> Openings { get; } = new List<IOpeningModel>();
        
        public ColumnBaseModel() { }

        public EColumnLocation EdgeType { get; set; }
        public SlabTyp SlabType { get; set; }
        /// <summary>
        /// RectangleF is a struct, so this getter hands back a copy; changing the returned value
        /// does not alter the model.
        /// </summary>
        public RectangleF ColumnBounds 
        { 
           get { return m_ColumnBounds; }
        }

        public virtual IEdgeModel EdgeX { get; set; }
        public virtual IEdgeModel EdgeY { get; set; }

        public double dm { get; set; }
        public abstract EColumnShape ColumnType { get; }

        public double SingleFoundationLX { get; set; }

        public double SingleFoundationLY { get; set; }

        protected abstract void SetColumnBounds();
        
    }
}
