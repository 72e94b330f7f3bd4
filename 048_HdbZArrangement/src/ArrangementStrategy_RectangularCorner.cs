using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;
using System;
using System.Linq;


namespace HdbZ.Arrangement
{
    /// <summary>
    /// Produces something only for corner geometry; for any other EdgeType BuildArrangements adds
    /// no arrangement.
    /// </summary>
    internal class ArrangementStrategy_RectangularCorner : ArrangementStrategy_Base
    {
        /// <summary>
        /// Keeps the corridor strategy that supplies each ring's motion corridors and later applies
        /// the corner matrices to them.
        /// </summary>
        public ArrangementStrategy_RectangularCorner(MotionCorridorStrategy_Base motionCorridorStrategy)
        {
            this.motionCorridorStrategy = motionCorridorStrategy;
        }

        /// <summary>
        /// Picks the layout from the sign pair of the two edge directions: X+/Y− is top-left, X+/Y+
        /// top-right, X−/Y− bottom-left and X−/Y+ bottom-right. The new arrangement is added before
        /// this choice, so if no case matches, for example because an edge is null, it stays in
        /// Arrangements empty.
        /// </summary>
        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {


            var perimeterModel = arrangementModel.GeometryModel;

            if (perimeterModel == null)
            {
                return;
            }

            if (perimeterModel.EdgeType != EEdgeType.Corner)
            {
                return;
            }

            Arrangement arrangement = new Arrangement();

            Arrangements.Add(arrangement);

            if (perimeterModel.EdgeX != null && perimeterModel.EdgeY != null && perimeterModel.EdgeX.Direction == EMathDirection.Positive && perimeterModel.EdgeY.Direction == EMathDirection.Negative)
            {
                BuildArrangements_CornerTopLeft(arrangementModel, arrangement);
                // Sorting is needed because the fill helpers insert each new element directly
                // after a fixed anchor, which leaves those elements in reverse order in the list.
                arrangement.Elements.Sort();
                return;
            }

            if (perimeterModel.EdgeX != null && perimeterModel.EdgeY != null && perimeterModel.EdgeX.Direction == EMathDirection.Positive && perimeterModel.EdgeY.Direction == EMathDirection.Positive)
            {
                BuildArrangements_CornerTopRight(arrangementModel, arrangement);
                arrangement.Elements.Sort();
                return;
            }

            if (perimeterModel.EdgeY != null && perimeterModel.EdgeX != null && perimeterModel.EdgeX.Direction == EMathDirection.Negative && perimeterModel.EdgeY.Direction == EMathDirection.Negative)
            {
                BuildArrangements_CornerBottomLeft(arrangementModel, arrangement);
                arrangement.Elements.Sort();
                return;
            }

            if (perimeterModel.EdgeY != null && perimeterModel.EdgeX != null && perimeterModel.EdgeX.Direction == EMathDirection.Negative && perimeterModel.EdgeY.Direction == EMathDirection.Positive)
            {
                BuildArrangements_CornerBottomRight(arrangementModel, arrangement);
                arrangement.Elements.Sort();
                return;
            }

        }



        /// <summary>
        /// Ring 1 touches the column and gets the diagonal corner element; rings 2 to RingCount use
        /// the frame layout, and a RingCount below 2 builds ring 1 only. Elements placed beyond
        /// either edge are removed last, after all rings exist.
        /// </summary>
        protected virtual void BuildArrangements_CornerTopLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            CreateRingOnColumn(arrangementModel, arrangement);

            for (int i = 2; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arrangement, i);
            }

            DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            DeleteElementsOutside_EdgeY(arrangementModel, arrangement);


        }

        /// <summary>
        /// Builds the ring touching the column with corridors from CreateMotionCorridorsOnColumn.
        /// It sets three anchors, where the bottom side meets EdgeY's axis, diagonally off the
        /// column's bottom-right corner, and where the right side meets EdgeX's axis, then fills
        /// both straight sides via AddIntermediateElementsOnColumnToEdge.
        /// </summary>
        protected virtual void CreateRingOnColumn(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber = 1)
        {
            var perimeterModel = arrangementModel.GeometryModel;

            // Gap from column face to ring line: ring 1 gives 0.3·dm, ring 2 gives 0.8·dm, ring 3
            // gives 1.3·dm.
            double frameSpace = (0.3 + 0.5 * (ringNumber - 1)) * perimeterModel.dm;


            var motionCorridor = motionCorridorStrategy.CreateMotionCorridorsOnColumn(perimeterModel, ringNumber);

            var vectorDir1 = new Vector2D(frameSpace, 0);
            // vectorPos1 and vectorPos2 span the horizontal frame line below the column, y = −(H/2
            // + frameSpace).
            var vectorPos1 = new Vector2D(0, -(perimeterModel.ColumnBounds.Height / 2 + frameSpace));
            var vectorPos2 = new Vector2D(-perimeterModel.ColumnBounds.Width / 2, -(perimeterModel.ColumnBounds.Height / 2 + frameSpace));
            double offCol = perimeterModel.ColumnBounds.Width / 2;
            // EdgeY's axis starts as the vertical line x = −(W/2 + |r|) through two points 100
            // units apart; it is then turned by EdgeY.Angle about pointAxis1 so a slanted edge is
            // followed.
            var pointAxis1 = new Vector2D(-(offCol + Math.Abs(perimeterModel.EdgeY.r)), 0);
            var pointAxis2 = new Vector2D(-(offCol + Math.Abs(perimeterModel.EdgeY.r)), 100);
            pointAxis2.RotateAt(perimeterModel.EdgeY.Angle, pointAxis1);


            IHDBZPosition hdbzPos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);

            // Both edge offsets are taken while the element still has its factory orientation and
            // position; it is rotated only afterwards.
            double offsetElementToCorner = DistanceFirstElementFromEdge(hdbzPos, perimeterModel.EdgeY, perimeterModel.dm);
            double offsetElementToCorner1 = DistanceFirstElementFromEdge(hdbzPos, perimeterModel.EdgeX, perimeterModel.dm);

            hdbzPos.Rotate(270 + perimeterModel.EdgeY.Angle);


            // First anchor: where the bottom frame line crosses EdgeY's axis, moved right along
            // that line by the edge offset.
            var vectorCorner = VectorGeo.IntersectionLineLine(vectorPos1, vectorPos2, pointAxis1, pointAxis2) + new Vector2D(offsetElementToCorner, 0);

            // If that point lies past the frame's right side, the anchor is taken instead where
            // the right frame line x = W/2 + frameSpace meets the axis, moved up by the same
            // offset.
            if (vectorCorner.X > perimeterModel.ColumnBounds.Width / 2 + frameSpace)
            {
                var vectorCorner1 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, -perimeterModel.ColumnBounds.Height / 2 - frameSpace);
                var vectorCorner2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, perimeterModel.ColumnBounds.Height / 2 + frameSpace);


                vectorCorner = VectorGeo.IntersectionLineLine(vectorCorner1, vectorCorner2, pointAxis1, pointAxis2) + new Vector2D(0, offsetElementToCorner);
            }
            hdbzPos.Translate(vectorCorner.X, vectorCorner.Y);
            hdbzPos.MotionCorridors = motionCorridor;
            (hdbzPos as ISimpleHDBZPosition).RingNumber = ringNumber;


            arrangement.Elements.Add(hdbzPos);


            // vectorDir1 has length frameSpace; turned by 315° it runs at 45° to both sides, so
            // for ring 1 the corner element sits 0.3·dm diagonally off the column's bottom-right
            // corner.
            vectorDir1.Rotate(315);

            vectorCorner = new Vector2D(perimeterModel.ColumnBounds.Width / 2, -perimeterModel.ColumnBounds.Height / 2) + vectorDir1;

            IHDBZPosition hdbzPos1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
            hdbzPos1.Rotate(315);
            hdbzPos1.Translate(vectorCorner.X, vectorCorner.Y);
            hdbzPos1.MotionCorridors = motionCorridor;
            (hdbzPos1 as ISimpleHDBZPosition).RingNumber = ringNumber;

            arrangement.Elements.Add(hdbzPos1);

            // Fills the bottom side, with elements turned to 270°, between the column and the
            // EdgeY anchor.
            AddIntermediateElementsOnColumnToEdge(arrangement, arrangementModel, hdbzPos, hdbzPos1, 270, motionCorridor, ringNumber);


            /// second part


            var vectorDir2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, 0);
            // Second side: vectorDir2 and vectorPos2 span the vertical frame line right of the
            // column, x = W/2 + frameSpace.
            vectorPos2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, perimeterModel.ColumnBounds.Height / 2);

            double offCol2 = perimeterModel.ColumnBounds.Height / 2;
            // EdgeX's axis starts as the horizontal line y = H/2 + |r| and is turned by
            // EdgeX.Angle about pointAxis1.
            pointAxis1 = new Vector2D(0, offCol2 + Math.Abs(perimeterModel.EdgeX.r));
            pointAxis2 = new Vector2D(100, offCol2 + Math.Abs(perimeterModel.EdgeX.r));
            pointAxis2.RotateAt(perimeterModel.EdgeX.Angle, pointAxis1);


            // Third anchor: where the right frame line meets EdgeX's axis, moved down by EdgeX's
            // offset. If that falls below the bottom frame line, it is taken on the bottom line
            // instead and moved left.
            vectorCorner = VectorGeo.IntersectionLineLine(vectorDir2, vectorPos2, pointAxis1, pointAxis2) + new Vector2D(0, -offsetElementToCorner1);

            if (vectorCorner.Y < -perimeterModel.ColumnBounds.Height / 2 - frameSpace)
            {
                var vectorCorner1 = new Vector2D(-(perimeterModel.ColumnBounds.Width / 2 + frameSpace), -perimeterModel.ColumnBounds.Height / 2 - frameSpace);
                var vectorCorner2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, -perimeterModel.ColumnBounds.Height / 2 - frameSpace);


                vectorCorner = VectorGeo.IntersectionLineLine(vectorCorner1, vectorCorner2, pointAxis1, pointAxis2) - new Vector2D(offsetElementToCorner1, 0);
            }

            var hdbzPos2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
            hdbzPos2.Rotate(0 + perimeterModel.EdgeX.Angle);
            hdbzPos2.Translate(vectorCorner.X, vectorCorner.Y);
            hdbzPos2.MotionCorridors = motionCorridor;
            (hdbzPos2 as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(hdbzPos2);

            // Fills the right side with angle 0, between the column and the EdgeX anchor.
            AddIntermediateElementsOnColumnToEdge(arrangement, arrangementModel, hdbzPos2, hdbzPos1, 0, motionCorridor, ringNumber);
        }

        /// <summary>
        /// Places n evenly spaced elements between element1 and element2 along the main axis of
        /// their separation; the target gap st is the ring's factor times dm, and rings 4 and above
        /// share one factor. An end not on the base line is diagonal: the start moves (f − f/√2)·dm
        /// along angle, with f = 0.3 + 0.5·(ring − 1), which is about 0.088·dm for ring 1.
        /// </summary>
        protected void AddIntermediateElementsOnColumn(Arrangement arrangement, IArrangementModel arrangementModel, IHDBZPosition element1, IHDBZPosition element2, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, bool leftOnBaseLine, bool rightOnBaseLine, int ringNumber)
        {

            var perimeterModel = arrangementModel.GeometryModel;

            double st;

            switch (ringNumber)
            {
                case 1:
                    st = arrangementModel.TangentialDistanceFactor_Ring1 * perimeterModel.dm;
                    break;

                case 2:
                    st = arrangementModel.TangentialDistanceFactor_Ring2 * perimeterModel.dm;
                    break;

                case 3:
                    st = arrangementModel.TangentialDistanceFactor_Ring3 * perimeterModel.dm;
                    break;

                default:
                    st = arrangementModel.TangentialDistanceFactor_Ring4n * perimeterModel.dm;
                    break;
            }

            var startPoint = element1.InsertPoint;


            if (!leftOnBaseLine)
            {
                var vector = new Vector2D((0.3 + 0.5 * (ringNumber - 1) - (0.3 + 0.5 * (ringNumber - 1)) / Math.Sqrt(2)) * perimeterModel.dm, 0);
                vector.Rotate(angle);

                startPoint = element1.InsertPoint + vector;


            }

            var vectorVL = element2.InsertPoint - element1.InsertPoint;

            // Only the larger component is kept, so a slight offset between the two anchors does
            // not tilt the row: (3, 0.2) becomes (3, 0).
            vectorVL = Math.Abs(vectorVL.X) > Math.Abs(vectorVL.Y) ? new Vector2D(vectorVL.X, 0) : new Vector2D(0, vectorVL.Y);



            var length = vectorVL.Length;

            // Number of whole st gaps, with 0.1 of tolerance against rounding: length 3 and st 1
            // give n = 3 elements and n + 1 = 4 equal gaps.
            int n = (int)Math.Truncate((length + 0.1) / st);

            // Counts the ends, from 0 to 2, that are not on the base line; their gaps run
            // diagonally and are shortened along the axis by cos(teta).
            int arcCount = 2;

            if (leftOnBaseLine)
            {
                arcCount--;
            }

            if (rightOnBaseLine)
            {
                arcCount--;
            }

            double teta;

            double stNew = GetSameSpacingsOnColumn(length, (0.3 - (0.3) / Math.Sqrt(2)) * perimeterModel.dm, n + 1, out teta, arcCount);

            // If the equal gaps still come out wider than st by more than 0.01, one more element
            // is added and the spacing is recomputed once.
            if (stNew > st + 0.01)
            {
                n++;

                stNew = GetSameSpacingsOnColumn(length, (0.3 - (0.3) / Math.Sqrt(2)) * perimeterModel.dm, n + 1, out teta, arcCount);
            }

            vectorVL.Normalize();

            var vectorFirst =
                new Vector2D(vectorVL);

            vectorVL = vectorVL * stNew;

            if (leftOnBaseLine)
            {
                vectorFirst *= stNew;
            }
            else
            {
                // A diagonal start needs only the along-axis share of one gap, stNew·cos(teta).
                vectorFirst *= (stNew * Math.Cos(teta));
            }

            for (int i = 0; i < n; i++)
            {
                IHDBZPosition newHdbzPosition = ProductFactory.CreateHdbZPosition(element1.Element.Name, perimeterModel.dm);
                newHdbzPosition.Rotate(angle);

                // Each element is placed from the previous one: the first by vectorFirst, every
                // later one by a full stNew step.
                var vectorHelp = i == 0 ? (startPoint + vectorFirst) : (startPoint + vectorVL);

                newHdbzPosition.Translate(vectorHelp.X, vectorHelp.Y);

                newHdbzPosition.MotionCorridors = motionCorridors;
                (newHdbzPosition as ISimpleHDBZPosition).RingNumber = ringNumber;

                // Every insert goes directly after element1, so these elements sit in reverse
                // order until BuildArrangements sorts.
                arrangement.Elements.Insert(arrangement.Elements.IndexOf(element1) + 1, newHdbzPosition);
                startPoint = newHdbzPosition.InsertPoint;
            }

        }

        /// <summary>
        /// Fills a straight side between the column face and an edge anchor using
        /// ElementsNextToColumnStrategy. An angle near 0 means the vertical right side, where
        /// positions vary in y at the anchor's x; any other angle means the bottom side, where they
        /// vary in x at the anchor's y. Here the ring factor is passed without multiplying by dm,
        /// and dm is given separately.
        /// </summary>
        protected void AddIntermediateElementsOnColumnToEdge(Arrangement arrangement, IArrangementModel arrangementModel, IHDBZPosition elementToEdge, IHDBZPosition elementDiagonal, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber)
        {
            var perimeterModel = arrangementModel.GeometryModel;

            double stmin;

            switch (ringNumber)
            {
                case 1:
                    stmin = arrangementModel.TangentialDistanceFactor_Ring1;
                    break;

                case 2:
                    stmin = arrangementModel.TangentialDistanceFactor_Ring2;
                    break;

                case 3:
                    stmin = arrangementModel.TangentialDistanceFactor_Ring3;
                    break;

                default:
                    stmin = arrangementModel.TangentialDistanceFactor_Ring4n;
                    break;
            }

            // Distance of this ring from the column, by the same frameSpace formula the ring
            // builders use.
            double bottomDistance = (0.3 + 0.5 * (ringNumber - 1)) * perimeterModel.dm;


            // Length from column face to anchor: on the right side the anchor's Y minus H/2, on
            // the bottom side −W/2 minus the anchor's X; for example, W 0.4 and anchor X −0.9 give
            // 0.7.
            double length = Math.Abs(angle) < 0.1 ? elementToEdge.InsertPoint.Y - arrangementModel.GeometryModel.ColumnBounds.Height / 2 : -arrangementModel.GeometryModel.ColumnBounds.Width / 2 - elementToEdge.InsertPoint.X;

            ElementsNextToColumnStrategy elementsHandling = new ElementsNextToColumnStrategy(Math.Abs(angle) < 0.1 ? arrangementModel.GeometryModel.ColumnBounds.Height : arrangementModel.GeometryModel.ColumnBounds.Width, arrangementModel.GeometryModel.dm, length, stmin, bottomDistance);
            elementsHandling.Calculate();

            for (int i = 0; i < elementsHandling.InsertValues.Count; i++)
            {
                IHDBZPosition newHdbzPosition = ProductFactory.CreateHdbZPosition(elementToEdge.Element.Name, perimeterModel.dm);
                newHdbzPosition.Rotate(angle);

                if (Math.Abs(angle) < 0.1)
                {

                    newHdbzPosition.Translate(elementToEdge.InsertPoint.X, elementsHandling.InsertValues[i]);
                }
                else
                {
                    // On the bottom side the values are negated, because that side runs toward
                    // negative x.
                    newHdbzPosition.Translate(-elementsHandling.InsertValues[i], elementToEdge.InsertPoint.Y);

                }

                newHdbzPosition.MotionCorridors = motionCorridors;
                (newHdbzPosition as ISimpleHDBZPosition).RingNumber = ringNumber;

                // Each insert goes right after the anchor, which reverses these elements' order
                // until the final sort.
                arrangement.Elements.Insert(arrangement.Elements.IndexOf(elementToEdge) + 1, newHdbzPosition);
            }

        }

        /// <summary>
        /// Uses bisection over angles in (0, π/2) to find the common gap k for n gaps over length
        /// l, where arcCount end gaps are diagonal with cross rise h. It solves h/sin a = l/(n −
        /// arcCount + arcCount·cos a), which means (n − arcCount)·k + arcCount·k·cos a = l. With
        /// arcCount 0, l 2 and n 4 it returns 0.5.
        /// </summary>
        private double GetSameSpacingsOnColumn(double l, double h, int n, out double angle, int arcCount)
        {
            double minAngle = 0;
            double maxAngle = Math.PI / 2;
            angle = (maxAngle - minAngle) / 2 + minAngle;

            // At least two gaps keep the denominator positive for any arcCount from 0 to 2.
            n = Math.Max(n, 2);

            do
            {
                double resultK = h / Math.Sin(angle);
                double resultSt = l / (n - arcCount + arcCount * Math.Cos(angle));


                // As a grows, h/sin a falls and the right side rises, so a short diagonal lowers
                // the upper bound and anything else raises the lower one. Each pass halves the
                // interval, and about 18 passes reach 1e-5. With no crossing in range, the search
                // runs to an end; if h exceeds every straight gap, it nears π/2 and returns about
                // h.
                if (resultK < resultSt)
                {
                    maxAngle = angle;
                    angle = angle - (angle - minAngle) / 2;
                }
                else
                {
                    minAngle = angle;
                    angle = (maxAngle - angle) / 2 + angle;
                }


            } while (Math.Abs(maxAngle - minAngle) > 0.00001);

            return h / Math.Sin(angle);
        }

        /// <summary>
        /// Builds one outer ring on the frame line at frameSpace from the column, with corridors
        /// from CreateMotionCorridors. Unlike ring 1, it has no diagonal element: the corner gets
        /// two elements half a dm back from the frame corner, one on each side. A ringNumber of 1
        /// would fall into the ring-4-and-above factor here.
        /// </summary>
        protected virtual void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var perimeterModel = arrangementModel.GeometryModel;

            double frameSpace = (0.3 + 0.5 * (ringNumber - 1)) * perimeterModel.dm;

            double st;

            switch (ringNumber)
            {
                case 2:
                    st = arrangementModel.TangentialDistanceFactor_Ring2 * perimeterModel.dm;
                    break;

                case 3:
                    st = arrangementModel.TangentialDistanceFactor_Ring3 * perimeterModel.dm;
                    break;

                default:
                    st = arrangementModel.TangentialDistanceFactor_Ring4n * perimeterModel.dm;
                    break;
            }



            var motionCorridor = motionCorridorStrategy.CreateMotionCorridors(perimeterModel, ringNumber);


            var vectorPos1 = new Vector2D(0, -(perimeterModel.ColumnBounds.Height / 2 + frameSpace));
            var vectorPos2 = new Vector2D(-perimeterModel.ColumnBounds.Width / 2, -(perimeterModel.ColumnBounds.Height / 2 + frameSpace));

            double offCol = perimeterModel.ColumnBounds.Width / 2;

            var pointAxis1 = new Vector2D(-(offCol + Math.Abs(perimeterModel.EdgeY.r)), 0);
            var pointAxis2 = new Vector2D(-(offCol + Math.Abs(perimeterModel.EdgeY.r)), 100);
            pointAxis2.RotateAt(perimeterModel.EdgeY.Angle, pointAxis1);


            IHDBZPosition hdbzPos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);

            double offsetElementToCorner = DistanceFirstElementFromEdge(hdbzPos, perimeterModel.EdgeY, perimeterModel.dm);
            double offsetElementToCorner1 = DistanceFirstElementFromEdge(hdbzPos, perimeterModel.EdgeX, perimeterModel.dm);

            hdbzPos.Rotate(270 + perimeterModel.EdgeY.Angle);


            var vectorCorner = VectorGeo.IntersectionLineLine(vectorPos1, vectorPos2, pointAxis1, pointAxis2) + new Vector2D(offsetElementToCorner, 0);

            if (vectorCorner.X > perimeterModel.ColumnBounds.Width / 2 + frameSpace)
            {
                var vectorCorner1 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, -perimeterModel.ColumnBounds.Height / 2 - frameSpace);
                var vectorCorner2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, perimeterModel.ColumnBounds.Height / 2 + frameSpace);


                vectorCorner = VectorGeo.IntersectionLineLine(vectorCorner1, vectorCorner2, pointAxis1, pointAxis2) + new Vector2D(0, offsetElementToCorner);
            }
            hdbzPos.Translate(vectorCorner.X, vectorCorner.Y);
            hdbzPos.MotionCorridors = motionCorridor;
            (hdbzPos as ISimpleHDBZPosition).RingNumber = ringNumber;


            arrangement.Elements.Add(hdbzPos);

            // Bottom-side end near the frame corner: dm/2 short of it, then moved left after the
            // 270° turn by the element's insert-to-PerimeterPoint1 distance.
            vectorCorner = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace - 1 / 2d * arrangementModel.GeometryModel.dm, -perimeterModel.ColumnBounds.Height / 2 - frameSpace); 

            hdbzPos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
            hdbzPos.Rotate(270);
            hdbzPos.Translate(vectorCorner.X - (hdbzPos.PerimeterPoint1 - hdbzPos.InsertPoint).Length, vectorCorner.Y);
            hdbzPos.MotionCorridors = motionCorridor;
            (hdbzPos as ISimpleHDBZPosition).RingNumber = ringNumber;


            arrangement.Elements.Add(hdbzPos);


            // Each side's two end anchors are the last two elements added before
            // AddIntermediateElements runs; no end elements are passed, and the fill gap is st.
            AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridor, ringNumber, perimeterModel.dm);

            // Right-side end: dm/2 above the frame corner, left unrotated and moved up by the same
            // PerimeterPoint1 distance.
            vectorCorner = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, -perimeterModel.ColumnBounds.Height / 2 - frameSpace + 1 / 2d * arrangementModel.GeometryModel.dm);

            hdbzPos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);

            hdbzPos.Translate(vectorCorner.X, vectorCorner.Y + (hdbzPos.PerimeterPoint1 - hdbzPos.InsertPoint).Length);
            hdbzPos.MotionCorridors = motionCorridor;
            (hdbzPos as ISimpleHDBZPosition).RingNumber = ringNumber;


            arrangement.Elements.Add(hdbzPos);


            var vectorPos2_1 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, 0);
            vectorPos2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, perimeterModel.ColumnBounds.Height / 2);

            double offCol2 = perimeterModel.ColumnBounds.Height / 2;
            pointAxis1 = new Vector2D(0, offCol2 + Math.Abs(perimeterModel.EdgeX.r));
            pointAxis2 = new Vector2D(100, offCol2 + Math.Abs(perimeterModel.EdgeX.r));
            pointAxis2.RotateAt(perimeterModel.EdgeX.Angle, pointAxis1);


            // The EdgeX anchor is found as in CreateRingOnColumn, with the same fallback onto the
            // bottom frame line.
            vectorCorner = VectorGeo.IntersectionLineLine(vectorPos2_1, vectorPos2, pointAxis1, pointAxis2) + new Vector2D(0, -offsetElementToCorner1);

            if (vectorCorner.Y < -perimeterModel.ColumnBounds.Height / 2 - frameSpace)
            {
                var vectorCorner1 = new Vector2D(-(perimeterModel.ColumnBounds.Width / 2 + frameSpace), -perimeterModel.ColumnBounds.Height / 2 - frameSpace);
                var vectorCorner2 = new Vector2D(perimeterModel.ColumnBounds.Width / 2 + frameSpace, -perimeterModel.ColumnBounds.Height / 2 - frameSpace);


                vectorCorner = VectorGeo.IntersectionLineLine(vectorCorner1, vectorCorner2, pointAxis1, pointAxis2) - new Vector2D(offsetElementToCorner1, 0);
            }

            hdbzPos = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, perimeterModel.dm);
            hdbzPos.Rotate(0 + perimeterModel.EdgeX.Angle);
            hdbzPos.Translate(vectorCorner.X, vectorCorner.Y);
            hdbzPos.MotionCorridors = motionCorridor;
            (hdbzPos as ISimpleHDBZPosition).RingNumber = ringNumber;
            arrangement.Elements.Add(hdbzPos);

            // Fills the right side at angle 0 between the two anchors just added.
            AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridor, ringNumber, perimeterModel.dm);

        }

        /// <summary>
        /// Top-right is the top-left layout mirrored in x. A mirror reverses the sense of rotation,
        /// so both edge angles are negated before the build and restored after it; an edge at angle
        /// a is built at −a and lands back at a.
        /// </summary>
        private void BuildArrangements_CornerTopRight(IArrangementModel arrangementModel, Arrangement arrangement)
        {


            var perimeterModel = arrangementModel.GeometryModel;
            perimeterModel.EdgeX.Angle *= -1;
            perimeterModel.EdgeY.Angle *= -1;

            BuildArrangements_CornerTopLeft(arrangementModel, arrangement);

            perimeterModel.EdgeX.Angle *= -1;
            perimeterModel.EdgeY.Angle *= -1;

            // (−1,0,0,1,0,0) maps (x, y) to (−x, y). It is applied to each insert point and
            // direction, each element is refreshed, and the same matrix goes to the corridor
            // strategy.
            var m = new System.Windows.Media.Matrix(-1, 0, 0, 1, 0, 0);


            foreach (var element in arrangement.Elements)
            {
                m.TransformVector2D(element.InsertPoint);
                m.TransformVector2D((Vector2D)element.Direction);
                element.Refresh();
            }

            motionCorridorStrategy.TransformMotionCorridors(m, arrangement);

        }

        /// <summary>
        /// Bottom-left is the top-left layout mirrored in y, with the same angle negation and
        /// restore as top-right.
        /// </summary>
        private void BuildArrangements_CornerBottomLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {

            var perimeterModel = arrangementModel.GeometryModel;
            perimeterModel.EdgeX.Angle *= -1;
            perimeterModel.EdgeY.Angle *= -1;

            BuildArrangements_CornerTopLeft(arrangementModel, arrangement);


            perimeterModel.EdgeX.Angle *= -1;
            perimeterModel.EdgeY.Angle *= -1;


            // (1,0,0,−1,0,0) maps (x, y) to (x, −y).
            var m = new System.Windows.Media.Matrix(1, 0, 0, -1, 0, 0);


            foreach (var element in arrangement.Elements)
            {
                m.TransformVector2D(element.InsertPoint);
                m.TransformVector2D((Vector2D)element.Direction);
                element.Refresh();
            }
            motionCorridorStrategy.TransformMotionCorridors(m, arrangement);
        }

        /// <summary>
        /// Bottom-right uses (−1,0,0,−1,0,0), a 180° turn. A turn keeps the sense of rotation, so
        /// the edge angles are used unchanged.
        /// </summary>
        private void BuildArrangements_CornerBottomRight(IArrangementModel arrangementModel, Arrangement arrangement)
        {

            BuildArrangements_CornerTopLeft(arrangementModel, arrangement);


            var m = new System.Windows.Media.Matrix(-1, 0, 0, -1, 0, 0);


            foreach (var element in arrangement.Elements)
            {
                m.TransformVector2D(element.InsertPoint);
                m.TransformVector2D((Vector2D)element.Direction);
                element.Refresh();
            }



            motionCorridorStrategy.TransformMotionCorridors(m, arrangement);

        }
    }
}
