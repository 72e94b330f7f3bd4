/*
 * Builds an open perimeter polyline for an angular edge from the model's list of positions, then
 * tidies it. A subclass supplies the raw perimeter through the abstract CreatePerimeter(model), in
 * the shown subclasses by calling CreatePerimeterWithLocation. That method pushes each position's
 * two perimeter points outward, joins them into line sections, extends both ends to reference
 * lines at the model's edges and, for blade columns, cuts sections back with Trim. The public
 * CreatePerimeter(model, ls) then merges touching collinear sections and removes back-and-forth
 * spikes, in that order. A null from any step passes straight through the later steps.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.Perimeter.Calculation
{
    internal abstract class PerimeterStrategy_Angular_Base : PerimeterStrategy_Base
    {
        /// <summary>
        /// Supplies the raw, untidied perimeter; the shown subclasses return null when the model
        /// does not suit them.
        /// </summary>
        public abstract IPerimeter CreatePerimeter(IPerimeterModel model);
        /// <summary>
        /// Merging runs first, so a collinear run already counts as one section when
        /// CorrectOverlappingLines looks for spikes across three neighbours.
        /// </summary>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            IPerimeter perimeter = CreatePerimeter(model);
            perimeter = MergeLines(perimeter);
            perimeter = CorrectOverlappingLines(perimeter);
            return perimeter;
        }

        /// <summary>
        /// Joins each section into the one after it when the first ends where the second starts
        /// (within 0.0001) and both point at the same angle (within 0.0001). Every section is cast
        /// to LineSection, so all sections are expected to be line sections.
        /// </summary>
        private IPerimeter MergeLines(IPerimeter perimeter)
        {
            if (perimeter == null) { return null; }
            var needDeleteLines = new List<LineSection>();
            // Deletions are collected and applied after the loop so the indexes stay valid while
            // it runs; the loop covers pairs up to (Count-2, Count-1), and the wrap-around pair is
            // tested separately below.
            for (int i = 0; i < perimeter.Sections.Count - 1; i++)
            {
                var currentIndex = i;
                var nextIndex = (currentIndex + 1) % perimeter.Sections.Count;
                var currentSection = perimeter.Sections[currentIndex] as LineSection;
                var nextSection = perimeter.Sections[nextIndex] as LineSection;
                if ((currentSection.EndVector - nextSection.StartVector).Length < 0.0001
                            && Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (nextSection.EndVector - nextSection.StartVector).Angle) < 0.0001)
                {
                    // Sections are changed in place, so a run chains: for collinear A, B, C, A
                    // merges into B, then the widened B merges into C, leaving C spanning from A's
                    // start while A and B are deleted.
                    nextSection.StartVector = currentSection.StartVector;
                    needDeleteLines.Add(currentSection);
                }
            }
            foreach (var needDeleteLine in needDeleteLines)
            {
                perimeter.Sections.Remove(needDeleteLine);
            }
            needDeleteLines.Clear();

            {
                // Wrap-around pair, last against first, tested after the removals so that it sees
                // the merged sections.
                var currentIndex = perimeter.Sections.Count - 1;
                var nextIndex = 0;
                var currentSection = perimeter.Sections[currentIndex] as LineSection;
                var nextSection = perimeter.Sections[nextIndex] as LineSection;
                if ((currentSection.EndVector - nextSection.StartVector).Length < 0.0001
                            && Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (nextSection.EndVector - nextSection.StartVector).Angle) < 0.0001)
                {
                    nextSection.StartVector = currentSection.StartVector;
                    perimeter.Sections.Remove(currentSection);
                }
            }
            return perimeter;
        }


        /// <summary>
        /// Removes a spike where a section runs forward, the next doubles back over it and the
        /// third runs forward again, replacing all three with the third section stretched back to
        /// the first one's start. Returns null for an empty input or when every section gets
        /// removed.
        /// </summary>
        private IPerimeter CorrectOverlappingLines(IPerimeter perimeter)
        {
            if (perimeter == null || perimeter.Sections.Count == 0) { return null; }
            var needDeleteLines = new List<LineSection>();
            for (int i = 0; i < perimeter.Sections.Count - 1; i++)
            {
                var currentIndex = i;
                var middleIndex = (currentIndex + 1) % perimeter.Sections.Count;
                var nextIndex = (currentIndex + 2) % perimeter.Sections.Count;
                var currentSection = perimeter.Sections[currentIndex] as LineSection;
                var middleSection = perimeter.Sections[middleIndex] as LineSection;
                var nextSection = perimeter.Sections[nextIndex] as LineSection;

                // The first and third sections must share an angle, the middle one read in reverse
                // must match it, and the first start to third end must be shorter than the two
                // lengths added. Example: (0,0)-(10,0), (10,0)-(7,0), (7,0)-(20,0): the angles all
                // match, the span is 20 against 10+13=23, and 20-23 is below -0.001, so the result
                // is (0,0)-(20,0).
                if (Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (nextSection.EndVector - nextSection.StartVector).Angle) < 0.0001
                    && Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (middleSection.StartVector - middleSection.EndVector).Angle) < 0.0001
                                && (nextSection.EndVector - currentSection.StartVector).Length - (currentSection.length + nextSection.length) < -0.001)
                {
                    // The middle section is never kept, because it lies on top of the two others.
                    nextSection.StartVector = currentSection.StartVector;
                    needDeleteLines.Add(currentSection);
                    needDeleteLines.Add(middleSection);
                }
            }
            foreach (var needDeleteLine in needDeleteLines)
            {
                perimeter.Sections.Remove(needDeleteLine);
            }
            if (perimeter.Sections.Count == 0) { return null; }
            needDeleteLines.Clear();

            // Wrap-around triple (last, first, second), which needs at least two sections.
            if (perimeter.Sections.Count > 1)
            {
                var currentIndex = perimeter.Sections.Count - 1;
                var middleIndex = 0;
                var nextIndex = 1;
                var currentSection = perimeter.Sections[currentIndex] as LineSection;
                var middleSection = perimeter.Sections[middleIndex] as LineSection;
                var nextSection = perimeter.Sections[nextIndex] as LineSection;
                if (Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (nextSection.EndVector - nextSection.StartVector).Angle) < 0.0001
                    && Math.Abs((currentSection.EndVector - currentSection.StartVector).Angle - (middleSection.StartVector - middleSection.EndVector).Angle) < 0.0001
                                && (nextSection.EndVector - currentSection.StartVector).Length - (currentSection.length + nextSection.length) < -0.001)
                {
                    nextSection.StartVector = currentSection.StartVector;
                    perimeter.Sections.Remove(currentSection);
                    perimeter.Sections.Remove(middleSection);
                }
            }

            return perimeter;
        }

        /// <summary>
        /// Offsets each position's PerimeterPoint1 and PerimeterPoint2 along its Direction by
        /// DistanceToUout and walks the positions cyclically from the one chosen for startLocation.
        /// Each position gives a section, and a connector joins it to the next position. Lead-in
        /// and lead-out sections run to reference lines chosen by startLocation and endLocation,
        /// and blade-column trimming comes last. Returns null for a model that is not
        /// IPerimeterModel_HDBZ_ua, an empty position list, no matching start position or no
        /// sections.
        /// </summary>
        protected IPerimeter CreatePerimeterWithLocation(IPerimeterModel model, EPerimeterLocation startLocation, EPerimeterLocation endLocation)
        {
            var model_ua = model as IPerimeterModel_HDBZ_ua;
            if (model_ua == null || model_ua.hDBZPositions.Count == 0) { return null; }
            var positions = model_ua.hDBZPositions;
            IHDBZPosition selectedPosition = null;
            switch (startLocation)
            {
                case EPerimeterLocation.LeftTop:
                    // LINQ OrderBy is stable, so the last ordering decides and the earlier one
                    // only breaks ties: here the result is the highest position left of the
                    // origin, and of two at the same Y the one with the smaller X wins.
                    selectedPosition = positions.Where(n => n.InsertPoint.X < 0).OrderBy(n => n.InsertPoint.X).OrderByDescending(n => n.InsertPoint.Y).FirstOrDefault();
                    break;
                case EPerimeterLocation.TopRight:
                    selectedPosition = positions.Where(n => n.InsertPoint.Y > 0).OrderByDescending(n => n.InsertPoint.Y).OrderByDescending(n => n.InsertPoint.X).FirstOrDefault();
                    break;
                case EPerimeterLocation.RightBottom:
                    selectedPosition = positions.Where(n => n.InsertPoint.X > 0).OrderByDescending(n => n.InsertPoint.X).OrderBy(n => n.InsertPoint.Y).FirstOrDefault();
                    break;
                case EPerimeterLocation.BottomLeft:
                    selectedPosition = positions.Where(n => n.InsertPoint.Y < 0).OrderBy(n => n.InsertPoint.Y).OrderBy(n => n.InsertPoint.X).FirstOrDefault();
                    break;
            }
            // Also reached when startLocation is not one of the four values handled above, or when
            // no position lies on the required side of the origin.
            if (selectedPosition == null) { return null; }
            var perimeter = new Perimeter();
            LineSection lineSection = null;
            var startIndex = positions.IndexOf(selectedPosition);
            // Count-1 steps visit every position once, ending at the one just before startIndex.
            // With 3 positions and start 1, the steps are (1,2) and (2,0), giving section 1,
            // connector, section 2, connector, section 0, which is 2n-1 = 5 sections.
            for (int i = 0; i < positions.Count - 1; i++)
            {
                var currentIndex = (startIndex + i) % positions.Count;
                var nextIndex = (startIndex + i + 1) % positions.Count;
                // Each offset uses that position's own Direction, scaled by the shared
                // DistanceToUout.
                Vector2D xlengthV4 = (Vector2D)model_ua.hDBZPositions[currentIndex].Direction * model_ua.DistanceToUout;
                Vector2D ylengthV4 = (Vector2D)model_ua.hDBZPositions[nextIndex].Direction * model_ua.DistanceToUout;

                var startVectorC = model_ua.hDBZPositions[currentIndex].PerimeterPoint1 + xlengthV4;
                var endVectorC = model_ua.hDBZPositions[currentIndex].PerimeterPoint2 + xlengthV4;
                Vector2D perimeterPointN = model_ua.hDBZPositions[nextIndex].PerimeterPoint1 + ylengthV4;
                lineSection = new LineSection(startVectorC.X, startVectorC.Y, endVectorC.X, endVectorC.Y);
                perimeter.Sections.Add(lineSection);
                lineSection = new LineSection(endVectorC.X, endVectorC.Y, perimeterPointN.X, perimeterPointN.Y);
                perimeter.Sections.Add(lineSection);
                // Tests whether the offset rays (original point to shifted point) of this position
                // cross those of the next one; a crossing only sets HasCollisions and does not
                // change the sections.
                if (this.CollisionCheck(model_ua.hDBZPositions[currentIndex].PerimeterPoint1, startVectorC,
                    model_ua.hDBZPositions[currentIndex].PerimeterPoint2, endVectorC,
                    model_ua.hDBZPositions[nextIndex].PerimeterPoint1, perimeterPointN,
                    model_ua.hDBZPositions[nextIndex].PerimeterPoint2, model_ua.hDBZPositions[nextIndex].PerimeterPoint2 + ylengthV4))
                {
                    perimeter.HasCollisions = true;
                }
                // On the last step the next position's own section is added, because no later step
                // would add it.
                if (i == positions.Count - 2)
                {
                    Vector2D end1 = model_ua.hDBZPositions[nextIndex].PerimeterPoint2 + ylengthV4;
                    lineSection = new LineSection(perimeterPointN.X, perimeterPointN.Y, end1.X, end1.Y);
                    perimeter.Sections.Add(lineSection);
                }
            }

            // A single position gives no loop steps and so no sections.
            if (perimeter.Sections.Count == 0) { return null; }
            Vector2D v1 = null;
            Vector2D v2 = null;
            switch (startLocation)
            {
                case EPerimeterLocation.LeftTop:
                    {
                        // Reference line for the start side: a horizontal line at Height/2 plus
                        // the edge's |r| above the origin, with v2 placed 100 units along it only
                        // to give a direction, then turned about v1 by the edge angle. The cases
                        // give the top line (LeftTop), the right line (TopRight), the bottom line
                        // (RightBottom) and the left line (BottomLeft).
                        var defaultLineY = model.ColumnBounds.Height / 2;
                        v1 = new Vector2D(0, defaultLineY + Math.Abs(model.EdgeX.r));
                        v2 = new Vector2D(100, defaultLineY + Math.Abs(model.EdgeX.r));
                        v2.RotateAt(model.EdgeX.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.TopRight:
                    {
                        var defaultLineX = model.ColumnBounds.Width / 2;
                        v1 = new Vector2D(defaultLineX + Math.Abs(model.EdgeY.r), 0);
                        v2 = new Vector2D(defaultLineX + Math.Abs(model.EdgeY.r), 100);
                        v2.RotateAt(model.EdgeY.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.RightBottom:
                    {
                        var defaultLineY = model.ColumnBounds.Height / 2;
                        v1 = new Vector2D(0, -defaultLineY - Math.Abs(model.EdgeX.r));
                        v2 = new Vector2D(100, -defaultLineY - Math.Abs(model.EdgeX.r));
                        v2.RotateAt(model.EdgeX.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.BottomLeft:
                    {
                        var defaultLineX = model.ColumnBounds.Width / 2;
                        v1 = new Vector2D(-defaultLineX - Math.Abs(model.EdgeY.r), 0);
                        v2 = new Vector2D(-defaultLineX - Math.Abs(model.EdgeY.r), 100);
                        v2.RotateAt(model.EdgeY.Angle, v1);
                        break;
                    }
            }
            var firstLine = perimeter.Sections.First() as LineSection;
            // Where the first section's line meets the reference line, a lead-in section from that
            // point to the first start is put in front; with no intersection the start stays open.
            var firstLineCutPoint = VectorGeo.IntersectionLineLine(firstLine.StartVector, firstLine.EndVector, v1, v2);
            if (firstLineCutPoint != null)
            {
                lineSection = new LineSection(firstLineCutPoint.X, firstLineCutPoint.Y, firstLine.StartVector.X, firstLine.StartVector.Y);
                perimeter.Sections.Insert(0, lineSection);
            }

            // End-side reference lines: top for RightTop, bottom for LeftBottom, right for
            // BottomRight and left for TopLeft, built the same way as the start-side lines.
            switch (endLocation)
            {
                case EPerimeterLocation.RightTop:
                    {
                        var defaultLineY = model.ColumnBounds.Height / 2;
                        v1 = new Vector2D(0, defaultLineY + Math.Abs(model.EdgeX.r));
                        v2 = new Vector2D(100, defaultLineY + Math.Abs(model.EdgeX.r));
                        v2.RotateAt(model.EdgeX.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.LeftBottom:
                    {
                        var defaultLineY = model.ColumnBounds.Height / 2;
                        v1 = new Vector2D(0, -defaultLineY - Math.Abs(model.EdgeX.r));
                        v2 = new Vector2D(100, -defaultLineY - Math.Abs(model.EdgeX.r));
                        v2.RotateAt(model.EdgeX.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.BottomRight:
                    {
                        var defaultLineX = model.ColumnBounds.Width / 2;
                        v1 = new Vector2D(defaultLineX + Math.Abs(model.EdgeY.r), 0);
                        v2 = new Vector2D(defaultLineX + Math.Abs(model.EdgeY.r), 100);
                        v2.RotateAt(model.EdgeY.Angle, v1);
                        break;
                    }
                case EPerimeterLocation.TopLeft:
                    {
                        var defaultLineX = model.ColumnBounds.Width / 2;
                        v1 = new Vector2D(-defaultLineX - Math.Abs(model.EdgeY.r), 0);
                        v2 = new Vector2D(-defaultLineX - Math.Abs(model.EdgeY.r), 100);
                        v2.RotateAt(model.EdgeY.Angle, v1);
                        break;
                    }
            }
            var lastLine = perimeter.Sections.Last() as LineSection;
            var lastLineCutPoint = VectorGeo.IntersectionLineLine(lastLine.StartVector, lastLine.EndVector, v1, v2);
            // Mirrors the lead-in: a lead-out section from the last end to the cut point is added
            // at the back.
            if (lastLineCutPoint != null)
            {
                lineSection = new LineSection(lastLine.EndVector.X, lastLine.EndVector.Y, lastLineCutPoint.X, lastLineCutPoint.Y);
                perimeter.Sections.Add(lineSection);
            }
            perimeter = CheckBladeColumn(perimeter, model_ua);
            return perimeter;
        }

        /// <summary>
        /// Applies only when the base model is a RectangleModel marked as a blade column. It takes
        /// the bounding box of all line sections and measures how far it reaches past the column's
        /// half-size on each axis. Example: x extent -30..25 with model.x 40 gives ax = 30-20 = 10;
        /// y extent -15..35 with model.y 50 gives ay = 35-25 = 10; ls = 10. That ls is the offset
        /// of the trim spans, which are applied per side flag.
        /// </summary>
        protected virtual Perimeter CheckBladeColumn(Perimeter perimeter, IPerimeterModel_HDBZ_ua model_ua)
        {
            if (model_ua.BaseModel is RectangleModel model
                && model.IsBladeColumn)
            {
                Vector2D cornerLine = new Vector2D();
                Vector2D cupperLine = new Vector2D();
                cornerLine.X = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.X, n.EndVector.X));
                cornerLine.Y = perimeter.Sections.OfType<ILineSection>().Max(n => Math.Max(n.StartVector.Y, n.EndVector.Y));
                cupperLine.X = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.X, n.EndVector.X));
                cupperLine.Y = perimeter.Sections.OfType<ILineSection>().Min(n => Math.Min(n.StartVector.Y, n.EndVector.Y));
                var ax = Math.Max(Math.Abs(cornerLine.X), Math.Abs(cupperLine.X)) - model.x / 2;
                var ay = Math.Max(Math.Abs(cornerLine.Y), Math.Abs(cupperLine.Y)) - model.y / 2;


                double ls = Math.Max(ax, ay);

                if (model.aIsBladeColumn)
                {
                    perimeter = TrimBladeColumnX(model, ls, perimeter);
                }
                if (model.bIsBladeColumn)
                {
                    perimeter = TrimBladeColumnY(model, ls, perimeter);
                }
            }

            return perimeter;
        }

        /// <summary>
        /// Trims against a span as wide as |x-x1|, lying ls beyond the face at +y/2, then against
        /// its point mirror beyond -y/2. Example: x 40, x1 20, y 50, ls 10 gives (-10,35)-(10,35),
        /// then (10,-35)-(-10,-35).
        /// </summary>
        protected Perimeter TrimBladeColumnX(RectangleModel model, double ls, Perimeter perimeter)
        {
            Vector2D nullVector = new Vector2D();
            var l = Math.Abs(model.x - model.x1) / 2;
            var y = model.y / 2;
            Vector2D perimeterPoint51 = new Vector2D(-l, y + ls);
            Vector2D perimeterPoint52 = new Vector2D(l, y + ls);
            perimeter = Trim(perimeter, nullVector, perimeterPoint51, perimeterPoint52);
            perimeterPoint51.Negate();
            perimeterPoint52.Negate();
            perimeter = Trim(perimeter, nullVector, perimeterPoint51, perimeterPoint52);
            return perimeter;
        }

        /// <summary>
        /// Same as TrimBladeColumnX turned a quarter: the local y holds half of model.x, and the
        /// span |y-y1| wide lies ls left of the face at -x/2, then is mirrored to the right side.
        /// </summary>
        protected Perimeter TrimBladeColumnY(RectangleModel model, double ls, Perimeter perimeter)
        {
            Vector2D nullVector = new Vector2D();

            var l = Math.Abs(model.y - model.y1) / 2;
            var y = model.x / 2;
            Vector2D perimeterPoint51 = new Vector2D(-y - ls, -l);
            Vector2D perimeterPoint52 = new Vector2D(-y - ls, +l);
            perimeter = Trim(perimeter, nullVector, perimeterPoint51, perimeterPoint52);
            perimeterPoint51.Negate();
            perimeterPoint52.Negate();
            perimeter = Trim(perimeter, nullVector, perimeterPoint51, perimeterPoint52);
            return perimeter;
        }

        /// <summary>
        /// Returns a new Perimeter and leaves the input's section list alone; sections that are not
        /// changed are shared between both. Each line section is passed to
        /// VectorGeo.LineTrimMidOrDelete with rays from nullVector toward nP1 and nP2.
        /// </summary>
        protected Perimeter Trim(Perimeter perimeter, Vector2D nullVector, Vector2D nP1, Vector2D nP2)
        {
            Perimeter perimeterNew = new Perimeter();
            var v1 = nP1 - nullVector;
            var v2 = nP2 - nullVector;

            var length = v1.Length + v1.Length;

            foreach (var item in perimeter.Sections)
            {

                if (item is ILineSection section)
                {

                    Vector2D[] trims = new Vector2D[4];
                    // When the call succeeds, the section is replaced by up to two pieces,
                    // trims[0]-trims[1] and trims[2]-trims[3]; if both pairs hold a null, the
                    // section is dropped entirely.
                    if (VectorGeo.LineTrimMidOrDelete(section.StartVector, section.EndVector, nullVector, v1, length, nullVector, v2, length, out trims))
                    {
                        if (trims[0] != null && trims[1] != null)
                        {
                            perimeterNew.Sections.Add(new LineSection(trims[0], trims[1]));
                        }
                        if (trims[2] != null && trims[3] != null)
                        {
                            perimeterNew.Sections.Add(new LineSection(trims[2], trims[3]));
                        }
                        continue;
                    }
                }
                // Non-line sections and line sections that the call does not trim are copied
                // through unchanged.
                perimeterNew.Sections.Add(item);
            }
            perimeter = perimeterNew;
            return perimeter;
        }

        /// <summary>
        /// Pairs each of the first two segments with each of the last two, four tests in all, and
        /// returns true at the first pairing for which VectorGeo.IntersectionLineLine gives a
        /// point; the first two segments are not tested against each other, nor are the last two.
        /// </summary>
        protected bool CollisionCheck(Vector2D startLine1, Vector2D endLine1, Vector2D startLine2, Vector2D endLine2, Vector2D startLine3, Vector2D endLine3, Vector2D startLine4, Vector2D endLine4)
        {
            if (VectorGeo.IntersectionLineLine(startLine1, endLine1, startLine3, endLine3, true, true) != null)
            {
                return true;
            }
            if (VectorGeo.IntersectionLineLine(startLine1, endLine1, startLine4, endLine4, true, true) != null)
            {
                return true;
            }
            if (VectorGeo.IntersectionLineLine(startLine2, endLine2, startLine3, endLine3, true, true) != null)
            {
                return true;
            }
            if (VectorGeo.IntersectionLineLine(startLine2, endLine2, startLine4, endLine4, true, true) != null)
            {
                return true;
            }
            return false;
        }

    }
}
