/*
 * Extension helpers that turn relative Vector2D offsets into PointD coordinates and scale
 * rectangles. AddDeltaPoint grows a polygon by an offset from its last point. ConcatToPoints
 * chains offsets cumulatively from a start point, while ConvertToPoints applies every offset to
 * the same start point.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ASFrame.Extensions;
using SellaVia.Math;

namespace HdbZ.Geometry
{
    public static class Extensions
    {
        [Obsolete]
        public static Vector2D AddDeltaPoint(this Polygon polygon, double x, double y)
        {
            GuardExtensions.ThrowIfNull(() => polygon);

            var p0 = new Vector2D();
            // With no points yet, the offset starts from a default-constructed Vector2D.
            if (polygon.Points.Count > 0)
            {
                p0 = polygon.Points.Last();
            }

            Vector2D p = new Vector2D(p0.X + x, p0.Y + y);
            polygon.Points.Add(p);

            return p;
        }

        public static List<PointD> ConvertToPoints(this IEnumerable<Vector2D> vectors, PointD p0 = null)
        {
            GuardExtensions.ThrowIfNull(() => vectors.DefaultIfEmpty());

            p0 = p0 ?? new PointD();

            List<PointD> res = new List<PointD>();
            // Each point is p0 plus its own vector, not a running sum: offsets (1,0),(1,0) from
            // (0,0) give (1,0),(1,0).
            foreach (Vector2D vector in vectors)
            {
                PointD pDeltaPrevious = p0;
                PointD p = new PointD(pDeltaPrevious.X + vector.X, pDeltaPrevious.Y + vector.Y);

                res.Add(p);
            }
            
            return res;
        }

        public static List<PointD> ConcatToPoints(this IEnumerable<Vector2D> vectors, PointD p0 = null)
        {
            GuardExtensions.ThrowIfNull(() => vectors.DefaultIfEmpty());

            p0 = p0 ?? new PointD();

            List<PointD> res = new List<PointD>();
            // The result starts with p0 and each point adds its vector to the previous one:
            // (1,0),(0,2) from (0,0) give (0,0),(1,0),(1,2).
            res.Add(p0);
            foreach (Vector2D vector in vectors)
            {
                PointD pDeltaPrevious = res.Last();
                PointD p = new PointD(pDeltaPrevious.X + vector.X, pDeltaPrevious.Y + vector.Y);

                res.Add(p);
            }
            
            return res;
        }

        /// <summary>
        /// Scales about the origin, because location and size are both multiplied: (2,3,4,5) scaled
        /// by 2 gives (4,6,8,10).
        /// </summary>
        public static RectangleF Scale(this RectangleF rectangle, float scale)
        {
            PointF location = rectangle.Location;
            location.X *= scale;
            location.Y *= scale;

            SizeF size = rectangle.Size;
            size.Width *= scale;
            size.Height *= scale;

            return new RectangleF(location, size);
        }
    }
}
