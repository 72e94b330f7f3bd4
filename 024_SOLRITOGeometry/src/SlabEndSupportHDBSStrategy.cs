/*
 * Builds the plan outline of a slab at an end support as one polygon, in a frame where the
 * support's centre line is x = 0. CreateGeometry joins the bottom, right, top and left edge lists
 * in that order. Each edge gets the slab length from GetSlabLength. GetSlabLength combines how far
 * the stud rails reach, taken from the arrangement service, with the right-side loads of the view
 * controller's HDBPosition model. Inner points of the bottom, right and top edges are pushed
 * outwards by random integers, so the outline can differ from call to call, while the support side
 * adds no points.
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
    internal class SlabEndSupportHDBSStrategy : HDBSSlabBaseStrategy
    {
        /// <summary>
        /// Service container queried on every GetSlabLength call for the view controller and the
        /// arrangement service.
        /// </summary>
        private IApplicationService m_container;

        public SlabEndSupportHDBSStrategy(ISlabSupportGeometryModel geometryModel, IApplicationService container)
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

            // The outline runs bottom left to right, right edge upwards, then top right to left,
            // with no repeated corners. The right edge drops its start, which is the bottom's last
            // point, and stops before the top's first point. Each of the first three calls runs
            // GetSlabLength again.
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
            // two-point edges; the right edge stays jagged whatever the option.
            if (m_GeometryModel.SlabWidthOption == ESlabWidthOption.EstimatedByApplicationService)
            {
                pts.Add(new Vector2D(-m_GeometryModel.SupportDepth / 2d, h_left));
                pts.Add(new Vector2D(slabLength - m_GeometryModel.SupportDepth / 2d, h_left));

                return pts;
            }

            // Counts whole slices along the length; e.g. slabLength 1550 with a _slicesLength of
            // 300 gives 5 slices of width 310. A length shorter than one slice gives 0, width
            // becomes infinite in double arithmetic, the loop does not run and only the two end
            // points remain.
            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;
            pts.Add(new Vector2D(-m_GeometryModel.SupportDepth / 2d, h_left));
            // Points 1 to n-1 step right by width and drop below y = -SlabWidth/2 by a random
            // integer from _minHeight up to, but not including, _maxHeight. The end points stay on
            // the line so the corners meet the side edges.
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X + width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = h_left - disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(slabLength - m_GeometryModel.SupportDepth / 2d, h_left));
            return pts;
        }

        protected List<Vector2D> getEdgePointsRight()
        {
            double slabw = m_GeometryModel.SlabWidth;
            double slabLength = GetSlabLength(m_GeometryModel);

            // The right edge is sliced across the slab width in the same way, independent of
            // SlabWidthOption.
            int slicesHeight = (int)(slabw / _slicesLength);

            Random random = new Random();

            double height = slabw / slicesHeight;

            List<Vector2D> pts = new List<Vector2D>();

            double x_right = slabLength - m_GeometryModel.SupportDepth / 2d;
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
            // The start point equals the bottom edge's last point, so it is removed after serving
            // as the first step's base. No end point is added because the top edge begins at
            // (x_right, SlabWidth/2).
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
                pts.Add(new Vector2D(slabLength - m_GeometryModel.SupportDepth / 2d, yHeight));
                pts.Add(new Vector2D(-m_GeometryModel.SupportDepth / 2d, yHeight));

                return pts;
            }


            int slicesWidth = (int)(slabLength / _slicesLength);

            Random random = new Random();

            double width = slabLength / slicesWidth;
            pts.Add(new Vector2D(slabLength - m_GeometryModel.SupportDepth / 2d, yHeight));
            for (int i = 1; i <= slicesWidth - 1; i++)
            {
                Vector2D p1 = pts[i - 1];
                Vector2D p2 = new Vector2D();
                p2.X = p1.X - width;
                double disY = random.Next(_minHeight, _maxHeight);
                p2.Y = yHeight + disY;
                pts.Add(p2);
            }
            pts.Add(new Vector2D(-m_GeometryModel.SupportDepth / 2d, yHeight));
            return pts;
        }
        /// <summary>
        /// Adds no points: the contour's last point, the top edge's end at x = -SupportDepth/2,
        /// lies straight above the bottom edge's first point.
        /// </summary>
        protected List<Vector2D> getEdgePointsLeft()
        {
            List<Vector2D> pts = new List<Vector2D>();

            return pts;
        }
        protected override double GetSlabLength(ISlabSupportGeometryModel geometryModel)
        {

            // The view controller's model must be an HDBPosition; otherwise vm is null and the
            // vm.Loads reads below throw.
            IPositionHDBS vm = (m_container.GetService<IViewController>().Model as IPosition) as HDBPosition;
            double supportDepth = geometryModel.SupportDepth;
            double length1 = 0;
            // Without an arrangement service or rails, xMax stays at the support's right face,
            // length1 becomes 0 and the span falls back to m_dm_x_4 times SlabHeight.
            double xMax = supportDepth / 2d;
            if (m_container.GetService<IArrangementService>() != null)
            {
                IRailList rails = m_container.GetService<IArrangementService>().StudRailList;
                if (rails != null && rails.Count > 0)
                {
                    // The first rail counts by its insert point whatever its direction. All
                    // rails also count at 0, 90 or 180 degrees. A 0-degree rail reaches
                    // InsertPoint.X + Length.
                    xMax = rails[0].InsertPoint.X;
                    for (int i = 0; i <= rails.Count - 1; i++)
                    {
                        if (rails[i].Direction.Angle == 90)
                        {
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X);
                        }
                        else if (rails[i].Direction.Angle == 0)
                        {
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X + rails[i].Length);
                        }
                        else if (rails[i].Direction.Angle == 180)
                        {
                            xMax = Math.Max(xMax, rails[i].InsertPoint.X);
                        }
                    }
                }
            }
            // Example: SupportDepth 300, one 0-degree rail at X 200 with Length 500 gives xMax 700
            // and length1 550. With SlabHeight 250 this makes length2 800, and a right point load
            // with A 1000 raises it to 1250.
            length1 = xMax - supportDepth / 2d;

            double length2 = length1 > 0 ? length1 + geometryModel.SlabHeight : m_dm_x_4 * geometryModel.SlabHeight;


            // A positive right line or point load stretches the slab to the load's distance A plus
            // SlabHeight. The & evaluates both operands, so the load value is read even when the
            // option does not match.
            if (vm.Loads.Right.LoadOption.Equals(ELoadOption.LineLoad) & vm.Loads.Right.LineGdQd.Value(Lineload.kN_m) > 0)
            {
                length2 = Math.Max(length2, (vm.Loads.Right.LineA.Value(Linear.mm) + geometryModel.SlabHeight));
            }
            if (vm.Loads.Right.LoadOption.Equals(ELoadOption.PointLoad) & vm.Loads.Right.PointGdQd.Value(Pointload.kN) > 0)
            {
                length2 = Math.Max(length2, (vm.Loads.Right.PointA.Value(Linear.mm) + geometryModel.SlabHeight));
            }

            // The returned length includes the support, so the outline spans x = -SupportDepth/2
            // to length - SupportDepth/2; the example above returns 1550, ending at x = 1400.
            var len1 = supportDepth + (length2);

            return len1;
        }
    }
}
