/*
 * Builds the element layout around a column that has one edge to its left (EdgeY) and one above it
 * (EdgeX). BuildArrangements_CornerTopLeft fills the first one or two rings with
 * CreateInnerRingsCircular, the middle rings with the CreateRing override here and the last ring
 * with the inherited CreateRing, and then trims elements beyond both edges. For each ring, the
 * override builds a run along the offset line below the column and a run along the offset line to
 * its right. Each run starts where its offset line meets an edge line and is completed by
 * AddIntermediateElements.
 */
using System;
using SOLRITO.Contracts;
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularCorner_EconomicalWithDiagonals : ArrangementStrategy_CircularCorner
    {
        public ArrangementStrategy_CircularCorner_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy) :
            base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements_CornerTopLeft(IArrangementModel arrangementModel,
            Arrangement arrangement)
        {
            // Example: RingCount 2 gives a limit of 1, so ring 1 is inner and ring 2 comes from
            // the base layout; RingCount 5 gives inner rings 1 and 2, rings 3 and 4 from the
            // override and ring 5 from the base; RingCount 1 yields only ring 1.
            int innerRingsLimit = arrangementModel.RingCount > 2 ? 2 : 1;

            for (var ring = 1; ring <= innerRingsLimit; ring++)
            {
                CreateInnerRingsCircular(arrangementModel, arrangement, ring);
            }

            for (var ring = 3; ring < arrangementModel.RingCount; ring++)
            {
                CreateRing(arrangementModel, arrangement, ring);
            }

            // A last ring beyond the inner rings uses the base layout, not the override below.
            if (arrangementModel.RingCount > innerRingsLimit)
                base.CreateRing(arrangementModel, arrangement, arrangementModel.RingCount);

            // Trimming runs after every ring has been placed, so it removes elements of all rings
            // that fall beyond either edge.
            DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
            DeleteElementsOutside_EdgeY(arrangementModel, arrangement);

        }

        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var gm = arrangementModel.GeometryModel;
            // The offset from the column face starts at 0.3 dm and grows by 0.5 dm per ring, so
            // ring 3 lies 1.3 dm away and ring 4 lies 1.8 dm away.
            var distanceToColumn = (0.3 + 0.5 * (ringNumber - 1)) * gm.dm;

            double tangentialDistance;
            switch (ringNumber)
            {
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2*gm.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3*gm.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * gm.dm;
                    break;
            }

            // One corridor object is built per ring and assigned to every element this method adds
            // for that ring.
            var corridors = motionCorridorStrategy.CreateMotionCorridors(gm, ringNumber);

            #region cantos para linhas

            // vector1 and vector2 lie on the horizontal line y = -(H/2 + d) below the column. ptx2
            // and ptx4 span a vertical line at the left edge's offset, and RotateAt turns that
            // line by EdgeY.Angle so it runs along the edge.
            var vector1 = new Vector2D(0, -(gm.ColumnBounds.Height / 2 + distanceToColumn));
            var vector2 = new Vector2D(-gm.ColumnBounds.Width / 2, -(gm.ColumnBounds.Height / 2 + distanceToColumn));

            var dx = (gm.ColumnBounds.Width / 2);
            var ptx2 = new Vector2D(-(dx + System.Math.Abs(gm.EdgeY.r)), 0);
            var ptx4 = new Vector2D(-(dx + System.Math.Abs(gm.EdgeY.r)), 100);
            ptx4.RotateAt(gm.EdgeY.Angle, ptx2);

            var hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);

            var dx1 = DistanceFirstElementFromEdge(hdbz, gm.EdgeY, gm.dm);
            var dy1 = DistanceFirstElementFromEdge(hdbz, gm.EdgeX, gm.dm);

            hdbz.Rotate(270 + gm.EdgeY.Angle);

            // The run starts where the bottom offset line meets the edge line, moved right by dx1.
            // Example: with d = 0.026, H/2 = 0.3, a vertical edge at x = -0.25 and dx1 = 0.05, the
            // start is (-0.2, -0.326).
            var vfinal = VectorGeo.IntersectionLineLine(vector1, vector2, ptx2, ptx4) + new Vector2D(dx1, 0);

            // When the start lands right of the column's offset box, it moves to the right offset
            // line x = W/2 + d instead, shifted up by dx1.
            if (vfinal.X > gm.ColumnBounds.Width / 2 + distanceToColumn)
            {
                var vector3 = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
                var vector4 = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, gm.ColumnBounds.Height / 2 + distanceToColumn);
                vfinal = VectorGeo.IntersectionLineLine(vector3, vector4, ptx2, ptx4) + new Vector2D(0, dx1);
            }

            hdbz.Translate(vfinal.X, vfinal.Y);

            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;

            arrangement.Elements.Add(hdbz);

            // The bottom-right corner element, turned to 315 degrees, sits at the meeting point of
            // the bottom and right offset lines.
            vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
            hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(315);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 270, corridors,
                ringNumber, gm.dm);

            #endregion

            #region cantos para colunas

            // The right run repeats the construction. The vertical line x = W/2 + d meets the top
            // edge line through ptx6, which is rotated by EdgeX.Angle, and the result moves down
            // by dy1. If that point falls below the bottom offset line, the bottom line is used
            // instead, shifted left by dy1.
            var vector7 = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, 0);
            var vector8 = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, gm.ColumnBounds.Height / 2);

            var dy = (gm.ColumnBounds.Height / 2);
            var ptx6 = new Vector2D(0, dy + System.Math.Abs(gm.EdgeX.r));
            var ptx8 = new Vector2D(100, dy + System.Math.Abs(gm.EdgeX.r));
            ptx8.RotateAt(gm.EdgeX.Angle, ptx6);

            vfinal = VectorGeo.IntersectionLineLine(vector7, vector8, ptx6, ptx8) + new Vector2D(0, -dy1);

            if (vfinal.Y < -gm.ColumnBounds.Height / 2 - distanceToColumn)
            {
                var vector9 = new Vector2D(-(gm.ColumnBounds.Width / 2 + distanceToColumn),
                    -gm.ColumnBounds.Height / 2 - distanceToColumn);
                var vector10 = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn,
                    -gm.ColumnBounds.Height / 2 - distanceToColumn);
                vfinal = VectorGeo.IntersectionLineLine(vector9, vector10, ptx6, ptx8) - new Vector2D(dy1, 0);
            }

            hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(0 + gm.EdgeX.Angle);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            // The right run is filled in direction 0, while the bottom run above uses direction
            // 270.
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 0, corridors,
                ringNumber, gm.dm);
            #endregion
        }
    }
}
