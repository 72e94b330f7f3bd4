/*
 * Builds the plan outline of a slab around a rectangular column centred on the origin.
 * CreateGeometry first fixes how far the slab reaches past each column face, then joins four point
 * lists, walked bottom, right, top and left, into one polygon. A side with a free edge is
 * straight. A side without one is a zigzag whose points are pushed outward by random amounts, so
 * each call yields a different outline. A single foundation without free edges gives a plain LX by
 * LY rectangle.
 */
using SellaVia.Math;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Geometry;
using System.Linq;
using System;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class SlabRectangleStrategy : SlabBaseStrategy
    {
        /// <summary>
        /// Reach of the slab past each column face, assigned by CreateGeometry. The getEdgePoints
        /// methods read these fields, so they must be set before any of those methods runs, as the
        /// subclass also does.
        /// </summary>
        protected double edgeDistanceLeft;
        protected double edgeDistanceRight;
        protected double edgeDistanceTop;
        protected double edgeDistanceBottom;
        public SlabRectangleStrategy(IColumnGeometryModel geometryModel)
            : base(geometryModel) { }

        protected override ISlabPlanGeometry CreateGeometry()
        {
            var geometry = new SlabPlanGeometry();

            // EdgeY decides the left and right reaches, and EdgeX decides top and bottom. Only the
            // side that matches the edge's direction takes r, and every other side takes m_dm_x_6.
            // Example: EdgeY negative with r 500 gives left 500 and right m_dm_x_6.
            this.edgeDistanceLeft = m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            this.edgeDistanceRight = m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            this.edgeDistanceTop = m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive ? m_GeometryModel.EdgeX.r : m_dm_x_6;
            this.edgeDistanceBottom = m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative ? m_GeometryModel.EdgeX.r : m_dm_x_6;

            var contour = new Polygon();
            // The order matters because each list starts where the previous one ends. The right
            // and left lists drop their first point so that shared corners are not repeated.
            // Bottom, right, top, left traces the outline counter-clockwise with y pointing up.
            var points = getEdgePointsBottom()
                .Concat(getEdgePointsRight())
                .Concat(getEdgePointsTop())
                .Concat(getEdgePointsLeft());
            contour.Points.AddRange(points.ToList());

            geometry.Contour = contour;
            return geometry;
        }

        protected List<Vector2D> getEdgePointsBottom()
        {
            var ycoord = -this.edgeDistanceBottom - m_GeometryModel.ColumnBounds.Height / 2f;
            // A free edge on the negative side of EdgeX lies along the bottom, so the side is a
            // straight segment between the two bottom corners. This check runs before the slab
            // type test, so it also wins for a single foundation.
            if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative)
            {
                //xmin
                var xmin = -this.edgeDistanceLeft - (m_GeometryModel.ColumnBounds.Width) / 2f;
                //xmax
                var xmax = this.edgeDistanceRight + (m_GeometryModel.ColumnBounds.Width) / 2f;

                return new List<Vector2D>
                {
                    new Vector2D (xmin, ycoord),
                    new Vector2D (xmax, ycoord)
                };
            }
            else if (m_GeometryModel.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                // For a single foundation this is the bottom side of an LX by LY rectangle centred
                // on the origin, and the edge reaches play no part.
                ycoord = -m_GeometryModel.SingleFoundationLY / 2;
                return new List<Vector2D>
                {
                    new Vector2D (-m_GeometryModel.SingleFoundationLX / 2, ycoord),
                    new Vector2D (m_GeometryModel.SingleFoundationLX / 2, ycoord)
                };
            }
            else
            {
                var distanceX = edgeDistanceLeft + m_GeometryModel.ColumnBounds.Width + edgeDistanceRight;
                // Zigzag case: divideCount is the whole number of _slicesLength slices that fit
                // across, and step spreads the full width evenly over them. Example: a width of
                // 400 with 1000 on each side gives 2400; a slice length of 500 gives 4 slices of
                // 600, with points at x -1200, -600, 0, 600 and 1200.
                var divideCount = (int)(distanceX / _slicesLength);
                var random = new Random();
                var step = distanceX / divideCount;
                var edgePoints = new List<Vector2D>();
                //xmin
                var xmin = -this.edgeDistanceLeft - (m_GeometryModel.ColumnBounds.Width) / 2f;
                edgePoints.Add(new Vector2D(xmin, ycoord));
                // Only the divideCount - 1 inner points are jittered. The last of them lands at
                // xmax - step, so the fixed end point added after the loop closes the side
                // exactly. With fewer than two slices the loop adds nothing and the side stays
                // straight.
                for (int i = 1; i <= divideCount - 1; i++)
                {
                    var last = edgePoints[i - 1];
                    var current = new Vector2D();
                    current.X = last.X + step;
                    // Random.Next excludes _maxHeight, so the offset is at least _minHeight and
                    // below _maxHeight. It is subtracted to move the point below the straight
                    // bottom line.
                    var value = random.Next(_minHeight, _maxHeight);
                    current.Y = ycoord - value;
                    edgePoints.Add(current);
                }
                var xmax = this.edgeDistanceRight + (m_GeometryModel.ColumnBounds.Width) / 2f;
                edgePoints.Add(new Vector2D(xmax, ycoord));
                return edgePoints;
            }
        }

        protected List<Vector2D> getEdgePointsRight()
        {
            // With a free edge on the right, or for a single foundation, this side adds no points,
            // and the polygon joins the bottom list's last corner straight to the top list's
            // first.
            if (m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive)
                return new List<Vector2D>();
            else if (m_GeometryModel.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                return new List<Vector2D>();
            }
            else
            {
                // Slices the height the same way the bottom side slices the width, but adds the
                // offsets to x so points move right of the straight side.
                var distanceY = edgeDistanceBottom + m_GeometryModel.ColumnBounds.Height + edgeDistanceTop;
                var divideCount = (int)(distanceY / _slicesLength);
                var random = new Random();
                var step = distanceY / divideCount;
                var edgePoints = new List<Vector2D>();
                // ymin
                var xCoord = this.edgeDistanceRight + (m_GeometryModel.ColumnBounds.Width) / 2f;
                edgePoints.Add(new Vector2D(xCoord, -this.edgeDistanceBottom - (m_GeometryModel.ColumnBounds.Height) / 2f));
                for (int i = 1; i <= divideCount - 1; i++)
                {
                    var last = edgePoints[i - 1];
                    var current = new Vector2D();
                    current.Y = last.Y + step;
                    var value = random.Next(_minHeight, _maxHeight);
                    current.X = xCoord + value;
                    edgePoints.Add(current);
                }
                // The start point equals the bottom list's last corner, so it is removed. The top
                // corner is not added either, because the top list begins with it.
                edgePoints.RemoveAt(0);
                return edgePoints;
            }
        }

        protected List<Vector2D> getEdgePointsTop()
        {
            var ycoord = this.edgeDistanceTop + (m_GeometryModel.ColumnBounds.Height) / 2f;
            if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive)
            {
                //xmax
                var xmax = this.edgeDistanceRight + (m_GeometryModel.ColumnBounds.Width) / 2f;
                //xmin
                var xmin = -this.edgeDistanceLeft - (m_GeometryModel.ColumnBounds.Width) / 2f;

                return new List<Vector2D>
                {
                    new Vector2D (xmax, ycoord),
                    new Vector2D (xmin, ycoord)
                };
            }
            else if (m_GeometryModel.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                ycoord = m_GeometryModel.SingleFoundationLY / 2;
                return new List<Vector2D>
                {
                    new Vector2D (m_GeometryModel.SingleFoundationLX / 2, ycoord),
                    new Vector2D (-m_GeometryModel.SingleFoundationLX / 2, ycoord)
                };
            }
            else
            {
                // Runs from right to left as the mirror of the bottom side: each point steps by
                // -step in x and is offset upward by the random amount.
                var distanceX = edgeDistanceLeft + m_GeometryModel.ColumnBounds.Width + edgeDistanceRight;
                var divideCount = (int)(distanceX / _slicesLength);
                var random = new Random();
                var step = distanceX / divideCount;
                var edgePoints = new List<Vector2D>();
                //xmax
                var xmax = (m_GeometryModel.ColumnBounds.Width) / 2f + this.edgeDistanceRight;
                edgePoints.Add(new Vector2D(xmax, ycoord));
                for (int i = 1; i <= divideCount - 1; i++)
                {
                    var last = edgePoints[i - 1];
                    var current = new Vector2D();
                    current.X = last.X - step;
                    var value = random.Next(_minHeight, _maxHeight);
                    current.Y = ycoord + value;
                    edgePoints.Add(current);
                }
                var xmin = -this.edgeDistanceLeft - (m_GeometryModel.ColumnBounds.Width) / 2f;
                edgePoints.Add(new Vector2D(xmin, ycoord));
                return edgePoints;
            }
        }

        protected List<Vector2D> getEdgePointsLeft()
        {
            // As on the right side, a free edge on the left or a single foundation adds nothing,
            // so the top list's last corner connects straight to the bottom list's first.
            if (m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative)
                return new List<Vector2D>();
            else if (m_GeometryModel.SlabType == EnumDictionary.SlabTyp.SingleFoundation)
            {
                return new List<Vector2D>();
            }
            else
            {
                var distanceY = edgeDistanceBottom + m_GeometryModel.ColumnBounds.Height + edgeDistanceTop;
                var divideCount = (int)(distanceY / _slicesLength);
                var random = new Random();
                var step = distanceY / divideCount;
                var edgePoints = new List<Vector2D>();
                //ymax
                var xCoord = -this.edgeDistanceLeft - (m_GeometryModel.ColumnBounds.Width) / 2f;
                edgePoints.Add(new Vector2D(xCoord, m_GeometryModel.ColumnBounds.Height / 2f + this.edgeDistanceTop));
                for (int i = 1; i <= divideCount - 1; i++)
                {
                    var last = edgePoints[i - 1];
                    var current = new Vector2D();
                    current.Y = last.Y - step;
                    var value = random.Next(_minHeight, _maxHeight);
                    current.X = xCoord - value;
                    edgePoints.Add(current);
                }
                // The top-left start duplicates the top list's end, so it is dropped. The
                // bottom-left corner is then appended, which equals the bottom list's first point,
                // so the sequence ends where it began.
                edgePoints.RemoveAt(0);
                edgePoints.Add(new Vector2D(xCoord, -this.edgeDistanceBottom - m_GeometryModel.ColumnBounds.Height / 2f));
                return edgePoints;
            }
        }
    }
}
