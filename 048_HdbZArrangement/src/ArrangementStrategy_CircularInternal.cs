/*
 * Lays out elements around a column in a single Arrangement. The one or two innermost rings are
 * full circles of radius Width/2 plus a ring offset. Each outer ring is a rectangle offset from
 * ColumnBounds, with end elements near every corner and AddIntermediateElements filling each side.
 * AddIntermediateElements and the virtual CreateRing are the override points for derived
 * strategies.
 */
using System;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Math;
using ASFrame.Extensions;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularInternal : ArrangementStrategy_Base
    {
        /// <summary>
        /// Sets the inherited field directly; CreateInnerRingsCircular later requires it to be a
        /// MotionCorridorStrategy_CircularInternal.
        /// </summary>
        public ArrangementStrategy_CircularInternal(MotionCorridorStrategy_Base motionCorridorStrategy)
        {
            this.motionCorridorStrategy = motionCorridorStrategy;
        }
        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            Arrangement arr = new Arrangement();
            // The arrangement is registered first and filled afterwards, and this build adds
            // exactly one.
            this.Arrangements.Add(arr);
            // RingCount above 2 makes rings 1 and 2 circular, otherwise only ring 1, which is
            // built even when RingCount is 0.
            int n = arrangementModel.RingCount > 2 ? 2 : 1;
            for (int i = 1; i <= n; i++)
            {
                CreateInnerRingsCircular(arrangementModel, arr, i);
            }
            for (int i = n + 1; i <= arrangementModel.RingCount; i++)
            {
                CreateRing(arrangementModel, arr, i);
            }
        }
        protected void CreateInnerRingsCircular(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            // Ring offset is 0.3 dm for ring 1 and 0.8 dm for ring 2.
            double dm1 = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;
            // The cast throws InvalidCastException if the constructor received another
            // MotionCorridorStrategy_Base type.
            IMotionCorridors<IHDBZPosition> mcs = ((MotionCorridorStrategy_CircularInternal) motionCorridorStrategy).CreateMotionCorridorsOnColumn(geometryModel, ringNumber);

            double itw;
            switch (ringNumber)
            {
                case 1:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring1 * geometryModel.dm);
                    break;
                case 2:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm);
                    break;
                case 3:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm);
                    break;
                default:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm);
                    break;
            }
            // Counts chords of length itw around the full circle of radius R = Width/2 + dm1. For
            // example, R = 100 and itw = 50 give 2π/0.5054 ≈ 12.4 before MathPlus.RoundUp; at
            // least 8 elements are used either way.
            int _in = MathPlus.RoundUp<int>((2 * Math.PI) / (2 *
                (Math.Asin(itw / 2 / (geometryModel.ColumnBounds.Width / 2 + dm1)))));
            int _inn = Math.Max(8, _in);
            double _ang = 360.0 / _inn;
            // The exclusive bound keeps angle 0 from being repeated at 360.
            for (int i = 0; i < _inn; i++)
            {
                Vector2D  v2 = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, 0);
                v2.Rotate(i * _ang);
            
                IHDBZPosition item = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
                // Each element is turned by the same angle it is placed at.
                item.Rotate(i * _ang);
                item.Translate(v2.X, v2.Y);
                item.MotionCorridors = mcs;
                ((ISimpleHDBZPosition)item).RingNumber = ringNumber;

                arrangement.Elements.Add(item);
            }
        }
        /// <summary>
        /// Builds one outer ring as a rectangle offset by dm1 from ColumnBounds, side by side. Each
        /// side gets two end elements 0.5 dm in from its corners, shifted further inward by their
        /// PerimeterPoint1-to-InsertPoint length, then AddIntermediateElements with that side's
        /// angle. Each call follows its pair directly, so the pair is the newest two list entries.
        /// </summary>
        protected virtual void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            IPerimeterModel geometryModel = arrangementModel.GeometryModel;
            double dm1 = (0.3 + 0.5 * (ringNumber - 1)) * geometryModel.dm;
            double itw;
            // There is no case 1 because BuildArrangements calls this only for ring 2 and up; a
            // ring 1 call would take the Ring4n factor.
            switch (ringNumber)
            {
                case 2:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring2 * geometryModel.dm);
                    break;
                case 3:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring3 * geometryModel.dm);
                    break;
                default:
                    itw = (arrangementModel.TangentialDistanceFactor_Ring4n * geometryModel.dm);
                    break;
            }

            // Outer rings call CreateMotionCorridors without any cast, so any
            // MotionCorridorStrategy_Base works here.
            IMotionCorridors<IHDBZPosition> mcs = motionCorridorStrategy.CreateMotionCorridors(geometryModel, ringNumber);
            // For example, Width = Height = 400, dm = 20 and ring 2 give dm1 = 16, so this point
            // is (206, 216) before item1 moves left by its perimeter length.
            Vector2D v_iRightBottom = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1 - 0.5 * geometryModel.dm, geometryModel.ColumnBounds.Height / 2 + dm1);

            IHDBZPosition item1 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            // This side lies at y = +(Height/2 + dm1) with elements turned 90°, and item2 mirrors
            // item1 across the y axis.
            item1.Rotate(90);
            item1.Translate(v_iRightBottom.X - (item1.PerimeterPoint1 - item1.InsertPoint).Length,
                v_iRightBottom.Y);
            item1.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item1).RingNumber = ringNumber;
            arrangement.Elements.Add(item1);

            v_iRightBottom = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - dm1 + 0.5 * geometryModel.dm, geometryModel.ColumnBounds.Height / 2 + dm1);

            IHDBZPosition item2 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item2.Rotate(90);
            item2.Translate(v_iRightBottom.X + (item2.PerimeterPoint1 - item2.InsertPoint).Length,
                v_iRightBottom.Y);
            item2.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item2).RingNumber = ringNumber;
            arrangement.Elements.Add(item2);
            AddIntermediateElements(arrangement, itw, arrangementModel.HDBZName, 90, mcs, ringNumber, geometryModel.dm);

            // This side lies at x = -(Width/2 + dm1) with elements turned 180°, inset and shifted
            // along y instead of x.
            v_iRightBottom = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - dm1, geometryModel.ColumnBounds.Height / 2 + dm1 - 0.5 * geometryModel.dm);

            IHDBZPosition item3 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item3.Rotate(180);
            item3.Translate(v_iRightBottom.X,
                v_iRightBottom.Y - (item3.PerimeterPoint1 - item3.InsertPoint).Length);
            item3.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item3).RingNumber = ringNumber;

            arrangement.Elements.Add(item3);
            v_iRightBottom = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - dm1, -geometryModel.ColumnBounds.Height / 2 - dm1 + 0.5 * geometryModel.dm);

            IHDBZPosition item4 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item4.Rotate(180);
            item4.Translate(v_iRightBottom.X,
                v_iRightBottom.Y + (item4.PerimeterPoint1 - item4.InsertPoint).Length);
            item4.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item4).RingNumber = ringNumber;

            arrangement.Elements.Add(item4);
            AddIntermediateElements(arrangement, itw, arrangementModel.HDBZName, 180, mcs, ringNumber, geometryModel.dm);

            // This side lies at y = -(Height/2 + dm1) with elements turned 270°.
            v_iRightBottom = new Vector2D(-geometryModel.ColumnBounds.Width / 2 - dm1 + 0.5 * geometryModel.dm, -geometryModel.ColumnBounds.Height / 2 - dm1);

            IHDBZPosition item5 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item5.Rotate(270);
            item5.Translate(v_iRightBottom.X + (item5.PerimeterPoint1 - item5.InsertPoint).Length,
                v_iRightBottom.Y);
            item5.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item5).RingNumber = ringNumber;
            arrangement.Elements.Add(item5);

            v_iRightBottom = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1 - 0.5 * geometryModel.dm, -geometryModel.ColumnBounds.Height / 2 - dm1);

            IHDBZPosition item6 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item6.Rotate(270);
            item6.Translate(v_iRightBottom.X - (item6.PerimeterPoint1 - item6.InsertPoint).Length,
                v_iRightBottom.Y);
            item6.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item6).RingNumber = ringNumber;
            arrangement.Elements.Add(item6);
            AddIntermediateElements(arrangement, itw, arrangementModel.HDBZName, 270, mcs, ringNumber, geometryModel.dm);

            // This side lies at x = +(Width/2 + dm1); its elements keep their default orientation,
            // matching the angle 0 passed below.
            v_iRightBottom = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, -geometryModel.ColumnBounds.Height / 2 - dm1 + 0.5 * geometryModel.dm);

            IHDBZPosition item7 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item7.Translate(v_iRightBottom.X,
                v_iRightBottom.Y + (item7.PerimeterPoint1 - item7.InsertPoint).Length);
            item7.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item7).RingNumber = ringNumber;
            arrangement.Elements.Add(item7);

            v_iRightBottom = new Vector2D(geometryModel.ColumnBounds.Width / 2 + dm1, geometryModel.ColumnBounds.Height / 2 + dm1 - 0.5 * geometryModel.dm);

            IHDBZPosition item8 = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, geometryModel.dm);
            item8.Translate(v_iRightBottom.X,
                v_iRightBottom.Y - (item8.PerimeterPoint1 - item8.InsertPoint).Length);
            item8.MotionCorridors = mcs;
            ((ISimpleHDBZPosition)item8).RingNumber = ringNumber;
            arrangement.Elements.Add(item8);
            AddIntermediateElements(arrangement, itw, arrangementModel.HDBZName, 0, mcs, ringNumber, geometryModel.dm);
        }
    }
}
