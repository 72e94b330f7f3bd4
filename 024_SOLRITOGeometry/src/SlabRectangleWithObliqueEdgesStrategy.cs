/*
 * Builds the plan outline of a slab around a column as a polygon: an axis-aligned rectangle that
 * is tilted where the column has an oblique slab edge, with ragged, randomly jittered lines on its
 * free sides. CreateGeometry first works out the per-side distances. SetEdgePoints then fills the
 * shared edgePoint corners, choosing the corner-column, edge-column or internal-column case. The
 * four getEdgePoints* methods read those corners, and their lists are joined counter-clockwise
 * from the bottom-left corner into the contour. Single foundations replace the result with a plain
 * rectangle of SingleFoundationLX by SingleFoundationLY.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    class SlabRectangleWithObliqueEdgesStrategy : SlabBaseStrategy
    {
        /// <summary>
        /// Distance from each column face to the slab outline on that side. It is EdgeX.r or
        /// EdgeY.r on the side facing an edge, otherwise the base's m_dm_x_6. It is rewritten by
        /// each CreateGeometry call.
        /// </summary>
        protected double edgeDistanceLeft, edgeDistanceRight, edgeDistanceTop, edgeDistanceBottom;
        /// <summary>
        /// Outline corners in the order top-left, top-right, bottom-right, bottom-left. The side
        /// methods and the SetEdgePoints* methods rely on this index order, so it must not change.
        /// </summary>
        protected Vector2D[] edgePoint = new Vector2D[4];

        public SlabRectangleWithObliqueEdgesStrategy(IColumnGeometryModel geometryModel)
            : base(geometryModel)
        {

        }

        /// <summary>
        /// Fills the distance fields, then the corners, then the contour. The get* methods read
        /// edgePoint, so they are only valid after SetEdgePoints has run in this call.
        /// </summary>
        protected override ISlabPlanGeometry CreateGeometry()
        {
            var geometry = new SlabPlanGeometry();
            // An EdgeY with Negative direction means the edge lies to the left (negative X) and a
            // Positive one means it lies to the right. EdgeX does the same for bottom and top.
            edgeDistanceLeft = m_GeometryModel.EdgeY != null && 
                m_GeometryModel.EdgeY.Direction == EMathDirection.Negative
                ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            edgeDistanceRight = m_GeometryModel.EdgeY != null && 
                m_GeometryModel.EdgeY.Direction == EMathDirection.Positive
                ? m_GeometryModel.EdgeY.r : m_dm_x_6;
            edgeDistanceTop = m_GeometryModel.EdgeX != null &&
                m_GeometryModel.EdgeX.Direction == EMathDirection.Positive
                ? m_GeometryModel.EdgeX.r : m_dm_x_6;
            edgeDistanceBottom = m_GeometryModel.EdgeX != null &&
                m_GeometryModel.EdgeX.Direction == EMathDirection.Negative
                ? m_GeometryModel.EdgeX.r : m_dm_x_6;
            
            SetEdgePoints();

            var contour = new Polygon();
            // Sides run bottom (3→2), right (2→1), top (1→0), left (0→3). Each shared corner is
            // emitted once: the right and left lists drop their starting corner, and the right
            // list leaves its end corner to the top list. The left list does end with
            // edgePoint[3], which the bottom list also starts with.
            contour.Points.AddRange(getEdgePointsBottom().Concat(getEdgePointsRight()).Concat(getEdgePointsTop()).Concat(getEdgePointsLeft()).ToList());
            geometry.Contour = contour;
            return geometry;
        }

        /// <summary>
        /// Bottom side from edgePoint[3] to edgePoint[2]. It is a straight segment when the edge
        /// lies below, a rectangle side for single foundations, and otherwise a ragged line.
        /// </summary>
        protected List<Vector2D> getEdgePointsBottom()
        {
            double y0 = edgePoint[3].Y;
            if (m_GeometryModel.EdgeX != null && 
                m_GeometryModel.EdgeX.Direction == EMathDirection.Negative)
            {
                // The bottom is the slab edge here, so only its two corners are returned, whatever
                // its tilt.
                return new List<Vector2D>
                {
                    new Vector2D(edgePoint[3]),
                    new Vector2D(edgePoint[2]),
                };
            }
            // Single foundations ignore edgePoint and use a rectangle centred on the origin.
            if(m_GeometryModel.SlabType == SlabTyp.SingleFoundation)
            {
                y0 = -m_GeometryModel.SingleFoundationLY/2;
                return new List<Vector2D>
                {
                    new Vector2D(-m_GeometryModel.SingleFoundationLX/2,y0),
                    new Vector2D(m_GeometryModel.SingleFoundationLX/2,y0),
                };
            }
            double abstand = (edgePoint[3] - edgePoint[2]).Length;
            // The side is split into anzahl equal steps. For example, a length of 250 and
            // _slicesLength of 100 give anzahl 2 and stueck 125, so one intermediate point is
            // added. A side shorter than _slicesLength gives anzahl 0, the loop does not run, and
            // only the two corners are returned.
            int anzahl = (int)(abstand / _slicesLength);
            var random = new Random();
            double stueck = abstand / anzahl;
            var liste = new List<Vector2D>();
            liste.Add(new Vector2D(edgePoint[3]));
            for (int i = 1; i <= anzahl - 1; i++)
            {
                var p = liste[i - 1];
                var pnew = new Vector2D();
                // Steps only along X by the full step length, and every jittered point hangs off
                // edgePoint[3].Y. An oblique bottom therefore does not make the jagged points
                // follow its slope.
                pnew.X = p.X + stueck;
                // Random.Next returns an integer from _minHeight up to but not including
                // _maxHeight. Subtracting it moves the point outward below the side.
                double offsetY = random.Next(_minHeight, _maxHeight);
                pnew.Y = y0 - offsetY;
                liste.Add(pnew);
            }
            liste.Add(new Vector2D(edgePoint[2]));
            return liste;
        }

        /// <summary>
        /// Right side from edgePoint[2] up to edgePoint[1], with the same slicing as the bottom,
        /// jittered outward in +X from edgePoint[2].X.
        /// </summary>
        protected List<Vector2D> getEdgePointsRight()
        {
            if(m_GeometryModel.EdgeY != null && 
                m_GeometryModel.EdgeY.Direction == EMathDirection.Positive)
            {
                // On the edge side the list is empty, so the contour joins edgePoint[2] from the
                // bottom list directly to edgePoint[1] from the top list.
                return new List<Vector2D>();
            }
            if (m_GeometryModel.SlabType == SlabTyp.SingleFoundation)
            {
                return new List<Vector2D>();
            }
            double abstand = (edgePoint[2] - edgePoint[1]).Length;
            int anzahl = (int)(abstand / _slicesLength);
            var random = new Random();
            double stueck = abstand / anzahl;
            var liste = new List<Vector2D>();
            double x0 = edgePoint[2].X;
            liste.Add(new Vector2D(edgePoint[2]));
            for (int i = 1; i <= anzahl -1 ; i++)
            {
                var p = liste[i - 1];
                var pnew = new Vector2D();
                pnew.Y = p.Y + stueck;
                double offsetX = random.Next(_minHeight, _maxHeight);
                pnew.X = x0 + offsetX;
                liste.Add(pnew);
            }
            // Drops edgePoint[2], which the bottom list already ended with. edgePoint[1] is never
            // added here because the top list starts with it.
            liste.RemoveAt(0);
            return liste;
        }

        /// <summary>
        /// Top side from edgePoint[1] leftward to edgePoint[0]. Intermediate points step by -stueck
        /// in X and sit above edgePoint[0].Y by the random offset.
        /// </summary>
        protected List<Vector2D> getEdgePointsTop()
        {
            double y0 = edgePoint[0].Y;
            if (m_GeometryModel.EdgeX != null &&
                m_GeometryModel.EdgeX.Direction == EMathDirection.Positive)
            {
                return new List<Vector2D>
                {
                    new Vector2D(edgePoint[1]),
                    new Vector2D(edgePoint[0]),
                };
            }
            if (m_GeometryModel.SlabType == SlabTyp.SingleFoundation)
            {
                y0 = m_GeometryModel.SingleFoundationLY / 2;
                return new List<Vector2D>
                {
                    new Vector2D(m_GeometryModel.SingleFoundationLX/2, y0),
                    new Vector2D(-m_GeometryModel.SingleFoundationLX/2, y0),
                };
            }
            double abstand = (edgePoint[1] - edgePoint[0]).Length;
            int anzahl = (int)(abstand / _slicesLength);
            var random = new Random();
            double stueck = abstand / anzahl;
            var liste = new List<Vector2D>();
            liste.Add(new Vector2D(edgePoint[1]));
            for (int i = 1; i <= anzahl - 1; i++)
            {
                var p = liste[i - 1];
                var pnew = new Vector2D();
                pnew.X = p.X - stueck;
                double offsetY = random.Next(_minHeight, _maxHeight);
                pnew.Y = y0 + offsetY;
                liste.Add(pnew);
            }
            liste.Add(new Vector2D(edgePoint[0]));
            return liste;
        }

        /// <summary>
        /// Left side from edgePoint[0] down to edgePoint[3]. It is empty on the edge side and for
        /// single foundations, and otherwise jittered outward in -X from edgePoint[0].X.
        /// </summary>
        protected List<Vector2D> getEdgePointsLeft()
        {
            if (m_GeometryModel.EdgeY != null &&
                m_GeometryModel.EdgeY.Direction == EMathDirection.Negative)
            {
                return new List<Vector2D>();
            }
            if (m_GeometryModel.SlabType == SlabTyp.SingleFoundation)
            {
                return new List<Vector2D>();
            }
            double abstand = (edgePoint[0] - edgePoint[3]).Length;
            int anzahl = (int)(abstand / _slicesLength);
            var random = new Random();
            double stueck = abstand / anzahl;
            var liste = new List<Vector2D>();
            double x0 = edgePoint[0].X;
            liste.Add(new Vector2D(edgePoint[0]));
            for (int i = 1; i <= anzahl - 1; i++)
            {
                var p = liste[i - 1];
                var pnew = new Vector2D();
                pnew.Y = p.Y - stueck;
                double offsetX = random.Next(_minHeight, _maxHeight);
                pnew.X = x0 - offsetX;
                liste.Add(pnew);
            }
            // Removes the starting corner, which the top list already ended with, and then closes
            // at edgePoint[3].
            liste.RemoveAt(0);
            liste.Add(new Vector2D(edgePoint[3]));
            return liste;
        }

        /// <summary>
        /// Both edges set means a corner column, one edge means an edge column, and neither means
        /// an internal column. The first two cases start from the internal rectangle and then
        /// modify it.
        /// </summary>
        private void SetEdgePoints()
        {
            if(m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeY != null)
            {
                SetEdgePointsForCornerColumn();
            }
            else if(m_GeometryModel.EdgeX != null || m_GeometryModel.EdgeY != null)
            {
                SetEdgePointsForEdgeColumn();
            }
            else
            {
                SetEdgePointsForInternalColumn();
            }
        }

        /// <summary>
        /// For example, a column 40 wide and 30 high with all four distances at 100 gives corners
        /// (-120,115), (120,115), (120,-115) and (-120,-115).
        /// </summary>
        private void SetEdgePointsForInternalColumn()
        {
            edgePoint[0] = new Vector2D(-edgeDistanceLeft - m_GeometryModel.ColumnBounds.Width / 2,
                edgeDistanceTop + m_GeometryModel.ColumnBounds.Height / 2);
            edgePoint[1] = new Vector2D(edgeDistanceRight + m_GeometryModel.ColumnBounds.Width / 2,
                edgePoint[0].Y);
            edgePoint[2] = new Vector2D(edgePoint[1].X,
                -edgeDistanceBottom - m_GeometryModel.ColumnBounds.Height / 2);
            edgePoint[3] = new Vector2D(edgePoint[0].X, edgePoint[2].Y);
        }

        /// <summary>
        /// Tilts the edge side about its point on the column's axis and keeps the opposite side
        /// clear of it. Because only one edge exists, the two distances across the tilted side are
        /// both m_dm_x_6, so the side is symmetric about the axis.
        /// </summary>
        private void SetEdgePointsForEdgeColumn()
        {
            SetEdgePointsForInternalColumn();
            if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive)
            {
                // Angle is taken in degrees here. With edgePoint[1].X = 120 and 10°, h ≈ 21.2, so
                // the top-left Y drops by 21.2 and the top-right Y rises by 21.2.
                double h = edgePoint[1].X * Math.Tan(m_GeometryModel.EdgeX.Angle *
                    Math.PI / 180);
                edgePoint[0].Y -= h;
                edgePoint[1].Y += h;
                // Pushes the bottom corners down so they lie at least 2·_slicesLength below the
                // lower tilted top corner. That keeps room between the tilted edge and the ragged
                // opposite side.
                edgePoint[2].Y = Math.Min(Math.Min(edgePoint[0].Y, edgePoint[1].Y) - 2 * _slicesLength, edgePoint[2].Y);
                edgePoint[3].Y = Math.Min(Math.Min(edgePoint[0].Y, edgePoint[1].Y) - 2 * _slicesLength, edgePoint[3].Y);
            }
            else if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative)
            {
                double h = edgePoint[2].X * Math.Tan(m_GeometryModel.EdgeX.Angle *
                    Math.PI / 180);
                edgePoint[3].Y -= h;
                edgePoint[2].Y += h;
                edgePoint[0].Y = Math.Max(Math.Max(edgePoint[2].Y, edgePoint[3].Y) + 2 * _slicesLength, edgePoint[0].Y);
                edgePoint[1].Y = Math.Max(Math.Max(edgePoint[2].Y, edgePoint[3].Y) + 2 * _slicesLength, edgePoint[1].Y);
            }
            else if (m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative)
            {
                // Left edge: the rotation is taken from the top-left corner's Y. The top corner
                // moves left by h and the bottom corner right by h, then the right side is kept at
                // least 2·_slicesLength beyond them.
                double h = edgePoint[0].Y * Math.Tan(m_GeometryModel.EdgeY.Angle *
                    Math.PI / 180);
                edgePoint[0].X -= h;
                edgePoint[3].X += h;
                edgePoint[1].X = Math.Max(Math.Max(edgePoint[0].X, edgePoint[3].X) + 2 * _slicesLength, edgePoint[1].X);
                edgePoint[2].X = Math.Max(Math.Max(edgePoint[0].X, edgePoint[3].X) + 2 * _slicesLength, edgePoint[2].X);
            }
            else if (m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive)
            {
                double h = edgePoint[1].Y * Math.Tan(m_GeometryModel.EdgeY.Angle *
                    Math.PI / 180);
                edgePoint[1].X -= h;
                edgePoint[2].X += h;
                edgePoint[0].X = Math.Min(Math.Min(edgePoint[1].X, edgePoint[2].X) - 2 * _slicesLength, edgePoint[0].X);
                edgePoint[3].X = Math.Min(Math.Min(edgePoint[1].X, edgePoint[2].X) - 2 * _slicesLength, edgePoint[3].X);
            }
        }

        /// <summary>
        /// Each branch rotates copies of the two edge-side lines about their points on the column
        /// axes. The shared corner becomes the intersection of the two rotated lines. Each
        /// remaining end becomes where a rotated line meets the still-unrotated adjacent rectangle
        /// side. The sides used in those later intersections never include a corner already
        /// replaced in that branch.
        /// </summary>
        private void SetEdgePointsForCornerColumn()
        {
            SetEdgePointsForInternalColumn();
            if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive &&
                m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative)
            {
                //Rotation
                var p1 = new Vector2D[] { new Vector2D(edgePoint[0]), new Vector2D(edgePoint[1]) };
                var p2 = new Vector2D[] { new Vector2D(edgePoint[3]), new Vector2D(edgePoint[0]) };
                // Pivot on the top edge line, on the Y axis: the column half-height plus EdgeX.r,
                // which equals the top side's Y before rotation.
                Vector2D pKoord = new Vector2D(0,
                    m_GeometryModel.ColumnBounds.Height / 2 + m_GeometryModel.EdgeX.r);
                p1[0].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                p1[1].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                pKoord = new Vector2D(-m_GeometryModel.ColumnBounds.Width / 2 - m_GeometryModel.EdgeY.r, 0);
                p2[0].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);
                p2[1].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);

                // The top-left corner becomes where the rotated top and left lines meet.
                Vector2D p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    p2[0], p2[1], false, false);
                // When no intersection is returned, the corner keeps its rectangle position.
                if (p != null)
                {
                    edgePoint[0] = p;
                }
                p = VectorGeo.IntersectionLineLine(p2[0], p2[1],
                    edgePoint[3], edgePoint[2], false, false);
                if (p != null)
                {
                    edgePoint[3] = p;
                }
                p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    edgePoint[1], edgePoint[2], false, false);
                if (p != null)
                {
                    edgePoint[1] = p;
                }
            }
            else if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Positive &&
               m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive)
            {
                //Rotation
                var p1 = new Vector2D[] { new Vector2D(edgePoint[0]), new Vector2D(edgePoint[1]) };
                // Top and right edges: the rotated lines meet at the top-right corner. The rotated
                // right line is cut against the bottom side and the rotated top line against the
                // left side.
                var p2 = new Vector2D[] { new Vector2D(edgePoint[1]), new Vector2D(edgePoint[2]) };
                Vector2D pKoord = new Vector2D(0,
                    m_GeometryModel.ColumnBounds.Height / 2 + m_GeometryModel.EdgeX.r);
                p1[0].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                p1[1].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                // Pivot on the right edge line, on the X axis: the column half-width plus EdgeY.r.
                pKoord = new Vector2D(m_GeometryModel.ColumnBounds.Width / 2 + m_GeometryModel.EdgeY.r, 0);
                p2[0].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);
                p2[1].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);

                Vector2D p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    p2[0], p2[1], false, false);
                if (p != null)
                {
                    edgePoint[1] = p;
                }
                p = VectorGeo.IntersectionLineLine(p2[0], p2[1],
                    edgePoint[3], edgePoint[2], false, false);
                if (p != null)
                {
                    edgePoint[2] = p;
                }
                p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    edgePoint[0], edgePoint[3], false, false);
                if (p != null)
                {
                    edgePoint[0] = p;
                }
            }
            else if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative &&
               m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Negative)
            {
                //Rotation
                var p1 = new Vector2D[] { new Vector2D(edgePoint[3]), new Vector2D(edgePoint[2]) };
                // Bottom and left edges: the rotated lines meet at the bottom-left corner. The
                // left line is then cut against the top side and the bottom line against the right
                // side.
                var p2 = new Vector2D[] { new Vector2D(edgePoint[3]), new Vector2D(edgePoint[0]) };
                Vector2D pKoord = new Vector2D(0,
                    -m_GeometryModel.ColumnBounds.Height / 2 - m_GeometryModel.EdgeX.r);
                p1[0].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                p1[1].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                pKoord = new Vector2D(-m_GeometryModel.ColumnBounds.Width / 2 - m_GeometryModel.EdgeY.r, 0);
                p2[0].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);
                p2[1].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);

                Vector2D p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    p2[0], p2[1], false, false);
                if (p != null)
                {
                    edgePoint[3] = p;
                }
                p = VectorGeo.IntersectionLineLine(p2[0], p2[1],
                    edgePoint[0], edgePoint[1], false, false);
                if (p != null)
                {
                    edgePoint[0] = p;
                }
                p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    edgePoint[1], edgePoint[2], false, false);
                if (p != null)
                {
                    edgePoint[2] = p;
                }
            }
            else if (m_GeometryModel.EdgeX != null && m_GeometryModel.EdgeX.Direction == EMathDirection.Negative &&
               m_GeometryModel.EdgeY != null && m_GeometryModel.EdgeY.Direction == EMathDirection.Positive)
            {
                //Rotation
                var p1 = new Vector2D[] { new Vector2D(edgePoint[3]), new Vector2D(edgePoint[2]) };
                // Bottom and right edges: the rotated lines meet at the bottom-right corner. The
                // right line is then cut against the top side and the bottom line against the left
                // side.
                var p2 = new Vector2D[] { new Vector2D(edgePoint[1]), new Vector2D(edgePoint[2]) };
                Vector2D pKoord = new Vector2D(0,
                    -m_GeometryModel.ColumnBounds.Height / 2 - m_GeometryModel.EdgeX.r);
                p1[0].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                p1[1].RotateAt(m_GeometryModel.EdgeX.Angle, pKoord);
                pKoord = new Vector2D(m_GeometryModel.ColumnBounds.Width / 2 + m_GeometryModel.EdgeY.r, 0);
                p2[0].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);
                p2[1].RotateAt(m_GeometryModel.EdgeY.Angle, pKoord);

                Vector2D p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    p2[0], p2[1], false, false);
                if (p != null)
                {
                    edgePoint[2] = p;
                }
                p = VectorGeo.IntersectionLineLine(p2[0], p2[1],
                    edgePoint[0], edgePoint[1], false, false);
                if (p != null)
                {
                    edgePoint[1] = p;
                }
                p = VectorGeo.IntersectionLineLine(p1[0], p1[1],
                    edgePoint[0], edgePoint[3], false, false);
                if (p != null)
                {
                    edgePoint[3] = p;
                }
            }
        }
    }
}
