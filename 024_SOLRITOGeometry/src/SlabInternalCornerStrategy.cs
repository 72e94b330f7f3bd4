/*
 * Builds the plan outline of a slab around a column at an internal corner as one polygon in the
 * column's frame, with the column bounds centred on the origin. CreateGeometry needs an
 * IColumnInternalCornerModel. It first sets the edge distances, then joins a jagged bottom edge, a
 * jagged right edge and three corner points that close the outline with straight sides.
 * TransformContour then mirrors the points according to the directions of the model's x and y
 * edges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using ASFrame.Extensions;
using SellaVia.Measurement;

namespace SOLRITO.Geometry
{
    internal class SlabInternalCornerStrategy : SlabBaseStrategy
    {
        /// <summary>
        /// Set by CreateGeometry before any edge is built and read by getCornerPoint; both always
        /// hold the same value.
        /// </summary>
        protected double edgeDistanceLeft;
        protected double edgeDistanceTop;

        public SlabInternalCornerStrategy(IColumnGeometryModel geometryModel) :
            base(geometryModel)
        {
        }

        protected override ISlabPlanGeometry CreateGeometry()
        {
            SlabPlanGeometry geo = new SlabPlanGeometry();


            var model = m_GeometryModel as IColumnInternalCornerModel;
            if (model == null){
                return null;
            }


            // With an EdgeY the distance is Wallthickness minus LengthOfInfluence, otherwise
            // m_dm_x_6; e.g. LengthOfInfluence 500 and Wallthickness 200 give -300.
            edgeDistanceLeft = m_GeometryModel.EdgeY != null ? (-model.LengthOfInfluence + model.Wallthickness) : m_dm_x_6;
            edgeDistanceTop = edgeDistanceLeft;

            Polygon poly = new Polygon();

            var edgePointsBottom= getEdgePointsBottom();
            var edgePointsRight = getEdgePointsRight();

            // Outline order is bottom left to right, right edge upwards, then the corner points
            // from right to left.
            var points =  edgePointsBottom.Concat(edgePointsRight).Concat(getCornerPoint()).ToList();

            poly.Points.AddRange(points.ToList());

            geo.Contour = poly;

            TransformContour(geo);
            return geo;
        }

        protected List<Vector2D> getEdgePointsBottom()
        {
            // The bottom edge lies m_dm_x_6 below the column's lower face and runs from the
            // column's left face to m_dm_x_6 past its right face.
            double yHigh = -m_dm_x_6 - m_GeometryModel.ColumnBounds.Height/2f;
            double slabLength = m_GeometryModel.ColumnBounds.Width + m_dm_x_6;

            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;

            List<Vector2D> pts = new List<Vector2D>();
            pts.Add(new Vector2D(-m_GeometryModel.ColumnBounds.Width/2d, yHigh));
            // Inner points step right by width and drop below yHigh by a random integer in
            // [_minHeight, _maxHeight); the end points stay on the line.
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X + width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = yHigh - disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(m_dm_x_6+ m_GeometryModel.ColumnBounds.Width/2d, yHigh));
            return pts;
        }

        protected List<Vector2D> getEdgePointsRight()
        {
            double slabw = m_dm_x_6 + m_GeometryModel.ColumnBounds.Height;

            int slicesHeight = (int)(slabw / _slicesLength);

            Random random = new Random();

            double height = slabw / slicesHeight;

            List<Vector2D> pts = new List<Vector2D>();

            double x_right = m_dm_x_6 + m_GeometryModel.ColumnBounds.Width / 2f;
            pts.Add(new Vector2D(x_right, -m_dm_x_6 - m_GeometryModel.ColumnBounds.Height / 2d));
            for (int i = 1; i <= slicesHeight - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.Y = p1.Y + height;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.X = x_right + disY;
                pts.Add(p2);
            }
            // The dropped start is the bottom edge's last point. The added end (x_right, Height/2)
            // is where the straight top side begins.
            pts.RemoveAt(0);
            pts.Add(new Vector2D(x_right, m_GeometryModel.ColumnBounds.Height/ 2d));
            return pts;
        }
        protected List<Vector2D> getEdgePointsTop()
        {
            double yHeight = (m_GeometryModel.ColumnBounds.Height )/2f;
            double slabLength = edgeDistanceLeft + m_GeometryModel.ColumnBounds.Width + m_dm_x_6;

            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;

            List<Vector2D> pts = new List<Vector2D>();
            pts.Add(new Vector2D(m_GeometryModel.ColumnBounds.Width / 2d + m_dm_x_6 , yHeight));
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X - width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = yHeight + disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(-edgeDistanceLeft - m_GeometryModel.ColumnBounds.Width / 2d, yHeight));
            return pts;
        }
        protected List<Vector2D> getEdgePointsLeft()
        {
            double slabw = m_dm_x_6 + m_GeometryModel.ColumnBounds.Height + edgeDistanceTop;

            int slicesHeight = (int)(slabw / _slicesLength);

            Random random = new Random();

            double height = slabw / slicesHeight;

            List<Vector2D> pts = new List<Vector2D>();

            double x_left = -m_dm_x_6 - m_GeometryModel.ColumnBounds.Width / 2f;
            pts.Add(new Vector2D(x_left, m_GeometryModel.ColumnBounds.Height/2d + edgeDistanceTop));
            for (int i = 1; i <= slicesHeight - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.Y = p1.Y - height;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.X = x_left - disY;
                pts.Add(p2);
            }
            pts.RemoveAt(0);
            pts.Add(new Vector2D(x_left, -m_dm_x_6 - m_GeometryModel.ColumnBounds.Height/2d));
            return pts;
        }
        protected List<Vector2D> getCornerPoint()
        {
            List<Vector2D> pts = new List<Vector2D>();
            // Runs along y = Height/2 out to x = -edgeDistanceLeft - Width/2, up by
            // edgeDistanceTop, then right to the column's left face, from where the contour
            // returns to the bottom edge's start. Example: Width = Height = 400 and both distances
            // 300 give (-500, 200), (-500, 500) and (-200, 500).
            pts.Add(new Vector2D(-edgeDistanceLeft - m_GeometryModel.ColumnBounds.Width / 2f, m_GeometryModel.ColumnBounds.Height / 2f));

            pts.Add(new Vector2D(-edgeDistanceLeft - m_GeometryModel.ColumnBounds.Width / 2f, edgeDistanceTop + m_GeometryModel.ColumnBounds.Height / 2f));

            pts.Add(new Vector2D(-m_GeometryModel.ColumnBounds.Width / 2f, edgeDistanceTop + m_GeometryModel.ColumnBounds.Height / 2f));

            return pts;
        }

        protected void TransformContour(SlabPlanGeometry geo)
        {
            // With neither edge set the contour keeps its orientation.
            if (m_GeometryModel.EdgeX == null && m_GeometryModel.EdgeY == null)
            {
                return;
            }

            // An edge with a non-positive direction flips one sign; a missing edge keeps +1.
            var scaleY = (m_GeometryModel.EdgeY == null || m_GeometryModel.EdgeY.Direction == EMathDirection.Positive) ? 1 : -1;
            var scaleX = (m_GeometryModel.EdgeX == null || m_GeometryModel.EdgeX.Direction == EMathDirection.Positive) ? 1 : -1;

            // Matrix takes M11, M12, M21, M22, OffsetX, OffsetY. The EdgeY sign sits in M11, which
            // scales X, and the EdgeX sign sits in M22, which scales Y. For example, only EdgeY
            // negative gives diag(-1, 1), a mirror across the y axis.
            var matrix = new Matrix(scaleY, 0, 0, scaleX, 0, 0);

            foreach (var pt in geo.Contour.Points)
            {
                // Each contour point goes through the TransformVector2D extension with this
                // matrix.
                matrix.TransformVector2D(pt);
            }
        }
    }
}
