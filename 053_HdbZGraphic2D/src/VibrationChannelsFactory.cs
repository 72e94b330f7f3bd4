/*
 * Builds orange filled polygons in a vp_PartPicture that mark vibration channels alongside each
 * ring's motion corridors. CreateVibrationChannels picks a layout from the position's unit case.
 * The default layout walks rings from 1 to the highest ring number, drawing a rectangular strip
 * for each straight corridor and a banded arc for each rotate corridor. For unit types 2 and 6 (e
 * angle) and type 3 (c angle), a non-zero column angle yields a slanted reference line, and a
 * straight corridor whose start or end lies on it gets that end cut parallel to the line. Corridor
 * coordinates are divided by vibrationChannelsWidth before drawing, while joint and intersection
 * tests use the undivided coordinates.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using HdbZ.Contracts;

namespace HdbZ.Graphic2D
{
    internal static class VibrationChannelsFactory
    {
        /// <summary>
        /// Serves as the divisor that scales corridor coordinates into picture coordinates, as the
        /// degrees per arc segment, and as the base width of slanted strips; straight strips and
        /// arc bands use a separate literal 10.
        /// </summary>
        private const double vibrationChannelsWidth = 10;

        public static vp_PartPicture CreateVibrationChannels(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            // UnitCase is stored as an int and cast to EUnitCase; Typ_2 and Typ_6 share one
            // layout, and any other value, including ones outside the enum, uses the default.
            switch ((EUnitCase)position.Common.UnitCase)
            {
                case EUnitCase.Typ_2:
                    return CreateVibrationChannels_Case2_Case6(position, viewport, arrangement, offset);
                case EUnitCase.Typ_3:
                    return CreateVibrationChannels_Case3(position, viewport, arrangement, offset);
                case EUnitCase.Typ_6:
                    return CreateVibrationChannels_Case2_Case6(position, viewport, arrangement, offset);
                default:
                    return CreateVibrationChannels_Default(position, viewport, arrangement, offset);
            }
        }

        public static vp_PartPicture CreateVibrationChannels_Default(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            vp_PartPicture picture = new vp_PartPicture(viewport);
            // Elements must not be empty, since Max throws on an empty sequence; the loop below
            // assumes ring numbers start at 1.
            int maxRingNumber = arrangement.Elements.Max(n => n.RingNumber);

            for (int ringNumber = 1; ringNumber <= maxRingNumber; ringNumber++)
            {
                // Only the first element with a given ring number is drawn, and ring numbers with
                // no element are skipped.
                var elment = arrangement.Elements.Where(n => n.RingNumber == ringNumber).FirstOrDefault();
                if (elment != null)
                {
                    var corridors = elment.MotionCorridors;
                    if (corridors?.CorridorList != null && corridors.CorridorList?.Count > 0)
                    {
                        // A ring with any rotate corridor is split into lines and arcs; otherwise
                        // every corridor is drawn as a straight strip.
                        if (corridors.CorridorList.Any(n => n is IRotateCorridor))
                        {
                            CreateVibrationChannels_DefaultLinesAndArcs(corridors, offset, picture);
                        }
                        else
                        {
                            CreateVibrationChannels_Lines(corridors.CorridorList, offset, picture);
                        }
                    }
                }
            }
            return picture;
        }

        private static void CreateVibrationChannels_Lines(List<ICorridor> corridors, double offset, vp_PartPicture picture)
        {
            foreach (var corridor in corridors)
            {
                // The whole list is passed so each strip can test which of its ends meet another
                // straight corridor; each corridor is treated as an ITranslateCorridor.
                CreateVibrationChannel_DefaultLine(corridors, corridor as ITranslateCorridor, offset, picture);
            }
        }

        private static void CreateVibrationChannels_DefaultLinesAndArcs(IMotionCorridors<IHDBZPosition> corridorsPerRing, double offset, vp_PartPicture picture)
        {
            // Only non-rotate corridors are passed, so joint detection for the straight strips
            // ignores arcs.
            CreateVibrationChannels_Lines(corridorsPerRing.CorridorList.Where(n => (n as IRotateCorridor) == null).ToList(), offset, picture);
            foreach (var corridor in corridorsPerRing.CorridorList.Where(n => n is IRotateCorridor))
            {
                CreateVibrationChannel_Arc(corridor as IRotateCorridor, offset, picture);
            }
        }

        /// <summary>
        /// Draws a band along the arc: the outer edge starts at the scaled start point and is
        /// rotated forward in equal steps, then the inner edge starts at the scaled end point
        /// pulled 10 toward the midpoint and is rotated back, closing the outline.
        /// </summary>
        private static void CreateVibrationChannel_Arc(IRotateCorridor currentCorridor, double offset, vp_PartPicture picture)
        {
            var toMidVec = currentCorridor.StartVec - currentCorridor.Midpoint;
            toMidVec.Normalize();
            toMidVec *= offset;
            // Outer start corner: the scaled start point moved away from the midpoint by offset.
            Vector2D p1 = currentCorridor.StartVec / vibrationChannelsWidth + toMidVec; //起点
            double startAngle = currentCorridor.StartAngle;
            double endAngle = currentCorridor.EndAngle;
            // When the arc crosses zero, the end angle moves up a full turn so the span stays
            // positive; start 350 and end 10 become a 20-degree span.
            if (startAngle > endAngle)
            {
                endAngle += 360;
            }
            // One segment per 10 degrees, never fewer than 2; a 90-degree span gives 9 segments of
            // 10 degrees.
            int aliquots = Math.Max(2, SellaVia.Math.MathPlus.RoundUp<int>((endAngle - startAngle) / vibrationChannelsWidth)); //除数
            double aliquotsAngle = (endAngle - startAngle) / aliquots;
            Vector2D rotateCenter = new Vector2D(currentCorridor.Midpoint);
            // The rotation centre is scaled like the points, so rotation happens in picture
            // coordinates.
            rotateCenter /= vibrationChannelsWidth;
            vp_Polygon polygon = new vp_Polygon();
            picture.Add(polygon);
            polygon.FillColor = polygon.LineColor = Color.Orange;
            // Each edge holds its first point plus one point per segment, so 9 segments need 20
            // points.
            polygon.CreatePoints((aliquots + 1) * 2);
            polygon.SetPoint(0, p1.X, p1.Y);
            for (int i = 1; i <= aliquots; i++)
            {
                var newPoint = new Vector2D(p1);
                newPoint.RotateAt(i * aliquotsAngle, rotateCenter);
                polygon.SetPoint(i, newPoint.X, newPoint.Y);
            }
            int index = aliquots + 1;
            var toMidVec2 = currentCorridor.EndVec - currentCorridor.Midpoint;
            toMidVec2.Normalize();
            // Points from the end toward the midpoint with length 10, giving the band its width on
            // the inner side.
            toMidVec2 *= -10.0;
            toMidVec = currentCorridor.EndVec - currentCorridor.Midpoint;
            toMidVec.Normalize();
            toMidVec *= offset;
            p1 = currentCorridor.EndVec / vibrationChannelsWidth + toMidVec + toMidVec2;
            polygon.SetPoint(index, p1.X, p1.Y);
            for (int i = 1; i <= aliquots; i++)
            {
                index++;
                Vector2D newPoint = new Vector2D(p1);
                // Negative multiples walk the inner edge back from the end toward the start, so
                // the points trace the outline in order.
                newPoint.RotateAt(-i * aliquotsAngle, rotateCenter);
                polygon.SetPoint(index, newPoint.X, newPoint.Y);
            }
        }

        /// <summary>
        /// Draws a rectangle of width 10 beside a straight corridor, shifted sideways by offset and
        /// lengthened by offset at each end that meets another straight corridor.
        /// </summary>
        private static void CreateVibrationChannel_DefaultLine(List<ICorridor> corridors, ITranslateCorridor currentCorridor, double offset, vp_PartPicture picture)
        {
            var marginVector1 = (currentCorridor.EndVec - currentCorridor.StartVec).Normal;
            // A negative multiple of the normal puts the 10-unit width on the side opposite the
            // offset shift when offset is positive.
            marginVector1 *= -10.0;
            var marginVector2 = (currentCorridor.EndVec - currentCorridor.StartVec).Normal;
            marginVector2 *= offset;
            Vector2D p1 = currentCorridor.StartVec / vibrationChannelsWidth + marginVector2; //起点
            Vector2D p3 = currentCorridor.EndVec / vibrationChannelsWidth + marginVector2; //终点
            // An end within 0.01 of either end of another straight corridor counts as a joint; the
            // start corner then moves back past the start by offset, so neighbouring strips
            // overlap at the corner.
            if (corridors.Where(n => n is ITranslateCorridor).Any(n => n != currentCorridor && (VectorGeo.Distance(currentCorridor.StartVec, n.StartVec) < 0.01 || VectorGeo.Distance(currentCorridor.StartVec, n.EndVec) < 0.01)))
            {
                var newMarginVector1 = currentCorridor.StartVec - currentCorridor.EndVec;
                newMarginVector1.Normalize();
                newMarginVector1 *= offset;
                p1 += newMarginVector1;
            }
            if (corridors.Where(n => n is ITranslateCorridor).Any(n => n != currentCorridor && (VectorGeo.Distance(currentCorridor.EndVec, n.StartVec) < 0.01 || VectorGeo.Distance(currentCorridor.EndVec, n.EndVec) < 0.01)))
            {
                var newMarginVector1 = currentCorridor.EndVec - currentCorridor.StartVec;
                newMarginVector1.Normalize();
                newMarginVector1 *= offset;
                p3 += newMarginVector1;
            }
            var p2 = p3 + marginVector1; //第三点
            var p4 = p1 + marginVector1; //第四点
            var polygon = new vp_Polygon();
            picture.Add(polygon);
            polygon.CreatePoints(4);
            // Corners are set as start, end, end plus width, start plus width, so the outline runs
            // around the rectangle without crossing.
            polygon.SetPoint(0, p1.X, p1.Y);
            polygon.SetPoint(1, p3.X, p3.Y);
            polygon.SetPoint(2, p2.X, p2.Y);
            polygon.SetPoint(3, p4.X, p4.Y);
            polygon.FillColor = polygon.LineColor = Color.Orange;
        }

        /// <summary>
        /// Like the default strip, but the end chosen by isStartVec lies on the slanted reference
        /// line and is cut parallel to marginVector instead of square to the corridor.
        /// </summary>
        private static void CreateVibrationChannel_SlantingLine(bool isStartVec, Vector2D marginVector, List<ICorridor> corridors, ITranslateCorridor currentCorridor, double offset, vp_PartPicture picture)
        {
            var marginVector1 = (currentCorridor.EndVec - currentCorridor.StartVec).Normal;
            marginVector1 *= -10.0;
            var marginVector2 = (currentCorridor.EndVec - currentCorridor.StartVec).Normal;
            marginVector2 *= offset;
            // 倾角
            double angle = marginVector.Angle % 90 > 45 ? 90 - marginVector.Angle % 90 : marginVector.Angle % 90;
            // The angle is folded into 0 to 45 degrees, so 60 becomes 30, then converted to
            // radians for the cosine.
            angle = angle * Math.PI / 180;
            Vector2D newMarginVector1 = new Vector2D(marginVector);
            newMarginVector1.Normalize();
            // Scaling by 1/cos lengthens the slanted side; at a folded angle of 30 degrees it is
            // 10/0.866, about 11.55.
            newMarginVector1 *= vibrationChannelsWidth / Math.Cos(angle);
            Vector2D newMarginVector2 = new Vector2D(marginVector);
            newMarginVector2.Normalize();
            newMarginVector2 *= (-offset / Math.Cos(angle));
            // If the slanted vector lands on the other side of the corridor from the square width
            // vector, both slanted vectors are reversed so the cut edge and the width stay on the
            // same side.
            if (VectorGeo.IsPointOnRightSide(currentCorridor.StartVec, currentCorridor.EndVec, currentCorridor.StartVec + marginVector1) != VectorGeo.IsPointOnRightSide(currentCorridor.StartVec, currentCorridor.EndVec, currentCorridor.StartVec + newMarginVector1))
            {
                newMarginVector1 *= -1;
                newMarginVector2 *= -1;
            }
            Vector2D point = currentCorridor.StartVec / vibrationChannelsWidth;
            Vector2D point2 = currentCorridor.EndVec / vibrationChannelsWidth;
            // The end on the reference line takes the slanted offset; the other end keeps the
            // normal offset.
            if (isStartVec)
            {
                point += newMarginVector2;
                point2 += marginVector2;
            }
            else
            {
                point += marginVector2;
                point2 += newMarginVector2;
            }
            // Joint extension works as in CreateVibrationChannel_DefaultLine, tested on undivided
            // coordinates.
            if (corridors.Where(n => n is ITranslateCorridor).Any(n => n != currentCorridor && (VectorGeo.Distance(currentCorridor.StartVec, n.StartVec) < 0.01 || VectorGeo.Distance(currentCorridor.StartVec, n.EndVec) < 0.01)))
            {
                var marginVector4 = currentCorridor.StartVec - currentCorridor.EndVec;
                marginVector4.Normalize();
                marginVector4 *= offset;
                point += marginVector4;
            }
            if (corridors.Where(n => n is ITranslateCorridor).Any(n => n != currentCorridor && (VectorGeo.Distance(currentCorridor.EndVec, n.StartVec) < 0.01 || VectorGeo.Distance(currentCorridor.EndVec, n.EndVec) < 0.01)))
            {
                var marginVector4 = currentCorridor.EndVec - currentCorridor.StartVec;
                marginVector4.Normalize();
                marginVector4 *= offset;
                point2 += marginVector4;
            }
            Vector2D point3 = new Vector2D(point2);
            Vector2D point4 = new Vector2D(point);
            // The far corners use the slanted width vector on the cut end and the square one on
            // the other end.
            if (isStartVec)
            {
                point3 += marginVector1;
                point4 += newMarginVector1;
            }
            else
            {
                point3 += newMarginVector1;
                point4 += marginVector1;
            }
            vp_Polygon polygon = new vp_Polygon();
            picture.Add(polygon);
            polygon.CreatePoints(4);
            polygon.SetPoint(0, point.X, point.Y);
            polygon.SetPoint(1, point2.X, point2.Y);
            polygon.SetPoint(2, point3.X, point3.Y);
            polygon.SetPoint(3, point4.X, point4.Y);
            polygon.FillColor = polygon.LineColor = Color.Orange;
        }

        /// <summary>
        /// Builds a slanted reference line from the column's e distance and e angle; an angle
        /// within 0.001 degrees of zero falls back to the default layout.
        /// </summary>
        public static vp_PartPicture CreateVibrationChannels_Case2_Case6(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            //V型偏离
            if (Math.Abs(position.Geometry.Column.get_e_Angle(Degree.DEG)) < 0.001)
            {
                return CreateVibrationChannels_Default(position, viewport, arrangement, offset);
            }
            vp_PartPicture picture = new vp_PartPicture(viewport);
            int maxRingNumber = arrangement.Elements.Max(n => n.RingNumber);
            double columnDistanceValue = position.Geometry.Column.get_e(Linear.mm);
            // Offset of the reference line: Typ_2 uses the column's indexed mm value and other
            // cases its a value, halved, plus the size of e; with 200 and e = -30 this gives 130.
            double middleValue = (position.Common.UnitCase == (int)EUnitCase.Typ_2 ? position.Geometry.Column[Linear.mm] : position.Geometry.Column.get_a(Linear.mm)) / 2.0 + Math.Abs(columnDistanceValue);
            if (position.Geometry.Column.IsEdgeDown)
            {
                // IsEdgeDown moves the line to negative y.
                middleValue *= -1.0;
            }
            Vector2D middleVec = new Vector2D(0.0, middleValue);
            // A second point 100 units along x, rotated by the e angle about the first, fixes the
            // line's direction.
            var secondGlobalCoordinate21 = new Vector2D(100.0, middleValue);
            secondGlobalCoordinate21.RotateAt(position.Geometry.Column.get_e_Angle(Degree.DEG), middleVec);
            return CreateVibrationChannels_SlantingLinesAndArcs(middleVec, secondGlobalCoordinate21, viewport, arrangement, offset);
        }

        /// <summary>
        /// For each ring, arcs are drawn as bands and each non-empty straight corridor is
        /// intersected with the reference line; the end within 0.001 of the intersection gets the
        /// slanted cut, otherwise a default strip is drawn.
        /// </summary>
        private static vp_PartPicture CreateVibrationChannels_SlantingLinesAndArcs(Vector2D g21, Vector2D g22, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            vp_PartPicture picture = new vp_PartPicture(viewport);
            int maxRingNumber = arrangement.Elements.Max(n => n.RingNumber);
            // Direction of the reference line, used to cut the slanted ends.
            Vector2D marginVector = g22 - g21;
            for (int ringNumber = 1; ringNumber <= maxRingNumber; ringNumber++)
            {
                var elment = arrangement.Elements.Where(n => n.RingNumber == ringNumber).FirstOrDefault();
                if (elment != null)
                {
                    var corridors = elment.MotionCorridors;
                    if (corridors?.CorridorList != null && corridors.CorridorList?.Count > 0)
                    {
                        foreach (var corridor in corridors.CorridorList)
                        {
                            if (corridor is IRotateCorridor)
                            {
                                CreateVibrationChannel_Arc(corridor as IRotateCorridor, offset, picture);
                            }
                            else
                            {
                                var line = corridor as ITranslateCorridor;
                                // Zero-length lines are skipped, since they have no direction to
                                // intersect or offset along.
                                if ((line.EndVec - line.StartVec).Length != 0.0)
                                {
                                    var intersection = VectorGeo.IntersectionLineLine(g21, g22, line.StartVec, line.EndVec);
                                    // When no intersection is returned, no strip is drawn for the
                                    // line.
                                    if (intersection != null)
                                    {
                                        // The start end takes priority when both ends are within
                                        // 0.001 of the intersection.
                                        if (VectorGeo.Distance(line.StartVec, intersection) < 0.001)
                                        {
                                            CreateVibrationChannel_SlantingLine(true, marginVector, corridors.CorridorList, line, offset, picture);
                                        }
                                        else if (VectorGeo.Distance(line.EndVec, intersection) < 0.001)
                                        {
                                            CreateVibrationChannel_SlantingLine(false, marginVector, corridors.CorridorList, line, offset, picture);
                                        }
                                        else
                                        {
                                            CreateVibrationChannel_DefaultLine(corridors.CorridorList, line, offset, picture);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return picture;
        }

        /// <summary>
        /// Mirrors the e-angle layout on the other axis, using the column's c distance and c angle
        /// with a vertical reference line.
        /// </summary>
        public static vp_PartPicture CreateVibrationChannels_Case3(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            //V型偏离
            if (Math.Abs(position.Geometry.Column.get_c_Angle(Degree.DEG)) < 0.001)
            {
                return CreateVibrationChannels_Default(position, viewport, arrangement, offset);
            }
            double columnDistanceValue = position.Geometry.Column.get_c(Linear.mm);
            // With a = 200 and c = 40, the line sits at x = 140, or at x = -140 when IsEdgeLeft is
            // set.
            double middleValue = position.Geometry.Column.get_a(Linear.mm) / 2.0 + Math.Abs(columnDistanceValue);
            if (position.Geometry.Column.IsEdgeLeft)
            {
                middleValue *= -1.0;
            }
            Vector2D middleVec = new Vector2D(middleValue, 0.0);
            // The second point is 100 units along y before it is rotated by the c angle about the
            // first.
            var secondGlobalCoordinate31 = new Vector2D(middleValue, 100.0);
            secondGlobalCoordinate31.RotateAt(position.Geometry.Column.get_c_Angle(Degree.DEG), middleVec);
            return CreateVibrationChannels_SlantingLinesAndArcs(middleVec, secondGlobalCoordinate31, viewport, arrangement, offset);
        }

        public static vp_PartPicture CreateVibrationChannels_Case6(HDBPosition position, vp_Viewport viewport, IHDBZArrangement arrangement, double offset)
        {
            //V型偏离
            if (Math.Abs(position.Geometry.Column.get_e_Angle(Degree.DEG)) < 0.001)
            {
                return CreateVibrationChannels_Default(position, viewport, arrangement, offset);
            }
            vp_PartPicture picture = new vp_PartPicture(viewport);
            int maxRingNumber = arrangement.Elements.Max(n => n.RingNumber);
            return picture;
        }
    }
}
