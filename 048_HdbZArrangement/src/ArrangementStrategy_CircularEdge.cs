/*
 * Builds element layouts for a column next to a straight edge. The one or two innermost rings are
 * arcs of radius ColumnBounds.Width/2 plus a ring offset, with end elements placed near the edge
 * line, and outer rings come from the inherited CreateRing. Left and right edges reuse the
 * top-edge build: EdgeY is swapped into EdgeX and ColumnBounds is transposed on the shared
 * geometry model. The finished elements and their motion corridors are then rotated. All elements
 * of one ring share a single IMotionCorridors instance.
 */
using System;
using System.Windows.Media.Animation;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using System.Drawing;
using System.Windows.Media;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;
using ASFrame.Extensions;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularEdge : ArrangementStrategy_RectangularEdge
    {
        public ArrangementStrategy_CircularEdge(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements_TopEdge(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            // RingCount above 2 gives two arc rings, otherwise one. For example, RingCount 2 makes
            // ring 1 an arc and sends ring 2 through CreateRing, and RingCount 0 still builds ring
            // 1.
            int n = arrangementModel.RingCount > 2 ? 2 : 1;
            for (int i = 1; i <= n; i++)
            {
                CreateInnerRingsCircular(arrangementModel, arrangement, i);
            }
            for (int i = n + 1; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arrangement, i);
            }
            // Only an edge tilted by more than 0.1 in magnitude triggers
            // DeleteElementsOutside_EdgeX; an untilted edge skips that pass.
            if (Math.Abs(arrangementModel.GeometryModel.EdgeX.Angle) > 0.1)
                DeleteElementsOutside_EdgeX(arrangementModel, arrangement);
        }


        protected void CreateInnerRingsCircular(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // Ring offset outside the column is 0.3 dm for ring 1 and 0.8 dm for ring 2, growing
            // by 0.5 dm per ring.
            double dm1 = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;
            IMotionCorridors<IHDBZPosition> mcs = motionCorridorStrategy.CreateMotionCorridorsOnColumn(geometryModel, ringNumber);
            // Both points lie on the vertical line x = -(Width/2 + dm1), so the intersection below
            // falls on that line where the edge crosses it.
            Vector2D v_iLeft = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + dm1), 0);
            Vector2D v_iRightTop = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + dm1), geometryModel.ColumnBounds.Height / 2);

            double minDis = geometryModel.ColumnBounds.Height / 2;
            // The edge line passes through (0, Height/2 + |r|). axisEnd is a second point 100
            // units along x, turned about axiStart by EdgeX.Angle to set the edge direction.
            Vector2D axiStart = new Vector2D(0, minDis + Math.Abs(geometryModel.EdgeX.r));
            Vector2D axisEnd = new Vector2D(100, minDis + Math.Abs(geometryModel.EdgeX.r));
            axisEnd.RotateAt(geometryModel.EdgeX.Angle, axiStart);

            IHDBZPosition item3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            double item3Dis = DistanceFirstElementFromEdge(item3, geometryModel.EdgeX, geometryModel.dm);
            item3.Rotate(180 + geometryModel.EdgeX.Angle);
            Vector2D intersec_iRightTop_Axxis = VectorGeo.IntersectionLineLine(v_iLeft, v_iRightTop, axiStart, axisEnd);
            Vector2D ins = (intersec_iRightTop_Axxis - v_iLeft);
            // ins is vertical, so this backs off item3Dis in y from the edge intersection. For
            // example, an intersection at y = 50 with item3Dis 10 gives item3Tra = (-(Width/2 +
            // dm1), 40).
            Vector2D item3Tra = v_iLeft + ins * (1 - item3Dis / ins.Y);
            // If a steep edge drives that point below the bottom offset line y = -Height/2 - dm1,
            // the element goes instead to where the edge crosses that line, shifted item3Dis along
            // +x.
            if (item3Tra.Y < -geometryModel.ColumnBounds.Height / 2 - dm1)
            {
                var sl = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + dm1), -geometryModel.ColumnBounds.Height / 2 - dm1);
                var sr = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, -geometryModel.ColumnBounds.Height / 2 - dm1);
                item3Tra = VectorGeo.IntersectionLineLine(sl, sr, axiStart, axisEnd) + new Vector2D(item3Dis, 0);
            }
            item3.Translate(item3Tra.X, item3Tra.Y);
            item3.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item3).RingNumber = ringNumber;
            arrangement.Elements.Add(item3);

            // Target spacing along the arc is the ring's factor times dm; rings 4 and up share one
            // factor.
            double item3tw;
            switch (ringNumber)
            {
                case 1:
                    item3tw = (arrangementModel.TangentialDistanceFactor_Ring1 * geometryModel.dm);
                    break;
                case 2:
                    item3tw = (arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm);
                    break;
                case 3:
                    item3tw = (arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm);
                    break;
                default:
                    item3tw = (arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm);
                    break;
            }
            // Counts how many chords of length item3tw fit in a half circle of radius R = Width/2
            // + dm1, where each chord spans 2·asin(item3tw/2/R). For example, R = 100 and item3tw
            // = 50 give π/0.5054 ≈ 6.2 before MathPlus.RoundUp.
            int item3n = SellaVia.Math.MathPlus.RoundUp<int>((Math.PI) / (2 *
                (Math.Asin(item3tw / 2 / (geometryModel.ColumnBounds.Width / 2 + dm1)))));
            // The count is at least 4, so the loop places at least five elements and item4 is set
            // before its use further down.
            int item3nn = Math.Max(4, item3n);
            double item3ang = 180.0 / item3nn;
            IHDBZPosition item4 = null;
            double item4ang = 0;
            Vector2D item4Tra = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, 0);
            item4Tra.Rotate(180 + item3ang / 2);

            // This applies when item3Tra.Y is below item3's bounds height and item3 lies within
            // item3tw of the half-step point. The arc is then started half a step in and the step
            // shrunk so both ends sit half a step inside 180° and 360°. For example, item3nn 4
            // gives 202.5, 236.25, 270, 303.75 and 337.5 instead of 180 to 360 in 45° steps.
            if (item3Tra.Y < item3.Bounds.Height && VectorGeo.Distance(item3Tra, item4Tra) <= item3tw)
            {
                item4ang = item3ang / 2;
                item3ang = (180 - item3ang) / (item3nn);
            }

            // The inclusive bound places item3nn + 1 elements, and each one is turned by the same
            // angle used to place it.
            for (int i = 0; i <= item3nn; i++)
            {
                item4Tra = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, 0);
                item4Tra.Rotate(180 + item4ang + i * item3ang);

                item4 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                item4.Rotate(180 + item4ang + i * item3ang);
                item4.Translate(item4Tra.X, item4Tra.Y);

                item4.MotionCorridors = mcs;
                ((ISimpleHDBZPosition)item4).RingNumber = ringNumber;
                arrangement.Elements.Add(item4);
            }
            // The entry right after item3 is the first arc element, because the loop appends
            // directly after item3. This call bridges item3 and the arc start at angle 180.
            AddIntermediateElementsOnColumn(arrangement, arrangementModel, item3,
                arrangement.Elements[arrangement.Elements.IndexOf(item3) + 1], 180, mcs, true, true, ringNumber);

            // Repeats the same construction mirrored onto x = +(Width/2 + dm1), reusing the
            // variables; the fallback shift goes along -x here.
            v_iLeft = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, 0);
            Vector2D v_iRightBottom = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, geometryModel.ColumnBounds.Height / 2);
            intersec_iRightTop_Axxis = VectorGeo.IntersectionLineLine(v_iLeft, v_iRightBottom, axiStart, axisEnd);
            ins = (intersec_iRightTop_Axxis - v_iLeft);
            item3Tra = v_iLeft + ins * (1 - item3Dis / ins.Y);
            if (item3Tra.Y < -geometryModel.ColumnBounds.Height / 2 - dm1)
            {
                var sl = new Vector2D(-(geometryModel.ColumnBounds.Width / 2 + dm1), -geometryModel.ColumnBounds.Height / 2 - dm1);
                var sr = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, -geometryModel.ColumnBounds.Height / 2 - dm1);
                item3Tra = VectorGeo.IntersectionLineLine(sl, sr, axiStart, axisEnd) - new Vector2D(item3Dis, 0);
            }
            IHDBZPosition item5 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item5.Rotate(0 + geometryModel.EdgeX.Angle);
            item5.Translate(item3Tra.X, item3Tra.Y);
            item5.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item5).RingNumber = ringNumber;
            arrangement.Elements.Add(item5);
            // item4 still holds the last arc element, so this fills the gap between the arc end
            // and item5 at angle 0.
            AddIntermediateElementsOnColumn(arrangement, arrangementModel, item4,
                item5, 0, mcs, true, true, ringNumber);
        }
        /// <summary>
        /// Runs the top-edge build for a left edge by moving EdgeY into EdgeX and transposing
        /// ColumnBounds about the origin. Afterwards EdgeX is nulled, EdgeY and the bounds are put
        /// back, and everything is rotated by 90° with a WPF Matrix.
        /// </summary>
        protected override void BuildArrangements_EdgeLeft(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            var geometryModel = arrangementModel.GeometryModel;
            IEdgeModel ex = geometryModel.EdgeY;
            geometryModel.EdgeX = ex;
            geometryModel.EdgeY = null;
            RectangleF columnBounds = new RectangleF(-geometryModel.ColumnBounds.Height / 2f, -geometryModel.ColumnBounds.Width / 2f,
                geometryModel.ColumnBounds.Height, geometryModel.ColumnBounds.Width);
            RectangleF cb = geometryModel.ColumnBounds;

            geometryModel.ColumnBounds = columnBounds;

            BuildArrangements_TopEdge(arrangementModel, arrangement);
            geometryModel.EdgeX = null;
            geometryModel.EdgeY = ex;
            geometryModel.ColumnBounds = cb;
            Matrix m = new Matrix();
            m.Rotate(90);
            // Each element's InsertPoint and Direction pass through the matrix and the element is
            // refreshed; the corridors are transformed separately after the loop.
            foreach (var item in arrangement.Elements)
            {
                m.TransformVector2D(((ISimpleHDBZPosition)item).InsertPoint);
                m.TransformVector2D((Vector2D)((ISimpleHDBZPosition)item).Direction);
                item.Refresh();
            }
            motionCorridorStrategy.TransformMotionCorridors(m, arrangement);
        }

        protected override void BuildArrangements_EdgeRight(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            var geometryModel = arrangementModel.GeometryModel;
            IEdgeModel ex = geometryModel.EdgeY;
            geometryModel.EdgeX = ex;
            geometryModel.EdgeY = null;
            RectangleF columnBounds = new RectangleF(-geometryModel.ColumnBounds.Height / 2f, -geometryModel.ColumnBounds.Width / 2f,
                geometryModel.ColumnBounds.Height, geometryModel.ColumnBounds.Width);
            RectangleF cb = geometryModel.ColumnBounds;

            geometryModel.ColumnBounds = columnBounds;

            BuildArrangements_TopEdge(arrangementModel, arrangement);
            geometryModel.EdgeX = null;
            geometryModel.EdgeY = ex;
            geometryModel.ColumnBounds = cb;
            Matrix m = new Matrix();
            m.Rotate(90);
            // Multiplying the point reflection through the origin by the 90° rotation gives a 270°
            // rotation, opposite to the left-edge result.
            m = new Matrix(-1, 0, 0, -1, 0, 0) * m;
            foreach (var item in arrangement.Elements)
            {
                m.TransformVector2D(((ISimpleHDBZPosition)item).InsertPoint);
                m.TransformVector2D((Vector2D)((ISimpleHDBZPosition)item).Direction);
                item.Refresh();
            }
            motionCorridorStrategy.TransformMotionCorridors(m, arrangement);
        }
    }
}
