/*
 * Draws an oval column as a polygon. When both dimensions match it is a 32-point circle; otherwise
 * it is a stadium made of two 17-point semicircular arcs whose ends are joined by straight sides.
 * The shape is built with its long side along X and turned 90 degrees when the model's y is the
 * larger value.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System;

namespace SOLRITO.Geometry
{
    internal class ColumnOvalStrategy : ColumnBaseStrategy
    {
        public ColumnOvalStrategy(IGeometryModel geometryModel) : base(geometryModel)
        {

        }
        protected override IColumnPlanGeometry CreateGeometry()
        {
            var columnOval = m_GeometryModel as IColumnOvalModel;
            var columnGeo = new ColumnPlanGeometry();
            if (columnOval == null) { return null; }
            var x = columnOval.x;
            var y = columnOval.y;
            // The swap makes x the larger dimension. The original comparison is checked again
            // further down to restore the orientation.
            if (columnOval.x < columnOval.y)
            {
                y = columnOval.x;
                x = columnOval.y;
            }
            var shp = new Polygon();
            if (Math.Abs(x - y) < 0.0001)
            {
                var R = x / 2;
                var rva = 32;
                var angle = 360.0 / rva;
                for (int i = 0; i < rva; i++)
                {
                    var vech = new Vector2D(R, 0);
                    vech.Rotate(i * angle);
                    shp.Points.Add(vech);
                }
            }
            else
            {
                // The arcs have radius y/2 and sit at ±(x-y)/2, so the total length is x. For
                // x=300 and y=100: dx=100 and R=50, so the outline reaches ±150 along X and ±50
                // along Y.
                var dx = Math.Abs(x - y) / 2;
                var R = y / 2;
                var rva = 16;
                var angle = 180.0 / rva;
                // The inclusive bound gives 17 points per arc, from 0 to 180 degrees in
                // 11.25-degree steps, so both ends of each arc are included.
                for (int i = 0; i <= rva; i++)
                {
                    var vech = new Vector2D(0, -R);
                    vech.Rotate(i * angle);
                    vech.Translate(dx, 0);
                    shp.Points.Add(vech);
                }
                for (int i = 0; i <= rva; i++)
                {
                    var vech = new Vector2D(0, R);
                    vech.Rotate(i * angle);
                    vech.Translate(-dx, 0);
                    shp.Points.Add(vech);
                }
                if (columnOval.x < columnOval.y)
                {
                    for (int i = 0; i < shp.Points.Count; i++)
                    {
                        shp.Points[i].Rotate(90);
                    }
                }
            }
            columnGeo.Contour = shp;
            return columnGeo;
        }
    }
}
