/*
 * Builds the element layout around a rectangular column that has one side along an edge, ring by
 * ring, in coordinates centred on the column. BuildArrangements chooses one of four cases from
 * which of EdgeX or EdgeY is set and from its direction. Only the top-edge layout is computed
 * directly. The bottom, left and right cases reuse it: they temporarily swap the shared geometry
 * model's axes, bounds and blade flags, or they rotate and mirror the finished elements and their
 * motion corridors afterwards. Each ring is filled left, bottom, right, and the later sides take
 * their starting neighbour from the end of the sorted list, so the call order and the sorts
 * between the calls matter.
 */
namespace HdbZ.Arrangement
{
    using System;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Media;
    using SOLRITO.Contracts;
    using SOLRITO.Perimeter.Contracs;
    using HdbZ.Contracts;
    using HdbZ.Project;
    using SellaVia.Math;

    /// <summary>
    /// ArrangementStrategy für Hauptstütze mit Geometrie: Randhauptstütze (<see cref="IEdgeModel"/>)
    /// </summary>
    internal class ArrangementStrategy_RectangularEdge : ArrangementStrategy_Base
    {
        /// <summary>
        /// ... ctor
        /// </summary>
        /// <param name="motionCorridorStrategy"></param>
        public ArrangementStrategy_RectangularEdge(MotionCorridorStrategy_Base motionCorridorStrategy) => this.motionCorridorStrategy = motionCorridorStrategy;

        #region Overrides of ArrangementStrategy_Base
        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            var model = arrangementModel.GeometryModel;
            // Only models of type Edge are handled; for any other model, or a null model,
            // Arrangements is left untouched.
            if (model is null || model.EdgeType != EEdgeType.Edge) return;

            // The arrangement is added before it is filled. If none of the four cases below match,
            // for example when both EdgeX and EdgeY are set or neither is, an empty arrangement
            // stays in the list.
            var arrangement = new Arrangement();
            Arrangements.Add(arrangement);

            // Edge along X on the positive side is the base case: the edge lies above the column
            // and no transformation follows.
            if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Positive)
            { // Standardfall
                BuildArrangements_TopEdge(arrangementModel, arrangement);
                // The builders insert elements out of positional order, so this final sort gives
                // the arrangement its element order.
                arrangement.Elements.Sort();
                return;
            }

            // EdgeX on the negative side is built as the top case and then turned 180° about the
            // origin, which puts the edge below the column.
            if (model.EdgeX != null && model.EdgeY == null && model.EdgeX.Direction == EMathDirection.Negative)
            { // Sonderfall Edgestütze mit Haupanordnung am gespiegelten Grundmotiv
                BuildArrangements_EdgeBottom(arrangementModel, arrangement);

                arrangement.Elements.Sort();
                return;
            }

            // EdgeY cases are built as a top edge in a frame with X and Y swapped. The Negative
            // direction is then rotated onto the left side, and the Positive direction further
            // down is turned onto the right side.
            if (model.EdgeY is not null && model.EdgeX is null && model.EdgeY.Direction == EMathDirection.Negative)
            {
                BuildArrangements_EdgeLeft(arrangementModel, arrangement);

                arrangement.Elements.Sort();
                return;
            }

