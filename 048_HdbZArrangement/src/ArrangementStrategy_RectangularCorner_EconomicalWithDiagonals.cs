/*
 * Lays out rings around a column whose top-left corner is cut by two straight edges, EdgeY on the
 * left and EdgeX on the top, each of which may be tilted. Inner rings come from
 * CreateRingOnColumn, middle rings from the CreateRing override, and the outermost ring from the
 * base CreateRing, all adding to arrangement.Elements. Each overridden ring runs from the left
 * edge along the bottom, turns at one diagonal at the bottom-right corner, and rises up the right
 * side to the top edge. Elements beyond either edge are deleted after every ring is built,
 * whatever the angles.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SOLRITO.Contracts;
using SellaVia.Math;
using System;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals : ArrangementStrategy_RectangularCorner
    {
        public ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        { }




        /// <summary>
        /// Ring order, traced: RingCount 4 gives rings 1 and 2 on the column, override ring 3 and
        /// base ring 4. RingCount 2 gives ring 1 on the column and base ring 2. RingCount 1 gives
        /// only ring 1.
        /// </summary>
        protected override void BuildArrangements_CornerTopLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            int startRing = (arrangementModel.RingCount > 2) ? 2 : 1;
            for (int i = 1; i <= startRing; i++) CreateRingOnColumn(arrangementModel, arrangement, i);

            for (int i = 3; i < arrangementModel.RingCount; i++) CreateRing(arrangementModel, arrangement, i);
                        
            if (arrangementModel.RingCount > startRing) base.CreateRing(arrangementModel, arrangement, arrangementModel.RingCount);

            DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            DeleteElementsOutside_EdgeY(arrangementModel, arrangement);
        }



        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // Ring 3 sits (0.3 + 0.5*2) = 1.3 dm out from the column, and ring 4 sits 1.8 dm out.
            double distanceToColumn = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;
            double distanceToEdge = distanceToColumn;

            double tangentialDistance;
            switch (ringNumber)
            {
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm;
                    break;
            }

            IMotionCorridors<IHDBZPosition> motionCorridors = motionCorridorStrategy.CreateMotionCorridors(geometryModel, ringNumber);

            // These points only fix the bottom line y = -(H/2 + d). With EdgeY upright, the
            // crossing lies at x = -(W/2 + |EdgeY.r|), outside the span from 0 to -W/2 unless r is
            // zero.
            Vector2D startPosition = new Vector2D(0, -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));
            Vector2D endPosition = new Vector2D(-geometryModel.ColumnBounds.Width / 2, -(geometryModel.ColumnBounds.Height / 2 + distanceToColumn));


            double offsetEdgeX = geometryModel.ColumnBounds.Width / 2;

            // The left edge line is vertical, |EdgeY.r| left of the column, and turned by
            // EdgeY.Angle about its point at y = 0.
            Vector2D edgeY1 = new Vector2D(-(offsetEdgeX + System.Math.Abs(geometryModel.EdgeY.r)), 0);
            Vector2D edgeY2 = new Vector2D(-(offsetEdgeX + System.Math.Abs(geometryModel.EdgeY.r)), 100);
            edgeY2.RotateAt(geometryModel.EdgeY.Angle, edgeY1);

            double deltaY;
            IHDBZPosition product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            // Both clearances come from the same unrotated product. deltaX belongs to EdgeY and is
            // used on this bottom run; deltaY belongs to EdgeX and is used on the right side
            // below.
            double deltaX = DistanceFirstElementFromEdge(product, geometryModel.EdgeY, geometryModel.dm);
            deltaY = DistanceFirstElementFromEdge(product, geometryModel.EdgeX, geometryModel.dm);
            product.Rotate(270 + geometryModel.EdgeY.Angle);

            // The crossing moves right by deltaX. If the edge slopes so far that it meets the
            // bottom line past the ring's right side, the element goes instead to where the edge
            // crosses that right line, moved up by deltaX.
            Vector2D intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(deltaX, 0);
            if (intersection.X > geometryModel.ColumnBounds.Width / 2 + distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, geometryModel.ColumnBounds.Height / 2 + distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) + new Vector2D(0, deltaX);
            }

            product.Translate(intersection.X, intersection.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            // The bottom-right diagonal is turned 315, between the bottom's 270 and the right
            // side's 0. The fill call below runs only after both bottom end elements exist.
            Vector2D position4 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
            product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            product.Rotate(315);
            product.Translate(position4.X, position4.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 270,
                                    motionCorridors, ringNumber, geometryModel.dm);

            // Right X-Edge
            startPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, 0);
            endPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, geometryModel.ColumnBounds.Height / 2);


            // edgeY1 and edgeY2 are reused here for the top edge: a level line |EdgeX.r| above the
            // column, turned by EdgeX.Angle.
            double edgeX = geometryModel.ColumnBounds.Height / 2;
            edgeY1 = new Vector2D(0, edgeX + System.Math.Abs(geometryModel.EdgeX.r));
            edgeY2 = new Vector2D(100, edgeX + System.Math.Abs(geometryModel.EdgeX.r));
            edgeY2.RotateAt(geometryModel.EdgeX.Angle, edgeY1);


            // The element is pulled down from the top edge by deltaY. If it lands below the ring
            // bottom, the fallback uses the bottom-line crossing moved left by deltaY.
            intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(0, -deltaY);
            if (intersection.Y < -geometryModel.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) - new Vector2D(deltaY, 0);
            }

            product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            product.Rotate(0 + geometryModel.EdgeX.Angle);
            product.Translate(intersection.X, intersection.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 0,
                                    motionCorridors, ringNumber, geometryModel.dm);
        }
    }
}
