/*
 * Draws plan dimension lines for an HDBZ arrangement into a viewport. Positions are grouped by
 * ring number, and a ring's outermost row or column of insert points on a side gets a chain of
 * dimension lines whenever one of the ring's translate corridors runs along that side. Setting
 * Arrangement redraws through Refresh() and then raises a property-changed notification. The
 * detail path, reached through Refresh with "Detail", works on ring 1 only: it merges in break
 * points and the column's edges, snaps points outside the column onto the ring's outer lines, and
 * records the padded extent of the drawn lines in DetailBounds. Each redraw path starts with
 * Clear(), and every point is divided by 10 before it reaches the viewport.
 */
using ASFrame.Bindings;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SellaVia.Math;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using HdbZ.Contracts;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;

namespace HdbZ.Graphic2D
{
    /// <summary>
    /// Dimension lines are added to this picture through Add(), and each refresh path calls Clear()
    /// before adding new ones.
    /// </summary>
    public class PlanDimensionLines : AbstractBindingPartPicture
    {
        /// <summary>
        /// Source of positions, corridors and break points. Refresh() does nothing while it is
        /// null, but Refresh(string, Column) reads it without a check.
        /// </summary>
        private IHDBZArrangement m_arrangement;

        /// <summary>
        /// Only passes the viewport to the base class; the line builders read it back through
        /// Viewport to construct each vp_Dimensional_Line.
        /// </summary>
        public PlanDimensionLines(vp_Viewport viewport) : base(viewport)
        {

        }

        public IHDBZArrangement Arrangement
        {
            get { return m_arrangement; }
            // Redraws before notifying, so listeners already see the new lines when the event
            // fires; assigning the same reference does neither. Assigning null leaves the previous
            // lines in place, because Refresh() skips a null arrangement and so never reaches
            // Clear().
            set
            {
                if (m_arrangement != value)
                {
                    m_arrangement = value;
                    Refresh();
                    firePropertyChangedEvent(m_arrangementArgs);
                }
            }
        }

        /// <summary>
        /// Padded box around the lines drawn by the most recent detail refresh; only RefreshDetail
        /// sets it, so a plain refresh leaves it unchanged.
        /// </summary>
        public RectangleF DetailBounds { get; private set; }

        public void Refresh()
        {
            if (m_arrangement != null)
            {
                Refresh(m_arrangement.Elements);
            }
        }

        /// <summary>
        /// Any specification other than exactly "Detail" (case-sensitive) falls back to the full
        /// plan. The detail path is given only ring 1 elements and ring 1 break points. Arrangement
        /// must be set and specification must be non-null, since both are dereferenced directly.
        /// </summary>
        public void Refresh(string specification, Column column)
        {
            if (specification.Equals("Detail"))
            {
                RefreshDetail(m_arrangement.Elements.Where(_ => _.RingNumber == 1), m_arrangement.BreakPoints.Where(_ => _.RingNumber == 1), column);
            }
            else
            {
                Refresh(m_arrangement.Elements);
            }
        }

