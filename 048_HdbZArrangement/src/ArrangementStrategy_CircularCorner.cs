/*
 * Places positions around a corner that has a circular column. BuildArrangements_CornerTopLeft
 * builds the first one or two rings with CreateInnerRingsCircular and the outer rings with the
 * inherited CreateRing, then trims elements beyond EdgeX and EdgeY. Each circular ring is a
 * straight run from EdgeY to the column, a 90-degree arc of evenly spaced positions, and a
 * straight run up to EdgeX. Intermediate positions are filled between the arc ends and the edge
 * positions. All elements of one ring share its motion-corridor set and ring number.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using System;
using System.Linq;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularCorner : ArrangementStrategy_RectangularCorner
    {
        public ArrangementStrategy_CircularCorner(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements_CornerTopLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // More than two rings gives two circular rings, otherwise one. RingCount 4 gives
            // circular rings 1 and 2 and CreateRing for 3 and 4. RingCount 2 gives circular ring 1
            // and CreateRing for ring 2. Ring 1 is built even when RingCount is below 1.
            int innerRingCount = arrangementModel.RingCount > 2 ? 2 : 1;
            for (int i = 1; i <= innerRingCount; i++)
            {
                CreateInnerRingsCircular(arrangementModel, arrangement, i);
            }
            for (int j = innerRingCount + 1; j <= arrangementModel.RingCount; j++)
            {
                CreateRing(arrangementModel, arrangement, j);
            }
            // Trimming runs after every ring exists, so elements of both kinds of ring are checked
            // against both edges.
            DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            DeleteElementsOutside_EdgeY(arrangementModel, arrangement);
        }

        protected void CreateInnerRingsCircular(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // The offset from the column face grows by half a dm per ring: 0.3 dm for ring 1 and
            // 0.8 dm for ring 2.
            double distanceToColumn = (0.3 + 0.5 * (double)(ringNumber - 1)) * geometryModel.dm;
            SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors = motionCorridorStrategy.CreateMotionCorridorsOnColumn(geometryModel, ringNumber);
            Vector2D lineStart = new Vector2D(0.0, -(geometryModel.ColumnBounds.Height / 2.0 + distanceToColumn));
            Vector2D lineEnd = new Vector2D(-geometryModel.ColumnBounds.Width / 2.0, -(geometryModel.ColumnBounds.Height / 2.0 + distanceToColumn));
            double halfWidth = geometryModel.ColumnBounds.Width / 2.0;
            // These two points define the EdgeY line: a vertical line |r| outside the column's
            // left side, with the second point 100 units up, turned about the first point by
            // EdgeY.Angle.
            Vector2D edgePoint = new Vector2D(-(halfWidth + Math.Abs(geometryModel.EdgeY.r)), 0.0);
            Vector2D edgeDirectionPoint = new Vector2D(-(halfWidth + Math.Abs(geometryModel.EdgeY.r)), 100.0);
            edgeDirectionPoint.RotateAt(geometryModel.EdgeY.Angle, edgePoint);
            IHDBZPosition edgeElementY = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            double distanceFromEdgeY = DistanceFirstElementFromEdge(edgeElementY, geometryModel.EdgeY, geometryModel.dm);
            double distanceFromEdgeX = DistanceFirstElementFromEdge(edgeElementY, geometryModel.EdgeX, geometryModel.dm);
            edgeElementY.Rotate(270.0 + geometryModel.EdgeY.Angle);
            Vector2D location = VectorGeo.IntersectionLineLine(lineStart, lineEnd, edgePoint, edgeDirectionPoint) + new Vector2D(distanceFromEdgeY, 0.0);
            // A location right of x = 0 means this ring gets no EdgeY element. The null also skips
            // the fill toward the arc below.
            if (location.X > 0.0)
            {
                edgeElementY = null;
            }
            else
            {
                edgeElementY.Translate(location.X, location.Y);
                edgeElementY.MotionCorridors = motionCorridors;
                (edgeElementY as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(edgeElementY);
            }
            double st;
            switch (ringNumber)
            {
                case 1:
                    st = arrangementModel.TangentialDistanceFactor_Ring1 * geometryModel.dm;
                    break;
                case 2:
                    st = arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm;
                    break;
                case 3:
                    st = arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm;
                    break;
                default:
                    st = arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm;
                    break;
            }
            // A chord of length st on radius R = W/2 + distanceToColumn spans 2·asin(st/2/R)
            // radians, so this counts the chords in a quarter circle. Example: st = 1 and R = 2
            // give 2·asin(0.25) ≈ 0.505, and 1.571 / 0.505 ≈ 3.11 before RoundUp makes it an
            // integer.
            int segmentCount = MathPlus.RoundUp<int>(1.5707963267948966 / (2.0 * Math.Asin(st / 2.0 / (geometryModel.ColumnBounds.Width / 2.0 + distanceToColumn))));
            int segments = Math.Max(2, segmentCount);
            double angleStep = 90.0 / (double)segments;
            IHDBZPosition columnElement = null;
            // k runs from 0 to segments inclusive, giving segments + 1 elements between 270 and
            // 360 degrees. Each element gets the same rotation as its position vector, and
            // columnElement keeps the last one.
            for (int k = 0; k <= segments; k++)
            {
                location = new Vector2D(geometryModel.ColumnBounds.Width / 2.0 + distanceToColumn, 0.0);
                location.Rotate(270.0 + (double)k * angleStep);
                columnElement = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                columnElement.Rotate(270.0 + (double)k * angleStep);
                columnElement.Translate(location.X, location.Y);
                columnElement.MotionCorridors = motionCorridors;
                (columnElement as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(columnElement);
            }
            if (edgeElementY != null)
            {
                // The list entry right after edgeElementY is the k = 0 arc element, because the
                // arc elements are appended straight after it.
                AddIntermediateElementsOnColumn(arrangement, arrangementModel, edgeElementY, arrangement.Elements[arrangement.Elements.IndexOf(edgeElementY) + 1], 270.0, motionCorridors, true, true, ringNumber);
            }
            lineStart = new Vector2D(geometryModel.ColumnBounds.Width / 2.0 + distanceToColumn, 0.0);
            lineEnd = new Vector2D(geometryModel.ColumnBounds.Width / 2.0 + distanceToColumn, geometryModel.ColumnBounds.Height / 2.0);
            double halfHeight = geometryModel.ColumnBounds.Height / 2.0;
            edgePoint = new Vector2D(0.0, halfHeight + Math.Abs(geometryModel.EdgeX.r));
            edgeDirectionPoint = new Vector2D(100.0, halfHeight + Math.Abs(geometryModel.EdgeX.r));
            edgeDirectionPoint.RotateAt(geometryModel.EdgeX.Angle, edgePoint);
            Vector2D toEdge = VectorGeo.IntersectionLineLine(lineStart, lineEnd, edgePoint, edgeDirectionPoint) - lineStart;
            // This scales the vector to the edge so the element stops distanceFromEdgeX short of
            // the edge in Y. Example: toEdge.Y = 50 and a distance of 10 give a factor of 0.8, so
            // Y = 40.
            location = lineStart + toEdge * (1.0 - distanceFromEdgeX / toEdge.Y);
            // At or below y = 0 neither the EdgeX element nor its fill is added.
            if (location.Y > 0.0)
            {
                IHDBZPosition edgeElementX = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                edgeElementX.Rotate(0.0 + geometryModel.EdgeX.Angle);
                edgeElementX.Translate(location.X, location.Y);
                edgeElementX.MotionCorridors = motionCorridors;
                (edgeElementX as ISimpleHDBZPosition).RingNumber = ringNumber;
                arrangement.Elements.Add(edgeElementX);
                // columnElement still holds the last arc element, so the fill spans from the arc
                // end to the EdgeX element.
                AddIntermediateElementsOnColumn(arrangement, arrangementModel, columnElement, edgeElementX, 0.0, motionCorridors, true, true, ringNumber);
            }
        }
    }
}
