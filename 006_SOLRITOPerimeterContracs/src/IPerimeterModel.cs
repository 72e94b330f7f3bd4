using System.Collections.Generic;
using System.Drawing;

namespace SOLRITO.Perimeter.Contracs
{
    public interface IPerimeterModel
    {
        /// <summary>
        /// Fixed per model class.
        /// </summary>
        EColumnType ColumnType { get; }
        EEdgeType EdgeType { get; set; }
        IEdgeModel EdgeX { get; set; }
        IEdgeModel EdgeY { get; set; }

        /// <summary>
        /// location of the column corner (min x, min y) relative to the column center
        /// </summary>
        RectangleF ColumnBounds { get; set; }

        IList<IOpening> Openings { get; }

        /// <summary>
        /// Empty string by default in PerimeterBaseModel.
        /// </summary>
        string DesignCode { get; }

        double dm { get; }

        double SlabContourFactor { get; }

        /// <summary>
        /// Read-only here although the a and b variants are settable through this interface.
        /// </summary>
        bool IsBladeColumn { get; }
        bool aIsBladeColumn {  get; set; }
        bool bIsBladeColumn { get; set; }

        IPerimeterShapeProperties CurrentPerimeterShape {  get; }
    }
}
