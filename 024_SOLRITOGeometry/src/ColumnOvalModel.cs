using SOLRITO.Contracts.Geometry;
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    /// <summary>
    /// Column with oval cross-section.
    /// </summary>
    public class ColumnOvalModel : ColumnRectangleModel, IColumnOvalModel
    {
        /// <summary>
        /// Initialize with sizes.
        /// </summary>
        public ColumnOvalModel( double x, double y ) : base( x, y )
        {
        }

        /// <summary>
        /// Reports Oval instead of the inherited shape, while the x and y sizes pass unchanged to
        /// the rectangle base.
        /// </summary>
        public override EColumnShape ColumnType
        {
            get
            {
                return EColumnShape.Oval;
            }
        }
    }
}
