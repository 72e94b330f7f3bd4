/*
 * Builds the plan outline of a slab over an intermediate support as one polygon, with the support
 * centred on x = 0 and slab on both sides. GetSlabLength measures how far the stud rails and the
 * left and right loads reach each way. It returns the total length and stores the left cut's x in
 * m_leftStartX. Each edge method calls GetSlabLength before it reads that field. CreateGeometry
 * joins the bottom, right, top and left edges in that order, and inner points of every edge are
 * shifted outwards by random integers, so the outline can vary between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using ASFrame.Extensions;
using SOLRITO.Contracts.HDBS;
using SellaVia.Math;
using SellaVia.Common;
using SOLRITO.Project;
using SellaVia.Measurement;

namespace SOLRITO.Geometry
{
    internal class SlabIntermediateSupportHDBSStrategy : HDBSSlabBaseStrategy
    {
        /// <summary>
        /// Service container queried on every GetSlabLength call for the view controller and the
        /// arrangement service.
        /// </summary>
        private IApplicationService m_container;
        /// <summary>
        /// Set by GetSlabLength as the x of the left cut. It is only valid after GetSlabLength
        /// has run.
        /// </summary>
        private double m_leftStartX = 0;

        public SlabIntermediateSupportHDBSStrategy(ISlabSupportGeometryModel geometryModel, IApplicationService container)
            : base(geometryModel)
        {
            m_container = container;
        }


        protected override ISlabPlanGeometry CreateGeometry()
        {

            SlabPlanGeometry geo = new SlabPlanGeometry();

            // A missing model yields null, not an empty contour.
            if (m_GeometryModel == null)
                return null;

            Polygon poly = new Polygon();

            // All four calls rerun GetSlabLength, so rails and loads are read four times per
            // outline. The right and left edges each drop their start point. The right edge stops
            // short of the top's first point, while the left edge ends on (m_leftStartX,
            // -SlabWidth/2), repeating the bottom edge's first point.
            var points = getEdgePointsBottom().Concat(getEdgePointsRight()).Concat(getEdgePointsTop()).Concat(getEdgePointsLeft()).ToList();

            poly.Points.AddRange(points.ToList());

            geo.Contour = poly;

            return geo;
        }

        protected List<Vector2D> getEdgePointsBottom()
        {
            double h_left = -m_GeometryModel.SlabWidth / 2f;
            double slabLength = GetSlabLength(m_GeometryModel);

            List<Vector2D> pts = new List<Vector2D>();
            // When the width is estimated by the application service, bottom and top are straight
            // two-point edges; the side edges stay jagged whatever the option.
            if (m_GeometryModel.SlabWidthOption == ESlabWidthOption.EstimatedByApplicationService)
            {
                pts.Add(new Vector2D(m_leftStartX, h_left));
                pts.Add(new Vector2D(slabLength + m_leftStartX, h_left));

                return pts;
            }

            // Whole slices along the total length; e.g. 2000 with a _slicesLength of 300 gives 6
            // slices of about 333. Below one slice this is 0, width becomes infinite in double
            // arithmetic and only the two end points remain.
            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;
            pts.Add(new Vector2D(m_leftStartX, h_left));
            // Inner points step right from the left cut and drop below y = -SlabWidth/2 by a
            // random integer in [_minHeight, _maxHeight); the end points stay on the line.
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X + width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = h_left - disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(slabLength + m_leftStartX, h_left));
            return pts;
        }

        protected List<Vector2D> getEdgePointsRight()
        {
            double slabw = m_GeometryModel.SlabWidth;
            double slabLength = GetSlabLength(m_GeometryModel);

            // The side edges are sliced across the slab width regardless of SlabWidthOption.
            int slicesHeight = (int)(slabw / _slicesLength);

            Random random = new Random();

            double height = slabw / slicesHeight;

            List<Vector2D> pts = new List<Vector2D>();

            // The right cut sits at m_leftStartX + total length. Example: left start -1150 and
            // total 2200 put it at x = 1050.
            double x_right = slabLength + m_leftStartX;
            pts.Add(new Vector2D(x_right, -m_GeometryModel.SlabWidth / 2d));
            for (int i = 1; i <= slicesHeight - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.Y = p1.Y + height;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.X = x_right + disY;
                pts.Add(p2);
            }
            // The start point equals the bottom edge's last point and is dropped; the top edge
            // supplies the upper corner.
            pts.RemoveAt(0);
            return pts;
        }
        protected List<Vector2D> getEdgePointsTop()
        {
            double yHeight = m_GeometryModel.SlabWidth / 2d;
            double slabLength = GetSlabLength(m_GeometryModel);

            List<Vector2D> pts = new List<Vector2D>();
            if (m_GeometryModel.SlabWidthOption == ESlabWidthOption.EstimatedByApplicationService)
            {
                pts.Add(new Vector2D(slabLength + m_leftStartX, yHeight));
                pts.Add(new Vector2D(m_leftStartX, yHeight));

                return pts;
            }


            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;
            pts.Add(new Vector2D(slabLength + m_leftStartX, yHeight));
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X - width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = yHeight + disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(m_leftStartX, yHeight));
            return pts;
        }

        protected List<Vector2D> getEdgePointsLeft()
        {
            double slabw = m_GeometryModel.SlabWidth;
            double slabLength = GetSlabLength(m_GeometryModel);

            int slicesHeight = (int)(slabw / _slicesLength);

            Random random = new Random();

            double height = slabw / slicesHeight;

            List<Vector2D> pts = new List<Vector2D>();

            // Walks downwards from the top-left corner, each inner point shifted left of the cut
            // by a random integer.
            double x_left = m_leftStartX;
            pts.Add(new Vector2D(x_left, m_GeometryModel.SlabWidth / 2d));
            for (int i = 1; i <= slicesHeight - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.Y = p1.Y - height;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.X = x_left - disY;
                pts.Add(p2);
            }
            // The start point duplicates the top edge's last point and is dropped; the added end
            // point meets the bottom edge's start.
            pts.RemoveAt(0);
            pts.Add(new Vector2D(x_left, -m_GeometryModel.SlabWidth / 2d));
            return pts;
        }

        protected override double GetSlabLength(ISlabSupportGeometryModel geometryModel)
        {

            IPositionHDBS vm = (m_container.GetService<IViewController>().Model as IPosition) as HDBPosition;
            double supportDepth = geometryModel.SupportDepth;
            double length1 = 0;
            double xMin = 0;
            double xMax = supportDepth / 2d;
            // xMax tracks the rightmost reach and xMinMax the leftmost. Without rails they stay at
            // the support's faces, so both sides fall back to m_dm_x_4 times SlabHeight.
            double xMinMax = -supportDepth / 2d;
            if (m_container.GetService<IArrangementService>() != null)
            {
                IRailList rails = m_container.GetService<IArrangementService>().StudRailList;
                if (rails != null && rails.Count > 0)
                {
                    // The first rail seeds both extremes from its own direction. A 0-degree rail
                    // reaches Length to the right, a 180-degree rail reaches Length to the left,
                    // and any other angle counts only by its insert point. The loop then starts at
                    // index 1 and ignores angles other than 0, 90 and 180.
                    xMax = rails[0].InsertPoint.X + (rails[0].Direction.Angle == 0 ? rails[0].Length : 0);
                    xMinMax = rails[0].InsertPoint.X - (rails[0].Direction.Angle == 180 ? rails[0].Length : 0);
                    for (int i = 1; i <= rails.Count - 1; i++)
                    {
                        if (rails[i].Direction.Angle == 90)
                        {
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X);
                            xMinMax = Math.Min(xMinMax, rails[i].InsertPoint.X);
                        }
                        else if (rails[i].Direction.Angle == 0)
                        {
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X + rails[i].Length);
                            xMinMax = Math.Min(xMinMax, rails[i].InsertPoint.X);
                        }
                        else if (rails[i].Direction.Angle == 180)
                        {
                            xMinMax = Math.Min(xMinMax, rails[i].InsertPoint.X - rails[i].Length);
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X);
                        }
                    }
                }

            }
            // Example: SupportDepth 300, rail 0 at X -200 pointing 180 degrees with Length 600,
            // and rail 1 at X 200 pointing 0 degrees with Length 500. These give xMinMax -800 and
            // xMax 700, so xMin 650 and length1 550. With SlabHeight 250, len1 is 900 and len2 is
            // 800.
            xMin = -supportDepth / 2d - xMinMax;
            length1 = xMax - supportDepth / 2d;
            var len2 = length1 > 0 ? length1 + geometryModel.SlabHeight : m_dm_x_4 * geometryModel.SlabHeight;
            var len1 = xMin > 0 ? xMin + geometryModel.SlabHeight : m_dm_x_4 * geometryModel.SlabHeight;


            // Left loads widen len1 and right loads widen len2, each to the load's distance A plus
            // SlabHeight when its value is positive. The & evaluates both operands.
            if (vm.Loads.Left.LoadOption.Equals(ELoadOption.LineLoad) & vm.Loads.Left.LineGdQd.Value(Lineload.kN_m) > 0)
            {
                len1 = Math.Max(len1, vm.Loads.Left.LineA.Value(Linear.mm) + geometryModel.SlabHeight);
            }
            if (vm.Loads.Left.LoadOption.Equals(ELoadOption.PointLoad) & vm.Loads.Left.PointGdQd.Value(Pointload.kN) > 0)
            {
                len1 = Math.Max(len1, vm.Loads.Left.PointA.Value(Linear.mm) + geometryModel.SlabHeight);
            }
            if (vm.Loads.Right.LoadOption.Equals(ELoadOption.LineLoad) & vm.Loads.Right.LineGdQd.Value(Lineload.kN_m) > 0)
            {
                len2 = Math.Max(len2, (vm.Loads.Right.LineA.Value(Linear.mm) + geometryModel.SlabHeight));
            }
            if (vm.Loads.Right.LoadOption.Equals(ELoadOption.PointLoad) & vm.Loads.Right.PointGdQd.Value(Pointload.kN) > 0)
            {
                len2 = Math.Max(len2, (vm.Loads.Right.PointA.Value(Linear.mm) + geometryModel.SlabHeight));
            }

            // The outline starts len1 left of the support's left face, so the support is centred on x = 0.
            m_leftStartX = -supportDepth / 2d - len1;

            // Left span, support and right span; the example gives 900 + 300 + 800 = 2000, with
            // the left cut at -1050 and the right cut at 950.
            var result = len1 + supportDepth + (len2);

            return result;
        }
    }
}