            if (model.EdgeY is not null && model.EdgeX is null && model.EdgeY.Direction == EMathDirection.Positive)
            {
                BuildArrangements_EdgeRight(arrangementModel, arrangement);

                arrangement.Elements.Sort();
                return;
            }
        }

        /// <summary>
        /// Blade-column offset along X is the smaller of the distance factor times dm and a quarter
        /// of x1. For factor 3, dm 20 and x1 200 this is min(60, 50) = 50, so the bottom blade
        /// elements sit 50 in from each side face.
        /// </summary>
        protected override double DeltaXBladeColumn(IPerimeterModel model)
        {
            return Math.Min(BladeColumnDistanceFactor * model.dm, x1(model) / 4);
        }

        #endregion

        #region Edge/TopEdge Top down   
        /// <summary>
        /// Bauen der Anordnungen für eine Randhauptstütze mit oberem Rand.
        /// Die Anordnung wird für jeden Ring einzeln aufgebaut. Ring 1 für die Hauptstütze inkl. Ecken.
        /// </summary>
        /// <param name="arrangementModel"><see cref="IArrangementModel"/></param>
        /// <param name="arrangement"><see cref="Arrangement"/> mit den zu erzeugenden Elementen</param>
        protected virtual void BuildArrangements_TopEdge(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // Ring 1 hugs the column and wraps its lower corners on arcs. Rings 2 to RingCount
            // follow on straight lines further out. With a RingCount below 2, only ring 1 is
            // built.
            CreateRingOnColumn(arrangementModel, arrangement);

            for (var i = 2; i <= arrangementModel.RingCount; i++)
                CreateRing(arrangementModel, arrangement, i);

            // Trimming against the edge line happens only when the edge angle's magnitude exceeds
            // 0.1; a level or nearly level edge skips it.
            if (Math.Abs(arrangementModel.GeometryModel.EdgeX.Angle) > 0.1) // nur bei Winkel beschneiden       
                DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
        }
        #endregion

        protected virtual void CreateRingOnColumn(IArrangementModel arrangementModel, Arrangement arrangement, 
            int ringNumber = 1)
        {
            var model = arrangementModel.GeometryModel;
            var dm = model.dm;

            // Ring 1 uses the column variant of the corridor strategy, and all ring-1 elements
            // share this one corridors object.
            var motionCorridors = motionCorridorStrategy.CreateMotionCorridorsOnColumn(model, ringNumber);

            // Bottom and Right each start from arrangement.Elements.Last() as left by the previous
            // call's sort. Changing this order changes which elements are joined by intermediates.
            CreateElementsOnColumn_Left(arrangementModel, arrangement, motionCorridors, ringNumber);
            CreateElementsOnColumn_Bottom(arrangementModel, arrangement, motionCorridors, ringNumber);
            CreateElementsOnColumn_Right(arrangementModel, arrangement, motionCorridors, ringNumber);
        }

        /// <summary>
        /// Fills a straight column side between element1 and element2 with n evenly spaced
        /// elements. The end gaps next to a corner element are tilted chords, which is why
        /// GetSameSpacingsOnColumn solves for one common spacing. New elements reuse element1's
        /// product name and get this ring's corridors and number.
        /// </summary>
        protected void AddIntermediateElementsOnColumn(Arrangement arrangement, IArrangementModel arrangementModel, 
            IHDBZPosition element1, IHDBZPosition element2, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, 
            bool leftOnBaseLine, bool rightOnBaseLine, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;
            #region tangentialDistance

            double tangentialDistance;
            // Spacing is a per-ring factor times dm; every ring from 4 upward shares the Ring4n
            // factor.
            switch (ringNumber)
            {
                case 1:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring1 * model.dm;
                    break;
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm;
                    break;
            }

            #endregion 

            var startPoint = element1.InsertPoint;

            // A diagonal corner element sits r/√2 out from each face, with r = 0.3 + 0.5·(ring −
            // 1). Adding r − r/√2 along the element direction moves the start onto the ring line
            // at distance r. For ring 1 and dm 1 the shift is 0.3 − 0.212 = 0.088.
            if (!leftOnBaseLine)
            {
                var d = new Vector2D((0.3 + 0.5 * (ringNumber - 1) -
                                        ((0.3 + 0.5 * (ringNumber - 1)) / Math.Sqrt(2))) * model.dm, 0);
                d.Rotate(angle);
                startPoint += d;
            }

            // Only the dominant axis of element1→element2 is kept, so the spacing runs parallel to
            // the face even though the two ends sit at different offsets. For example, (120, −8)
            // becomes (120, 0).
            var toEnd = element2.InsertPoint - element1.InsertPoint;
            toEnd = Math.Abs(toEnd.X) > Math.Abs(toEnd.Y) ? new Vector2D(toEnd.X, 0) : new Vector2D(0, toEnd.Y);

            var length = toEnd.Length;
            // Intermediate count is trunc((length + 0.1) / spacing), and it is at least 1 when
            // neither end is on the base line. The 0.1 lets a length just short of a multiple
            // still count it. For length 1.0 and spacing 0.3 the count is trunc(3.67) = 3.
            var n = Math.Max(leftOnBaseLine | rightOnBaseLine ? 0 : 1, (int)Math.Truncate((length + 0.1) / tangentialDistance));

            // Each end that is not on the base line adds one tilted end gap, so arcCount is 2, 1
            // or 0.
            var arcCount = 2;
            if (leftOnBaseLine) arcCount--;
            if (rightOnBaseLine) arcCount--;

            double angle_;
            // h = (0.3 − 0.3/√2)·dm is the perpendicular rise of a tilted end gap, and n + 1 is
            // the number of gaps between the ends for n elements.
            var radius = GetSameSpacingsOnColumn(length, (0.3 - 0.3/Math.Sqrt(2)) * model.dm, n + 1, out angle_, arcCount);

            // If the solved spacing still exceeds the limit by more than 0.01, one element is
            // added and the spacing is solved again; this happens only once.
            if (radius > tangentialDistance + 0.01)
            {
                n++;
                radius = GetSameSpacingsOnColumn(length, (0.3 - 0.3/Math.Sqrt(2)) * model.dm, n + 1, out angle_, arcCount);
            }

            // toEnd becomes one full spacing step along the side. When starting from a corner, the
            // first step v2 is shortened to radius·cos(angle_), the projection of the tilted first
            // gap onto the side.
            toEnd.Normalize();
            var v2 = new Vector2D(toEnd);
            toEnd *= radius;
            if (leftOnBaseLine) v2 *= radius;
            else v2 *= radius * Math.Cos(angle_);

            for (var i = 0; i < n; i++)
            {
                var element = ProductFactory.CreateHdbZPosition(element1.Element.Name, model.dm);

                element.Rotate(angle);

                var insertPoint = i == 0 ? startPoint + v2 : startPoint + toEnd;
                element.Translate(insertPoint.X, insertPoint.Y);
                element.MotionCorridors = motionCorridors;
                element.RingNumber = ringNumber;

                // Each new element is inserted right after element1, so the list holds these
                // elements in reverse placement order until the caller's Sort. startPoint then
                // advances to the new element so the steps accumulate.
                arrangement.Elements.Insert(arrangement.Elements.IndexOf(element1) + 1, element);
                startPoint = element.InsertPoint;
            }
        }

        /// <summary>
        /// Fills the vertical side next to elementTop. Elements are placed at elementTop's X, with
        /// one element per Y value computed by ElementsNextToColumnStrategy, each rotated by angle.
        /// </summary>
        protected void AddIntermediateElementsOnColumnToEdge(Arrangement arrangement, IArrangementModel arrangementModel,
            IHDBZPosition elementTop, IHDBZPosition elementBottom, double angle, 
            IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;
            #region tangentialDistance

            double tangentialDistanceFactor;
            // The strategy receives the raw ring factor together with dm, not their product.
            switch (ringNumber)
            {
                case 1:
                    tangentialDistanceFactor = arrangementModel.TangentialDistanceFactor_Ring1;
                    var tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring1 * model.dm;
                    break;
                case 2:
                    tangentialDistanceFactor = arrangementModel.TangentialDistanceFactor_Ring2;
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm;
                    break;
                case 3:
                    tangentialDistanceFactor = arrangementModel.TangentialDistanceFactor_Ring3;
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm;
                    break;
                default:
                    tangentialDistanceFactor = arrangementModel.TangentialDistanceFactor_Ring4n;
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm;
                    break;
            }

            #endregion 

            var startPoint = elementTop.InsertPoint;
            var deltaX = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            // Arguments are: column height, dm, elementTop's Y measured from the upper column face
            // at +Height/2, the ring's spacing factor, and the ring offset deltaX.
            var elementsNextToColumnStrategy = new ElementsNextToColumnStrategy(arrangementModel.GeometryModel.ColumnBounds.Height, arrangementModel.GeometryModel.dm,
                elementTop.InsertPoint.Y - arrangementModel.GeometryModel.ColumnBounds.Height / 2, tangentialDistanceFactor, deltaX);
            elementsNextToColumnStrategy.Calculate();

            // Each insert value becomes one element's Y coordinate; an empty list adds nothing.
            for (var i = 0; i < elementsNextToColumnStrategy.InsertValues.Count; i++)
            {
                var element = ProductFactory.CreateHdbZPosition(elementTop.Element.Name, model.dm);

                element.Rotate(angle);

                var insertPoint = new Vector2D(elementTop.InsertPoint.X, elementsNextToColumnStrategy.InsertValues[i]);

                element.Translate(insertPoint.X, insertPoint.Y);
                element.MotionCorridors = motionCorridors;
                element.RingNumber = ringNumber;
                // Insertion right after elementTop puts these elements in reverse order until the
                // next Sort.
                arrangement.Elements.Insert(arrangement.Elements.IndexOf(elementTop) + 1, element);
                startPoint = element.InsertPoint;
            }
        }

        /// <summary>
        /// Bisection for the common spacing r of n gaps over length l, where arcCount gaps are
        /// chords rising h. It seeks the angle a with h/sin a = l/(n − arcCount + arcCount·cos a).
        /// The left side falls and the right side rises as a grows toward π/2, so a left value
        /// below the right one means a is too large. Example: l 1, h 0.088, n 4 and arcCount 2 give
        /// a ≈ 20° and r ≈ 0.258.
        /// </summary>
        private double GetSameSpacingsOnColumn(double l, double h, int n, out double angle, int arcCount)
        {
            var min = 0.0;
            var max = Math.PI / 2;
            angle = (max - min) / 2 + min;

            // Raising n to at least 2 keeps the denominator positive inside the search range, even
            // with arcCount 2, where it becomes 2·cos a.
            n = Math.Max(n, 2);

            do
            {
                var r1 = h / Math.Sin(angle);
                var r2 = l / (n - arcCount + arcCount * Math.Cos(angle));
            
                if (r1 < r2)
                {
                    max = angle;
                    angle = angle - (angle - min) / 2;
                }
                else
                {
                    min = angle;
                    angle = (max - angle) / 2 + angle;
                }
            } while (Math.Abs(max - min) > 1e-5);

            // The loop stops once the bracket is narrower than 1e-5 rad, after about 18 halvings
            // from π/2. If no balance exists, for example arcCount 0 with h above l/n, the angle
            // runs to π/2 and the result approaches h.
            return h / Math.Sin(angle);
        }

        /// <summary>
        /// Left side of ring 1 consists of: an edge element just below the edge line, the diagonal
        /// element at the lower left corner, and either two blade elements or the elements from
        /// AddIntermediateElementsOnColumnToEdge.
        /// </summary>
        private void CreateElementsOnColumn_Left(IArrangementModel arrangementModel, Arrangement arrangement,
                                           IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;

            var deltaX = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            // pStart and pEnd only define the vertical ring line x = −(W/2 + deltaX); their Y
            // values just give it a direction.
            var pStart = new Vector2D(-(model.ColumnBounds.Width / 2 + deltaX), 0);  // Systempunkt für ersten Zwischenabstand          
            var pEnd = new Vector2D(-(model.ColumnBounds.Width / 2 + deltaX), model.ColumnBounds.Height / 2);  // Systempunkt für ersten Zwischenabstand

            var hColumnHalf = model.ColumnBounds.Height / 2;
            // The edge line passes through (0, H/2 + |r|) and is tilted by EdgeX.Angle about that
            // point; the 100 only sets a second point on it.
            var p1edge = new Vector2D(0, hColumnHalf + Math.Abs(model.EdgeX.r));
            var p2edge = new Vector2D(100, hColumnHalf + Math.Abs(model.EdgeX.r));
            p2edge.RotateAt(model.EdgeX.Angle, p1edge);

            var element1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);

            // The distance is taken from the element before it is rotated.
            var distance = DistanceFirstElementFromEdge(element1, model.EdgeX, model.dm);
            element1.Rotate(180 + model.EdgeX.Angle);

            var intersection1 = VectorGeo.IntersectionLineLine(pStart, pEnd, p1edge, p2edge);
            var v1 = intersection1 - pStart;
            // pStart and the intersection share X, so v1 is vertical and this is the intersection
            // moved down by distance. For example, intersection Y 50 and distance 10 give factor
            // 0.8 and Y 40. v1.Y must not be zero.
            var insertPoint = pStart + v1*(1 - distance/v1.Y);

            // Rand schneidet untere Ecke
            if (insertPoint.Y < -model.ColumnBounds.Height/2)
            {
                #region RandStütze berührt Untere Ecke direkt, d.h. sie startet tangential am Kreisbogen

                // Used when that point lies below the lower column face. The element moves along a
                // line through it parallel to the edge, with lc as the second point, until that
                // line meets the ring arc of radius deltaX in the 180°–270° quadrant around the
                // lower left corner.
                var lc = new Vector2D(100, 0);
                lc.Rotate(model.EdgeX.Angle);
                lc += insertPoint;

                var ipLeft = VectorGeo.IntersectionLineCircle(new Vector2D(-model.ColumnBounds.Width/2, -model.ColumnBounds.Height/2),
                                                              deltaX,
                                                              insertPoint, lc, 180, 270, true);

                if (ipLeft != null)
                {
                    insertPoint.X = ipLeft.X;
                    insertPoint.Y = ipLeft.Y;
                }
                else
                {
                    // If the parallel line misses the arc, the element goes to where that line
                    // crosses the ring's bottom line y = −H/2 − deltaX.
                    var ps = new Vector2D(-(model.ColumnBounds.Width / 2 + deltaX), -model.ColumnBounds.Height / 2 - deltaX);  // Systempunkt für ersten Zwischenabstand
                    var pe = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, -model.ColumnBounds.Height / 2 - deltaX);  // Systempunkt für ersten Zwischenabstand
                    insertPoint = VectorGeo.IntersectionLineLine(ps, pe, insertPoint, lc);
                }

                #endregion
            }

            element1.Translate(insertPoint.X, insertPoint.Y);
            element1.MotionCorridors = motionCorridors;
            element1.RingNumber = ringNumber;

            arrangement.Elements.Add(element1);

            // The corner element sits deltaX from the lower left corner along 225°, which is
            // deltaX/√2 out from both faces, and it is turned to the same 225°.
            var v2 = new Vector2D(deltaX, 0);
            v2.Rotate(225);

            //Schnittpunkt am Rand
            insertPoint = new Vector2D(-model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2) + v2;

            var element2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            element2.Rotate(225);
            element2.Translate(insertPoint.X, insertPoint.Y);
            element2.MotionCorridors = motionCorridors;
            element2.RingNumber = ringNumber;

            arrangement.Elements.Add(element2);

            if (model.bIsBladeColumn)
            {
                #region BladeColumn

                // On a blade column, two elements on the ring line, deltaY in from the upper and
                // lower faces, take the place of the computed intermediates.
                var deltaY = DeltaYBladeColumn(model);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - deltaX, model.ColumnBounds.Height / 2 - deltaY);
                var element_1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_1.Rotate(180);
                element_1.Translate(insertPoint.X, insertPoint.Y);
                element_1.MotionCorridors = motionCorridors;
                element_1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_1);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - deltaX, -(model.ColumnBounds.Height / 2 - deltaY));
                element_1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_1.Rotate(180);
                element_1.Translate(insertPoint.X, insertPoint.Y);
                element_1.MotionCorridors = motionCorridors;
                element_1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_1);

                #endregion
            }
            else AddIntermediateElementsOnColumnToEdge(arrangement, arrangementModel, element1, element2, 180, motionCorridors, ringNumber);

            // This sort decides which element Elements.Last() returns in
            // CreateElementsOnColumn_Bottom.
            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Bottom side of ring 1 runs from the last element in the list to a new diagonal element
        /// at the lower right corner along 315°.
        /// </summary>
        private void CreateElementsOnColumn_Bottom(IArrangementModel arrangementModel, Arrangement arrangement,
                                          IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;

            var deltaX = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            // Top Down
            var element1 = arrangement.Elements.Last();

            var v1 = new Vector2D(deltaX, 0);
            v1.Rotate(315);

            var insertPoint = new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2) + v1;

            var element2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            element2.Rotate(315);
            element2.Translate(insertPoint.X, insertPoint.Y);
            element2.MotionCorridors = motionCorridors;
            element2.RingNumber = ringNumber;

            arrangement.Elements.Add(element2);

            // On a blade column along X, two downward elements sit on the ring line,
            // DeltaXBladeColumn in from each side face, and no computed intermediates are added.
            if (model.aIsBladeColumn)
            {
                // center
                var deltaYBladeColumn = DeltaXBladeColumn(model);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 + deltaYBladeColumn, -model.ColumnBounds.Height / 2 - deltaX);
                var element_center1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center1.Rotate(270);
                element_center1.Translate(insertPoint.X, insertPoint.Y);
                element_center1.MotionCorridors = motionCorridors;
                element_center1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center1);

                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 - deltaYBladeColumn, -model.ColumnBounds.Height / 2 - deltaX);
                var element_center2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center2.Rotate(270);
                element_center2.Translate(insertPoint.X, insertPoint.Y);
                element_center2.MotionCorridors = motionCorridors;
                element_center2.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center2);

                var columnX1 = x1(model);
                // Two more elements are added only if the gap between a blade element and the
                // point x1/2 in from the side face exceeds the ring-1 spacing plus 0.001; each one
                // goes halfway into that gap. With x1 200 and offset 50 the gap is 50, giving
                // elements at ±(W/2 − 75).
                if ((columnX1 / 2d - deltaYBladeColumn) > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                {
                    insertPoint = new Vector2D(model.ColumnBounds.Width / 2 - deltaYBladeColumn - (columnX1 / 2 - deltaYBladeColumn) / 2, -model.ColumnBounds.Height / 2 - deltaX);
                    element_center2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    element_center2.Rotate(270);
                    element_center2.Translate(insertPoint.X, insertPoint.Y);
                    element_center2.MotionCorridors = motionCorridors;
                    element_center2.RingNumber = ringNumber;

                    arrangement.Elements.Add(element_center2);

                    insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 + deltaYBladeColumn + (columnX1 / 2 - deltaYBladeColumn) / 2, -model.ColumnBounds.Height / 2 - deltaX);
                    element_center2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    element_center2.Rotate(270);
                    element_center2.Translate(insertPoint.X, insertPoint.Y);
                    element_center2.MotionCorridors = motionCorridors;
                    element_center2.RingNumber = ringNumber;
                    arrangement.Elements.Add(element_center2);

                }
            }
            else AddIntermediateElementsOnColumn(arrangement, arrangementModel, element1, element2, 270, motionCorridors, false, false, ringNumber);

            // Sort again so that CreateElementsOnColumn_Right takes its neighbour through Last().
            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Mirror of the left side. The edge element is found on the ring line x = W/2 + deltaX,
        /// and either blade elements or edge-to-corner intermediates follow.
        /// </summary>
        private void CreateElementsOnColumn_Right(IArrangementModel arrangementModel, Arrangement arrangement,
                                            IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;

            var deltaX = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            // Top Down
            var element1 = arrangement.Elements.Last();

            var pStart = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, 0);  // Systempunkt für ersten Zwischenabstand          
            var pEnd = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, model.ColumnBounds.Height / 2);  // Systempunkt für ersten Zwischenabstand

            var hColumnHalf = model.ColumnBounds.Height / 2;
            var p1edge = new Vector2D(0, hColumnHalf + Math.Abs(model.EdgeX.r));
            var p2edge = new Vector2D(100, hColumnHalf + Math.Abs(model.EdgeX.r));
            p2edge.RotateAt(model.EdgeX.Angle, p1edge);

            var element1_ = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);

            var distance = DistanceFirstElementFromEdge(element1_, model.EdgeX, model.dm);

            var intersection1 = VectorGeo.IntersectionLineLine(pStart, pEnd, p1edge, p2edge);
            var v1 = intersection1 - pStart;
            // Same vertical projection as on the left: the intersection moved down by distance.
            var insertPoint = pStart + v1 * (1 - distance / v1.Y);

            // Rand schneidet untere Ecke
            if (insertPoint.Y < -model.ColumnBounds.Height / 2)
            {
                #region RandStütze berührt Untere Ecke direkt, d.h. sie startet tangential am Kreisbogen

                var lc = new Vector2D(100, 0);
                // On this side the parallel line points the opposite way (Angle + 180), and the
                // arc is the 270°–360° quadrant around the lower right corner.
                lc.Rotate(model.EdgeX.Angle + 180);
                lc += insertPoint;

                var ipLeft = VectorGeo.IntersectionLineCircle(new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2),
                                                              deltaX,
                                                              insertPoint, lc, 270, 360, true);

                if (ipLeft != null)
                {
                    insertPoint.X = ipLeft.X;
                    insertPoint.Y = ipLeft.Y;
                }
                else
                {
                    var ps = new Vector2D(-(model.ColumnBounds.Width / 2 + deltaX), -model.ColumnBounds.Height / 2 - deltaX);  // Systempunkt für ersten Zwischenabstand
                    var pe = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, -model.ColumnBounds.Height / 2 - deltaX);  // Systempunkt für ersten Zwischenabstand
                    insertPoint = VectorGeo.IntersectionLineLine(ps, pe, insertPoint, lc);
                }

                #endregion
            }

            // The right edge element is turned by the edge angle alone, whereas the left one gets
            // 180 + Angle.
            element1_.Rotate(0 + model.EdgeX.Angle);
            element1_.Translate(insertPoint.X, insertPoint.Y);
            element1_.MotionCorridors = motionCorridors;
            element1_.RingNumber = ringNumber;

            arrangement.Elements.Add(element1_);

            if (model.bIsBladeColumn)
            {
                // center
                var deltaY = DeltaYBladeColumn(model);

                // Blade elements on the right side keep the unrotated 0° direction.
                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, -model.ColumnBounds.Height / 2 + deltaY);
                var element_center1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center1.Translate(insertPoint.X, insertPoint.Y);
                element_center1.MotionCorridors = motionCorridors;
                element_center1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center1);

                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + deltaX, model.ColumnBounds.Height / 2 - deltaY);
                var element_center2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center2.Translate(insertPoint.X, insertPoint.Y);
                element_center2.MotionCorridors = motionCorridors;
                element_center2.RingNumber = ringNumber;
                arrangement.Elements.Add(element_center2);
            }
            else AddIntermediateElementsOnColumnToEdge(arrangement, arrangementModel, element1_, element1, 0, motionCorridors, ringNumber);

            arrangement.Elements.Sort();
        }

        /// <summary>
        /// Outer ring at distance (0.3 + 0.5·(ring − 1))·dm from the faces, for example 0.8·dm for
        /// ring 2 and 1.3·dm for ring 3. Corners get side elements 0.5·dm from the ring's corner
        /// instead of a diagonal element.
        /// </summary>
        protected virtual void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var model = arrangementModel.GeometryModel;
            var distanceToColumn = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            double tangentialDistance;
            // The default branch would also cover ring 1, although BuildArrangements_TopEdge calls
            // this method only from ring 2 up.
            switch (ringNumber)
            {
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * model.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * model.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * model.dm;
                    break;
            }

            // Outer rings use the general corridor method, not the column variant used for ring 1.
            var motionCorridors = motionCorridorStrategy.CreateMotionCorridors(model, ringNumber);

            CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, motionCorridors);
            CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, motionCorridors);
            CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, motionCorridors);
        }

        protected virtual void CreateElements_Left(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
            double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var model = arrangementModel.GeometryModel;

            var pStart = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), 0);
            var pEnd = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), model.ColumnBounds.Height / 2);

            var hColumnHalf = model.ColumnBounds.Height / 2;
            var p1edge = new Vector2D(0, hColumnHalf + Math.Abs(model.EdgeX.r));
            var p2edge = new Vector2D(100, hColumnHalf + Math.Abs(model.EdgeX.r));
            p2edge.RotateAt(model.EdgeX.Angle, p1edge);

            var elementEdge = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);

            var distance = DistanceFirstElementFromEdge(elementEdge, model.EdgeX, model.dm);
            elementEdge.Rotate(180 + model.EdgeX.Angle);

            // Edge element position: where the edge line meets the left ring line, moved down by
            // distance.
            var insertPoint = VectorGeo.IntersectionLineLine(pStart, pEnd, p1edge, p2edge) + new Vector2D(0, -distance);

            // Rand schneidet die untere Kante des Rings
            if (insertPoint.Y < -model.ColumnBounds.Height / 2 - distanceToColumn)
            {
                // If that lies below the ring's bottom line, the element is placed where the edge
                // meets that bottom line, then moved distance to the right.
                var ps = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), -model.ColumnBounds.Height / 2 - distanceToColumn);
                var pe = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                insertPoint = VectorGeo.IntersectionLineLine(ps, pe, p1edge, p2edge) + new Vector2D(distance, 0);
            }

            elementEdge.Translate(insertPoint.X, insertPoint.Y);
            elementEdge.MotionCorridors = motionCorridors;
            elementEdge.RingNumber = ringNumber;

            arrangement.Elements.Add(elementEdge);

            insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            var elementCorner = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            elementCorner.Rotate(180);
            // Corner element on the left ring line, 0.5·dm above the ring's lower corner and
            // raised further by its InsertPoint-to-PerimeterPoint1 length, measured after the 180°
            // rotation.
            elementCorner.Translate(insertPoint.X, insertPoint.Y + (elementCorner.PerimeterPoint1 - elementCorner.InsertPoint).Length);
            elementCorner.MotionCorridors = motionCorridors;
            elementCorner.RingNumber = ringNumber;

            arrangement.Elements.Add(elementCorner);

            // On a blade column, intermediates are filled from the edge element to the upper blade
            // element and from the lower blade element to the corner. The span between the two
            // blade elements gets none, and the method returns early.
            if (model.bIsBladeColumn)
            {
                var deltaY = DeltaYBladeColumn(model);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, model.ColumnBounds.Height / 2 - deltaY);
                var element_1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_1.Rotate(180);
                element_1.Translate(insertPoint.X, insertPoint.Y);
                element_1.MotionCorridors = motionCorridors;
                element_1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_1);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm, elementEdge, element_1);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn, -model.ColumnBounds.Height / 2 + deltaY);
                element_1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_1.Rotate(180);
                element_1.Translate(insertPoint.X, insertPoint.Y);
                element_1.MotionCorridors = motionCorridors;
                element_1.RingNumber = ringNumber;

                arrangement.Elements.Add(element_1);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm, element_1, elementCorner);
                return;
            }

            // Without a blade column, the whole side is filled at angle 180, with null passed for
            // both end elements.
            AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber, model.dm, null, null);
        }

        protected virtual void CreateElements_Bottom(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
            double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var model = arrangementModel.GeometryModel;

            var insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 - distanceToColumn + 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            var elementLeft = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            elementLeft.Rotate(270);
            // Left bottom element: 0.5·dm in from the ring's lower left corner plus its own
            // perimeter offset, measured after turning to 270°.
            elementLeft.Translate(insertPoint.X + (elementLeft.PerimeterPoint1 - elementLeft.InsertPoint).Length, insertPoint.Y);
            elementLeft.MotionCorridors = motionCorridors;
            elementLeft.RingNumber = ringNumber;

            arrangement.Elements.Add(elementLeft);

            insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn - 0.5 * model.dm, -model.ColumnBounds.Height / 2 - distanceToColumn);
            var elementRight = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            elementRight.Rotate(270);
            elementRight.Translate(insertPoint.X - (elementRight.PerimeterPoint1 - elementRight.InsertPoint).Length, insertPoint.Y);
            elementRight.MotionCorridors = motionCorridors;
            elementRight.RingNumber = ringNumber;

            arrangement.Elements.Add(elementRight);

            // On a blade column along X, intermediates are filled only between each end element
            // and its nearer blade element; the middle gets at most the two extra elements below.
            if (model.aIsBladeColumn)
            {
                // center
                var deltaXBladeColumn = DeltaXBladeColumn(model);

                insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 + deltaXBladeColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                var element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center.Rotate(270);
                element_center.Translate(insertPoint.X, insertPoint.Y);
                element_center.MotionCorridors = motionCorridors;
                element_center.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm, elementLeft, element_center);

                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 - deltaXBladeColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center.Rotate(270);
                element_center.Translate(insertPoint.X, insertPoint.Y);
                element_center.MotionCorridors = motionCorridors;
                element_center.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm, element_center, elementRight);

                var columnX1 = x1(model);
                // The threshold uses TangentialDistanceFactor_Ring1 for every outer ring, while st
                // is used only for the filled spans.
                if ((columnX1 / 2d - deltaXBladeColumn) > arrangementModel.TangentialDistanceFactor_Ring1 * model.dm + 0.001)
                {
                    insertPoint = new Vector2D(-model.ColumnBounds.Width / 2 + deltaXBladeColumn + (columnX1 / 2 - deltaXBladeColumn) / 2, -model.ColumnBounds.Height / 2 - distanceToColumn);
                    element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    element_center.Rotate(270);
                    element_center.Translate(insertPoint.X, insertPoint.Y);
                    element_center.MotionCorridors = motionCorridors;
                    element_center.RingNumber = ringNumber;

                    arrangement.Elements.Add(element_center);

                    insertPoint = new Vector2D(model.ColumnBounds.Width / 2 - deltaXBladeColumn - (columnX1 / 2 - deltaXBladeColumn) / 2, -model.ColumnBounds.Height / 2 - distanceToColumn);
                    element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                    element_center.Rotate(270);
                    element_center.Translate(insertPoint.X, insertPoint.Y);
                    element_center.MotionCorridors = motionCorridors;
                    element_center.RingNumber = ringNumber;

                    arrangement.Elements.Add(element_center);
                }
            }
            else AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber, model.dm, null, null);
        }

        protected virtual void CreateElements_Right(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber,
            double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var model = arrangementModel.GeometryModel;

            var insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn + 0.5 * model.dm);
            var elementCorner = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            // On the right side the corner element is added first and stays unrotated, while the
            // left side adds the edge element first.
            elementCorner.Translate(insertPoint.X, insertPoint.Y + (elementCorner.PerimeterPoint1 - elementCorner.InsertPoint).Length);
            elementCorner.MotionCorridors = motionCorridors;
            elementCorner.RingNumber = ringNumber;

            arrangement.Elements.Add(elementCorner);

            var pStart = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, 0);
            var pEnd = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2);

            var hColumnHalf = model.ColumnBounds.Height / 2;
            var p1edge = new Vector2D(0, hColumnHalf + Math.Abs(model.EdgeX.r));
            var p2edge = new Vector2D(100, hColumnHalf + Math.Abs(model.EdgeX.r));
            p2edge.RotateAt(model.EdgeX.Angle, p1edge);

            var elementEdge = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);

            var distance = DistanceFirstElementFromEdge(elementEdge, model.EdgeX, model.dm);

            insertPoint = VectorGeo.IntersectionLineLine(pStart, pEnd, p1edge, p2edge) + new Vector2D(0, -distance);

            // Rand schneidet die untere Kante des Rings
            if (insertPoint.Y < -model.ColumnBounds.Height / 2 - distanceToColumn)
            {
                var ps = new Vector2D(-(model.ColumnBounds.Width / 2 + distanceToColumn), -model.ColumnBounds.Height / 2 - distanceToColumn);
                var pe = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 - distanceToColumn);
                // When the edge meets the bottom line instead, the element moves distance to the
                // left of that crossing.
                insertPoint = VectorGeo.IntersectionLineLine(ps, pe, p1edge, p2edge) - new Vector2D(distance, 0);
            }

            // A fresh element is placed here; the instance created above only served to obtain
            // distance.
            elementEdge = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
            elementEdge.Rotate(0 + model.EdgeX.Angle);
            elementEdge.Translate(insertPoint.X, insertPoint.Y);
            elementEdge.MotionCorridors = motionCorridors;
            elementEdge.RingNumber = ringNumber;

            arrangement.Elements.Add(elementEdge);

            // On a blade column, the filled spans run from the corner to the lower blade element
            // and from the upper blade element to the edge element, and the method returns early.
            if (model.bIsBladeColumn)
            {
                // center
                var deltaY = DeltaYBladeColumn(model);

                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, -model.ColumnBounds.Height / 2 + deltaY);
                var element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center.Translate(insertPoint.X, insertPoint.Y);
                element_center.MotionCorridors = motionCorridors;
                element_center.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, elementCorner, element_center);

                insertPoint = new Vector2D(model.ColumnBounds.Width / 2 + distanceToColumn, model.ColumnBounds.Height / 2 - deltaY);
                element_center = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, model.dm);
                element_center.Translate(insertPoint.X, insertPoint.Y);
                element_center.MotionCorridors = motionCorridors;
                element_center.RingNumber = ringNumber;

                arrangement.Elements.Add(element_center);
                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, element_center, elementEdge);
                return;
            }

            AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber, model.dm, null, null);
        }

        /// <summary>
        /// Bauen der Anordnungen für eine Randstütze mit unterem Rand.<br />
        /// Die Anordnung für den oberen Rand wird am Ursprung gespiegelt, sodass der Rand unten liegt.
        /// </summary>
        /// <param name="arrangementModel"></param>
        /// <param name="arrangement"></param>
        private void BuildArrangements_EdgeBottom(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // Anordnung für die Oberkante
            BuildArrangements_TopEdge(arrangementModel, arrangement);

            // The matrix (−1, 0, 0, −1) turns every point 180° about the column centre, moving the
            // edge from above to below. Insert points, directions and motion corridors all get
            // this same matrix, and each element is refreshed after both of its vectors are
            // transformed.
            var transform = new Matrix(-1, 0, 0, -1, 0, 0);

            foreach (var element in arrangement.Elements)
            {
                Extensions.TransformVector2D(transform, element.InsertPoint);
                Extensions.TransformVector2D(transform, (Vector2D)element.Direction);

                element.Refresh();
            }

            motionCorridorStrategy.TransformMotionCorridors(transform, arrangement);
        }


        /// <summary>
        /// Presents the Y edge as an X edge by temporarily rewriting the geometry model. EdgeY
        /// moves to EdgeX, the bounds' width and height trade places, x/x1 trade with y/y1, and the
        /// two blade flags swap. BuildArrangements_TopEdge then builds in this swapped frame.
        /// </summary>
        protected virtual void BuildArrangements_EdgeLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            var model = arrangementModel.GeometryModel;

            var edgeX = model.EdgeY;
            model.EdgeX = edgeX;
            model.EdgeY = null;

            var columnBounds_Old = model.ColumnBounds;
            // The new bounds keep the column centred on the origin: a 400 × 200 column becomes X
            // −100, Y −200, width 200, height 400.
            var columnBounds_ = new RectangleF(-model.ColumnBounds.Height / 2, -model.ColumnBounds.Width / 2, model.ColumnBounds.Height, model.ColumnBounds.Width);
            model.ColumnBounds = columnBounds_;


            // The size values are taken from the model itself when it is a rectangle model,
            // otherwise from the BaseModel of its IPerimeterModel_HDBZ_ua form.
            var baseModel = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            var x = baseModel.x;
            var x1 = baseModel.x1;

            baseModel.x = baseModel.y;
            baseModel.x1 = baseModel.y1;
            baseModel.y = x;
            baseModel.y1 = x1;

            var bB = model.aIsBladeColumn;
            model.aIsBladeColumn = model.bIsBladeColumn;
            model.bIsBladeColumn = bB;

            BuildArrangements_TopEdge(arrangementModel, arrangement);

            // Every swapped value is restored right after the build, so the model held by
            // arrangementModel keeps its own orientation. bB still holds the original
            // aIsBladeColumn, which the flag restore below relies on.
            model.EdgeX = null;
            model.EdgeY = edgeX;

            baseModel.y = baseModel.x;
            baseModel.y1 = baseModel.x1;
            baseModel.x = x;
            baseModel.x1 = x1;

            model.ColumnBounds = columnBounds_Old;

            model.bIsBladeColumn = model.aIsBladeColumn;
            model.aIsBladeColumn = bB;

            // WPF Matrix.Rotate(90) maps (0, 1) to (−1, 0), so the top-edge layout turns onto the
            // left side.
            var transform = new Matrix();
            transform.Rotate(90);

            foreach (var element in arrangement.Elements)
            {
                Extensions.TransformVector2D(transform, element.InsertPoint);
                Extensions.TransformVector2D(transform, (Vector2D)element.Direction);

                element.Refresh();
            }

            motionCorridorStrategy.TransformMotionCorridors(transform, arrangement);
        }

        protected virtual void BuildArrangements_EdgeRight(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // Same temporary swap and restore as in BuildArrangements_EdgeLeft; only the final
            // transformation differs.
            var model = arrangementModel.GeometryModel;

            var edgeX = model.EdgeY;
            model.EdgeX = edgeX;
            model.EdgeY = null;

            var columnBounds_Old = model.ColumnBounds;
            var columnBounds_ = new RectangleF(-model.ColumnBounds.Height / 2, -model.ColumnBounds.Width / 2, model.ColumnBounds.Height, model.ColumnBounds.Width);
            model.ColumnBounds = columnBounds_;


            var baseModel = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            var x = baseModel.x;
            var x1 = baseModel.x1;

            baseModel.x = baseModel.y;
            baseModel.x1 = baseModel.y1;
            baseModel.y = x;
            baseModel.y1 = x1;

            var bB = model.aIsBladeColumn;
            model.aIsBladeColumn = model.bIsBladeColumn;
            model.bIsBladeColumn = bB;

            BuildArrangements_TopEdge(arrangementModel, arrangement);

            model.EdgeX = null;
            model.EdgeY = edgeX;

            baseModel.y = baseModel.x;
            baseModel.y1 = baseModel.x1;
            baseModel.x = x;
            baseModel.x1 = x1;

            model.ColumnBounds = columnBounds_Old;

            model.bIsBladeColumn = model.aIsBladeColumn;
            model.aIsBladeColumn = bB;

            var transform = new Matrix();
            transform.Rotate(90);
            // The 90° rotation combined with the point reflection gives 270° in total, mapping (0,
            // 1) to (1, 0), which puts the edge on the right side.
            transform = new Matrix(-1, 0, 0, -1, 0, 0) * transform;

            foreach (var element in arrangement.Elements)
            {
                Extensions.TransformVector2D(transform, element.InsertPoint);
                Extensions.TransformVector2D(transform, (Vector2D)element.Direction);

                element.Refresh();
            }

            motionCorridorStrategy.TransformMotionCorridors(transform, arrangement);
        }
    }
}
