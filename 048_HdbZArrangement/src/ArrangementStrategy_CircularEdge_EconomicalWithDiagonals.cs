/*
 * Lays out rings of elements around a column whose top is cut by a straight edge, EdgeX, which may
 * be tilted. Inner rings come from CreateInnerRingsCircular, middle rings from the CreateRing
 * override here, and the outermost ring from the base CreateRing, all adding to the shared
 * arrangement.Elements. Each overridden ring runs in one order: an element where the left side
 * meets the edge, a diagonal at each bottom corner, and an element where the right side meets the
 * edge. AddIntermediateElements fills each side in between. When the edge is tilted, elements
 * beyond it are deleted once every ring exists.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SOLRITO.Contracts;
using SellaVia.Math;
using System;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularEdge_EconomicalWithDiagonals : ArrangementStrategy_CircularEdge
    {
        public ArrangementStrategy_CircularEdge_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements_TopEdge(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // Ring order, traced: RingCount 5 gives inner rings 1 and 2, rings 3 and 4 from the
            // override below, and ring 5 from the base. RingCount 3 gives inner rings 1 and 2 and
            // base ring 3. RingCount 2 gives inner ring 1 and base ring 2, so ring 2 is never
            // built by the override here.
            int startRing = (arrangementModel.RingCount > 2) ? 2 : 1;
            for (int i = 1; i <= startRing; i++) CreateInnerRingsCircular(arrangementModel, arrangement, i);
            for (int i = 3; i < arrangementModel.RingCount; i++) CreateRing(arrangementModel, arrangement, i);
            // An outermost ring beyond the inner rings uses the base layout without diagonals. With
            // RingCount 1, ring 1 is already built as an inner ring and is not built again here.
            if (arrangementModel.RingCount > startRing) base.CreateRing(arrangementModel, arrangement, arrangementModel.RingCount);

            // Trimming runs only after all rings exist, and only when the edge is more than 0.1
            // off level in either direction.
            if (Math.Abs(arrangementModel.GeometryModel.EdgeX.Angle) > 0.1)
            {
                DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            }
        }

        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // The offset from the column grows by half a dm per ring, starting at 0.3 dm: ring 3
            // gets (0.3 + 0.5*2) = 1.3 dm and ring 4 gets 1.8 dm.
            double distanceToColumn = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;

            double tangentialDistance;
            // Rings 2 and 3 have their own spacing factors; any other ring number uses the Ring4n
            // factor.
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

            // These two points only fix the vertical line x = -(W/2 + d). With EdgeX level, the
            // crossing lies at y = H/2 + |r|, which is above endPosition whenever r is nonzero.
            Vector2D startPosition = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), 0);
            Vector2D endPosition = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), geometryModel.ColumnBounds.Height / 2);

            
            double offsetEdgeY = geometryModel.ColumnBounds.Height / 2;
            // The edge line is a level line |EdgeX.r| above the column top, turned by EdgeX.Angle
            // about its point at x = 0.
            Vector2D edgeY1 = new Vector2D(0, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            Vector2D edgeY2 = new Vector2D(100, offsetEdgeY + System.Math.Abs(geometryModel.EdgeX.r));
            edgeY2.RotateAt(geometryModel.EdgeX.Angle, edgeY1);

            IHDBZPosition product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            // delta is taken from the product before it is rotated.
            double delta = DistanceFirstElementFromEdge(product, geometryModel.EdgeX, geometryModel.dm);
            product.Rotate(180 + geometryModel.EdgeX.Angle);


            // This is the left line's crossing with the edge, moved down by delta. If it lands
            // below the ring's bottom line y = -H/2 - d, the element goes instead to the edge's
            // crossing with that bottom line, moved right by delta.
            Vector2D intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(0, -delta);
            if (intersection.Y < -geometryModel.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(+(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) + new Vector2D(delta, 0);
            }
            product.Translate(intersection.X, intersection.Y);

            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            // The bottom-left diagonal is turned 225, halfway between the left side's 180 and the
            // bottom's 270.
            intersection = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
            product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            product.Rotate(225);
            product.Translate(intersection.X, intersection.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            // This call comes only after both end elements of the left side are added: the edge
            // element and the bottom-left diagonal. The 180 matches the left side's orientation.
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 180,
                                    motionCorridors, ringNumber, geometryModel.dm);


            // The bottom-right diagonal is turned 315, between the bottom's 270 and the right
            // side's 0. The bottom is filled only after it is added.
            intersection = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
            product = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            product.Rotate(315);
            product.Translate(intersection.X, intersection.Y);
            product.MotionCorridors = motionCorridors;
            product.RingNumber = ringNumber;
            arrangement.Elements.Add(product);

            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 270,
                                    motionCorridors, ringNumber, geometryModel.dm);


            startPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, 0);
            endPosition = new Vector2D(geometryModel.ColumnBounds.Width / 2 + distanceToColumn, geometryModel.ColumnBounds.Height / 2);

            // This mirrors the left side, with two differences: the fallback moves the bottom
            // crossing left by delta rather than right, and the element is turned by EdgeX.Angle
            // alone.
            intersection = VectorGeo.IntersectionLineLine(startPosition, endPosition, edgeY1, edgeY2) + new Vector2D(0, -delta);
            if (intersection.Y < -geometryModel.ColumnBounds.Height / 2 - distanceToColumn)
            {
                Vector2D bound_1 = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                Vector2D bound_2 = new Vector2D(+(geometryModel.ColumnBounds.Width / 2 + distanceToColumn), -geometryModel.ColumnBounds.Height / 2 - distanceToColumn);
                intersection = VectorGeo.IntersectionLineLine(bound_1, bound_2, edgeY1, edgeY2) - new Vector2D(delta, 0);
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
