/*
 * Builds axis-aligned rectangles as four-point polygons in the order: corner, along width,
 * opposite corner, along height. A negative width or height extends the rectangle left or down
 * from the given corner, as ClampingPlateModel uses.
 */
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace HdbZ.Geometry
{
    public static class PolygonFactory
    {
        public static IPolygon CreateRectangle(Vector2D bottomLeftCorner, double width, double height)
        {
            var res = new Polygon();

            Vector2D dirWidth = new Vector2D(1, 0) * width;
            Vector2D dirHeight = new Vector2D(0, 1) * height;

            res.Points.Add(bottomLeftCorner);
            res.Points.Add(bottomLeftCorner + dirWidth);
            res.Points.Add(bottomLeftCorner + dirWidth + dirHeight);
            res.Points.Add(bottomLeftCorner + dirHeight);

            return res;
        }
    }
}
