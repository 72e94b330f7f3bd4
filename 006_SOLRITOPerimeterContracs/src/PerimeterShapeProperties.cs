/*
 * Internal plain holder for an edge type and edge models, created by PerimeterBaseModel for
 * CurrentPerimeterShape.
 */
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    internal class PerimeterShapeProperties : IPerimeterShapeProperties
    {
        public PerimeterShapeProperties()
        {
        }

        public EEdgeType EdgeType { get; set; }

        public IEdgeModel EdgeX { get; set; }

        public IEdgeModel EdgeY { get; set; }
    }
}