        /// <summary>
        /// Each ring group is handled independently, with its own outer lines and its own four-side
        /// corridor check.
        /// </summary>
        private void Refresh(System.Collections.Generic.IEnumerable<IHDBZPosition> positions)
        {
            Clear();


            // Группировка позиций по кольцам
            var ringGroups = positions
                .ToLookup(p => p.RingNumber)
                .ToDictionary(l => l.Key, l => l);

            var comparer = new DelegateEqualityComparer<double>(
                    (v1, v2) => v1.EqualsEx(v2, 0.0001));

            // Группировка колонок по кольцам
            foreach (var ringGroup in ringGroups)
            {
                // The corridor list is taken from the ring's first position (Distinct then First),
                // so every position in a ring is treated as sharing that corridor set. First
                // cannot fail, because each ring group holds at least one position.
                var ring = ringGroup.Key;

                // Типы коридоров в кольце
                var ringCorridorTypes = positions
                    .Where(n => n.RingNumber == ring)
                    .Select(n => n.MotionCorridors)
                    .Select(m => m.CorridorList)
                    .Distinct()
                    .First();

                // Колонки в кольце
                var columnIndexes = ringGroup.Value.ToLookup(v => v.InsertPoint.X);
                var columnIndexesY = ringGroup.Value.ToLookup(v => v.InsertPoint.Y);

                // The extremes of the ring's insert-point coordinates define its four outer lines;
                // for example, positions at X = -3000, 0 and 3000 give Min -3000 and Max 3000.
                var minMaxX = new { Min = columnIndexes.Min(l => l.Key), Max = columnIndexes.Max(l => l.Key) };
                var minMaxY = new { Min = columnIndexesY.Min(l => l.Key), Max = columnIndexesY.Max(l => l.Key) };

                // A side is dimensioned only if some translate corridor has both ends on that
                // outer line within 0.0001, meaning it runs along that side; OfType drops
                // corridors of other kinds.
                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.Y.EqualsEx(minMaxY.Max, 0.0001) && n.EndVec.Y.EqualsEx(minMaxY.Max, 0.0001)).Any())
                {
                    // The top row runs from largest to smallest X. Together with bottom by
                    // ascending X, left by descending Y and right by ascending Y, the four chains
                    // go round the ring in one rotational direction.
                    var topPositions = ringGroup.Value.Where(v => v.InsertPoint.Y.EqualsEx(minMaxY.Max, 0.0001))
                        .OrderByDescending(v => v.InsertPoint.X)
                        .Select(v => v.InsertPoint)
                        .ToList();
                    // Each adjacent pair of points becomes one line, so a top row of 4 positions
                    // gives 3 lines and a single position gives none.
                    createDimensionLines(topPositions);
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.Y.EqualsEx(minMaxY.Min, 0.0001) && n.EndVec.Y.EqualsEx(minMaxY.Min, 0.0001)).Any())
                {
                    var topPositions = ringGroup.Value.Where(v => v.InsertPoint.Y.EqualsEx(minMaxY.Min, 0.0001))
                        .OrderBy(v => v.InsertPoint.X)
                        .Select(v => v.InsertPoint)
                        .ToList();
                    createDimensionLines(topPositions);
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.X.EqualsEx(minMaxX.Min, 0.0001) && n.EndVec.X.EqualsEx(minMaxX.Min, 0.0001)).Any())
                {
                    var leftPositions = ringGroup.Value.Where(v => v.InsertPoint.X.EqualsEx(minMaxX.Min, 0.0001))
                        .OrderByDescending(v => v.InsertPoint.Y)
                        .Select(v => v.InsertPoint)
                        .ToList();
                    createDimensionLines(leftPositions);
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.X.EqualsEx(minMaxX.Max, 0.0001) && n.EndVec.X.EqualsEx(minMaxX.Max, 0.0001)).Any())
                {
                    var rightPositions = ringGroup.Value
                        .Where(v => v.InsertPoint.X.EqualsEx(minMaxX.Max, 0.0001))
                        .OrderBy(v => v.InsertPoint.Y)
                        .Select(v => v.InsertPoint)
                        .ToList();

                    createDimensionLines(rightPositions);
                }
            }
        }

        /// <summary>
        /// Unlike the plain refresh, all four chains of a ring come from one shared point list.
        /// That list holds the ring positions, the break points chosen by side and column flags,
        /// and the column's half-extent points. Each side then keeps the points lying beyond the
        /// column and projects them onto the ring's outer line.
        /// </summary>
        private void RefreshDetail(IEnumerable<IHDBZPosition> positions, IEnumerable<ISimpleHDBZPosition> breakPoints, Column column)
        {
            Clear();


            // Группировка позиций по кольцам
            var ringGroups = positions
                .ToLookup(p => p.RingNumber)
                .ToDictionary(l => l.Key, l => l);

            var comparer = new DelegateEqualityComparer<double>(
                    (v1, v2) => v1.EqualsEx(v2, 0.0001));

            // Группировка колонок по кольцам
            foreach (var ringGroup in ringGroups)
            {
                var ring = ringGroup.Key;

                // Типы коридоров в кольце
                var ringCorridorTypes = positions
                    .Where(n => n.RingNumber == ring)
                    .Select(n => n.MotionCorridors)
                    .Select(m => m.CorridorList)
                    .Distinct()
                    .First();

                // Колонки в кольце
                var columnIndexes = ringGroup.Value.ToLookup(v => v.InsertPoint.X);
                var columnIndexesY = ringGroup.Value.ToLookup(v => v.InsertPoint.Y);

                var minMaxX = new { Min = columnIndexes.Min(l => l.Key), Max = columnIndexes.Max(l => l.Key) };
                var minMaxY = new { Min = columnIndexesY.Min(l => l.Key), Max = columnIndexesY.Max(l => l.Key) };

                // Starts with every position of the ring, not only the outer ones; points inside
                // the column's extent are dropped later by the side filters.
                var insertPoints = ringGroup.Value.Select(v => v.InsertPoint).ToList();


                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.Y.EqualsEx(minMaxY.Max, 0.0001) && n.EndVec.Y.EqualsEx(minMaxY.Max, 0.0001)).Any())
                {
                    // Break points are split by sign: Y >= 0 go to the top, Y < 0 to the bottom, X
                    // < 0 to the left and X >= 0 to the right. They are added only when the
                    // matching column edge flag is set, left/right for the horizontal sides and
                    // up/down for the vertical ones.
                    if (column.IsEdgeLeft)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.Y >= 0)
                            .OrderBy(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    if (column.IsEdgeRight)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.Y >= 0)
                            .OrderByDescending(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    // Adds the column's two edges on the top line at ±get_a/2 in X; for example,
                    // get_a = 600 mm gives (-300, maxY) and (300, maxY).
                    insertPoints.Add(new Vector2D(-column.get_a(Linear.mm) / 2, minMaxY.Max));
                    insertPoints.Add(new Vector2D(column.get_a(Linear.mm) / 2, minMaxY.Max));
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.Y.EqualsEx(minMaxY.Min, 0.0001) && n.EndVec.Y.EqualsEx(minMaxY.Min, 0.0001)).Any())
                {
                    if (column.IsEdgeLeft)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.Y < 0)
                            .OrderBy(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    if (column.IsEdgeRight)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.Y < 0)
                            .OrderByDescending(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    insertPoints.Add(new Vector2D(-column.get_a(Linear.mm) / 2, minMaxY.Min));
                    insertPoints.Add(new Vector2D(column.get_a(Linear.mm) / 2, minMaxY.Min));
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.X.EqualsEx(minMaxX.Min, 0.0001) && n.EndVec.X.EqualsEx(minMaxX.Min, 0.0001)).Any())
                {
                    if (column.IsEdgeUp)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.X < 0)
                            .OrderByDescending(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    if (column.IsEdgeDown)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.X < 0)
                            .OrderBy(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    // Left and right sides use column[Linear.mm] for the Y extent, while top and
                    // bottom use get_a for X.
                    insertPoints.Add(new Vector2D(minMaxX.Min, -column[Linear.mm] / 2));
                    insertPoints.Add(new Vector2D(minMaxX.Min, column[Linear.mm] / 2));
                }

                if (ringCorridorTypes.OfType<ITranslateCorridor>().Where(n => n.StartVec.X.EqualsEx(minMaxX.Max, 0.0001) && n.EndVec.X.EqualsEx(minMaxX.Max, 0.0001)).Any())
                {
                    if (column.IsEdgeUp)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.X >= 0)
                            .OrderByDescending(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    if (column.IsEdgeDown)
                    {
                        insertPoints.AddRange(
                            breakPoints
                            .Where(v => v.InsertPoint.X >= 0)
                            .OrderBy(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList());
                    }

                    insertPoints.Add(new Vector2D(minMaxX.Max, -column[Linear.mm] / 2));
                    insertPoints.Add(new Vector2D(minMaxX.Max, column[Linear.mm] / 2));
                }

                insertPoints.Sort(new Vector2DComparer());

                var lines = new List<vp_Dimensional_Line>();
                var vp = Viewport;

                //верхняя сторона блока

                var yTop = column[Linear.mm] / 2;
                // Only points strictly above half the column height join the top chain. New
                // Vector2D instances are built so the snapping below works on these copies and not
                // on the entries of insertPoints, which the other three sides still read.
                var topInsertPoints = insertPoints.Where(p => p.Y > yTop).Select(p => new Vector2D(p.X, p.Y)).ToList();
                // Points between the column and the top line are moved up onto it. With maxY 1500
                // and a column height of 400 (yTop 200), a break point at (300, 800) becomes (300,
                // 1500), while one at (300, 150) is left out entirely.
                topInsertPoints.Where(p => p.Y < minMaxY.Max).ToList().ForEach(p => p.Y = minMaxY.Max);


                topInsertPoints = topInsertPoints.OrderByDescending(n => n.X).ToList();

                CreateDimensionalLines(topInsertPoints, ref vp, ref lines);


                //правая сторона блока

                var xRight = column.get_a(Linear.mm) / 2;
                // A column edge point such as (300, maxY) with get_a 600 has X equal to xRight
                // rather than greater, so it stays on the top or bottom chain only. A ring
                // position at a corner passes two side filters and so ends up in two chains.
                var rightInsertPoints = insertPoints.Where(p => p.X > xRight).Select(p => new Vector2D(p.X, p.Y)).ToList();
                rightInsertPoints.Where(p => p.X < minMaxX.Max).ToList().ForEach(p => p.X = minMaxX.Max);

                rightInsertPoints = rightInsertPoints.OrderBy(n => n.Y).ToList();

                CreateDimensionalLines(rightInsertPoints, ref vp, ref lines);


                //нижняя сторона блока
                var yBottom = -column[Linear.mm] / 2;
                var lowerInsertPoints = insertPoints.Where(p => p.Y < yBottom).Select(p => new Vector2D(p.X, p.Y)).ToList();
                lowerInsertPoints.Where(p => p.Y > minMaxY.Min).ToList().ForEach(p => p.Y = minMaxY.Min);

                lowerInsertPoints = lowerInsertPoints.OrderBy(n => n.X).ToList();

                CreateDimensionalLines(lowerInsertPoints, ref vp, ref lines);



                //левая сторона блока
                var xLeft = -column.get_a(Linear.mm) / 2;
                var leftInsertPoints = insertPoints.Where(p => p.X < xLeft).Select(p => new Vector2D(p.X, p.Y)).ToList();
                leftInsertPoints.Where(p => p.X > minMaxX.Min).ToList().ForEach(p => p.X = minMaxX.Min);

                leftInsertPoints = leftInsertPoints.OrderByDescending(n => n.Y).ToList();

                CreateDimensionalLines(leftInsertPoints, ref vp, ref lines);

                // Extent of all lines of this ring, read from each line's Bounds after Reset():
                // Left and Top feed the minimum, Right and Bottom the maximum. Because first and
                // last start from new Vector2D() rather than from the first line's bounds, the box
                // always also contains that starting point.
                var first = new Vector2D();
                var last = new Vector2D();
                foreach (var line in lines)
                {
                    line.Reset();
                    last.X = Math.Max(last.X, line.Bounds.Right);
                    first.X = Math.Min(first.X, line.Bounds.Left);
                    last.Y = Math.Max(last.Y, line.Bounds.Bottom);
                    first.Y = Math.Min(first.Y, line.Bounds.Top);
                }

                var indent = 5d;
                // Pads 5 units on every side. Lines spanning X -120..80 and Y -60..40 give X -125,
                // Y -65, width 210 and height 110. The box is computed per ring, so with several
                // ring groups the last one processed wins; with no positions the loop never runs
                // and DetailBounds keeps its old value.
                DetailBounds = new RectangleF((float)(first.X - indent), (float)(first.Y - indent), (float)(last.X - first.X + 2 * indent), (float)(last.Y - first.Y + 2 * indent));
            }
        }

        /// <summary>
        /// Chains points the same way as createDimensionLines, but also appends each created line
        /// to elemntDimensionalLines so that RefreshDetail can measure their bounds.
        /// </summary>
        private void CreateDimensionalLines(List<Vector2D> insertPoints, ref vp_Viewport vp, ref List<vp_Dimensional_Line> elemntDimensionalLines)
        {
            for (int k = 0; k < insertPoints.Count - 1; k++)
            {
                // Inside this loop k + 1 never reaches Count, so the modulo never wraps and no
                // closing segment from the last point back to the first is drawn.
                int k2 = (k + 1) % insertPoints.Count;

                // Coordinates are divided by 10 before drawing; for example, (3000, -1500) is
                // drawn at (300, -150).
                var InsertPoint1 = insertPoints[k] / 10.0;
                var InsertPoint2 = insertPoints[k2] / 10.0;

                var item = new vp_Dimensional_Line(ref vp);
                Add(item);

                elemntDimensionalLines.Add(item);

                item.SetValue(InsertPoint1.X, InsertPoint1.Y, InsertPoint2.X, InsertPoint2.Y, string.Empty);
            }
        }

        /// <summary>
        /// Builds the outer lines only from positions lying on translate corridors, and picks sides
        /// by the sign of those extremes instead of by whether a corridor runs along a side. The
        /// corridor list comes from the ring's first position.
        /// </summary>
        private void Refresh_Experimental(System.Collections.Generic.IEnumerable<IHDBZPosition> positions)
        {
            Clear();

            var comparer = new DelegateEqualityComparer<double>(
                (v1, v2) => v1.EqualsEx(v2, 0.0001));


            // Группировка позиций по кольцам
            var ringGroups = positions.ToLookup(p => p.RingNumber).ToDictionary(l => l.Key, l => l);

            // Группировка колонок по кольцам
            foreach (var ringGroup in ringGroups)
            {
                IEnumerable<ITranslateCorridor> ringCorridorTypes = null;

                ILookup<double, IHDBZPosition> columnIndexes;

                ILookup<double, IHDBZPosition> columnIndexesY;

                List<Vector2D> insertPoints;

                var firstColumn = ringGroup.Value.FirstOrDefault();

                if (firstColumn != null)
                {
                    ringCorridorTypes = firstColumn.MotionCorridors.CorridorList.OfType<ITranslateCorridor>();

                    // Vertical holds corridors whose StartVec - EndVec has Y ≈ 0 within 0.001, and
                    // Horizontal those whose difference has X ≈ 0, taken from the vector
                    // difference as written.
                    var corridorDirections = new
                    {
                        Vertical = ringCorridorTypes.Select(c => new { c, direction = c.StartVec - c.EndVec }).Where(c => c.direction.Y.EqualsEx(0, 0.001)).Select(c => c.c).ToList(),
                        Horizontal = ringCorridorTypes.Select(c => new { c, direction = c.StartVec - c.EndVec }).Where(c => c.direction.X.EqualsEx(0, 0.001)).Select(c => c.c).ToList(),
                    };

                    // Колонки в кольце
                    columnIndexes = ringGroup.Value
                        .Where(p => corridorDirections.Vertical.Any(c =>
                        {
                            var range = new { Min = Math.Min(c.StartVec.Y, c.EndVec.Y), Max = Math.Max(c.StartVec.Y, c.EndVec.Y) };
                            // A position counts toward the X lookup when its X matches the
                            // corridor's StartVec.X within 0.001 and its Y lies within the
                            // corridor's Y range.
                            return p.InsertPoint.X.EqualsEx(c.StartVec.X, 0.001) && p.InsertPoint.Y.IsBetweenII(range.Min, range.Max);
                        }))
                        .ToLookup(v => v.InsertPoint.X);
                    columnIndexesY = ringGroup.Value
                        .Where(p => corridorDirections.Horizontal.Any(c =>
                        {
                            var range = new { Min = Math.Min(c.StartVec.X, c.EndVec.X), Max = Math.Max(c.StartVec.X, c.EndVec.X) };
                            return p.InsertPoint.Y.EqualsEx(c.StartVec.Y, 0.001) && p.InsertPoint.X.IsBetweenII(range.Min, range.Max);
                        }))
                        .ToLookup(v => v.InsertPoint.Y);

                    // Min and Max throw on an empty lookup, so each axis needs at least one
                    // position that passes its corridor filter.
                    var minMaxX = new { Min = columnIndexes.Min(l => l.Key), Max = columnIndexes.Max(l => l.Key) };
                    var minMaxY = new { Min = columnIndexesY.Min(l => l.Key), Max = columnIndexesY.Max(l => l.Key) };

                    insertPoints = null;

                    // верхняя сторона
                    if (minMaxY.Max > 0)
                    {
                        // A side is drawn whenever its extreme lies on the matching side of 0, and
                        // its chain takes every ring position on that line, not only the filtered
                        // ones.
                        insertPoints = ringGroup.Value
                            .Where(v => v.InsertPoint.Y.EqualsEx(minMaxY.Max, 0.0001))
                            .OrderByDescending(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList();
                        createDimensionLines(insertPoints);
                    }

                    // нижняя сторона
                    if (minMaxY.Min < 0)
                    {
                        insertPoints = ringGroup.Value
                            .Where(v => v.InsertPoint.Y.EqualsEx(minMaxY.Min, 0.0001))
                            .OrderBy(v => v.InsertPoint.X)
                            .Select(v => v.InsertPoint)
                            .ToList();
                        createDimensionLines(insertPoints);
                    }

                    // левая сторона
                    if (minMaxX.Min < 0)
                    {
                        insertPoints = ringGroup.Value
                            .Where(v => v.InsertPoint.X.EqualsEx(minMaxX.Min, 0.0001))
                            .OrderByDescending(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList();
                        createDimensionLines(insertPoints);
                    }

                    // правая сторона
                    if (minMaxX.Max > 0)
                    {
                        insertPoints = ringGroup.Value
                            .Where(v => v.InsertPoint.X.EqualsEx(minMaxX.Max, 0.0001))
                            .OrderBy(v => v.InsertPoint.Y)
                            .Select(v => v.InsertPoint)
                            .ToList();
                        createDimensionLines(insertPoints);
                    }
                }
            }
        }

        //добавление размерных линий
        private void createDimensionLines(List<Vector2D> points)
        {
            // Chains consecutive points into Count - 1 lines, each added to the picture; with
            // fewer than two points nothing is added. Unlike CreateDimensionalLines, the created
            // lines are not collected for bounds.
            var vp = Viewport;
            for (int k = 0; k < points.Count - 1; k++)
            {
                var item = new vp_Dimensional_Line(ref vp);
                Add(item);

                var insertPoint1 = points[k] / 10.0;
                var insertPoint2 = points[(k + 1) % points.Count] / 10.0;

                item.SetValue(insertPoint1.X, insertPoint1.Y, insertPoint2.X, insertPoint2.Y, string.Empty);
            }
        }

        /// <summary>
        /// Created once from the Arrangement property expression and shared by all instances, so
        /// the setter raises every notification with the same arguments object.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_arrangementArgs = EventExtensions.CreatePropertyChangedArgs<PlanDimensionLines>(o => o.Arrangement);
    }
}
