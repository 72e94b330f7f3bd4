/*
 * Places the rings around an oval column inside the slab, with extra handling for sides that are
 * blades. CreateRing computes the ring offset, tangential spacing and corridors, then builds the
 * sides in the order top, left, bottom, right. Rings before the last use the overrides here, and
 * the last ring uses the inherited side builders. Each side adds its corners, then either fills
 * the straight run with AddIntermediateElements or, on a blade side, uses fixed elements near the
 * ends plus optional inner ones. Later sides start from the list's last element after the previous
 * side has sorted the list, and the right side closes onto the ring's first element, so this order
 * is required.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_OvalInternal_EconomicalWithDiagonals : ArrangementStrategy_OvalInternal
    {
        public ArrangementStrategy_OvalInternal_EconomicalWithDiagonals(
            MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        { }

        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var gm = arrangementModel.GeometryModel;
            // Ring 2 lies 0.8 dm from the column face and ring 3 lies 1.3 dm from it. Tangential
            // spacing is the per-ring factor times dm, and rings 4 and beyond share one factor.
            var distanceToColumn = (0.3 + 0.5 * (ringNumber - 1)) * gm.dm;

            double tangentialDistance;
            switch (ringNumber)
            {
                case 2:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring2 * gm.dm;
                    break;
                case 3:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring3 * gm.dm;
                    break;
                default:
                    tangentialDistance = arrangementModel.TangentialDistanceFactor_Ring4n * gm.dm;
                    break;
            }

            var corridors = motionCorridorStrategy.CreateMotionCorridors(gm, ringNumber);

            // Every ring below RingCount gets the blade-aware sides. The outermost ring calls base
            // explicitly, because these methods are overridden in this class.
            if (ringNumber < arrangementModel.RingCount)
            {
                CreateElements_Top(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
            }

            else
            {
                base.CreateElements_Top(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                base.CreateElements_Left(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                base.CreateElements_Bottom(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);
                base.CreateElements_Right(arrangementModel, arrangement, ringNumber, tangentialDistance, distanceToColumn, corridors);

            }

        }

        /// <summary>
        /// The top side places corners at top-right (45 degrees) and top-left (135 degrees), both
        /// on the line y = H/2 + d. It runs first, so the later sides always find elements of this
        /// ring in the list.
        /// </summary>
        protected override void CreateElements_Top(IArrangementModel arrangementModel, Arrangement arrangement,
            int ringNumber, double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var gm = arrangementModel.GeometryModel;

            #region Top Right Corner_2
            var vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, gm.ColumnBounds.Height / 2 + distanceToColumn);
            var hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(45);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = motionCorridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);

            #endregion

            #region Top Left Corner_3
            vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, gm.ColumnBounds.Height / 2 + distanceToColumn);
            var hdbz_fillerLeft = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz_fillerLeft.Rotate(45 + 90);
            hdbz_fillerLeft.Translate(vfinal.X, vfinal.Y);
            hdbz_fillerLeft.MotionCorridors = motionCorridors;
            hdbz_fillerLeft.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz_fillerLeft);
            #endregion

            #region Blade Column
            // aIsBladeColumn governs the sides that run along x (top and bottom), and
            // bIsBladeColumn governs the sides along y (left and right).
            if (gm.aIsBladeColumn)
            {
                IColumnRectangleModel baseModel = gm is IColumnRectangleModel
                    ? (IColumnRectangleModel)gm
                    : ((IPerimeterModel_HDBZ_ua)gm).BaseModel as IColumnRectangleModel;

                // delta is how far in from each end of the column the fixed elements stand along
                // x.
                var delta = DeltaXBladeColumn(gm);

                #region outer lines

                // The first fixed element sits at x = W/2 - delta, facing 90 degrees. The stretch
                // from the top-right corner to it is filled with explicit ends.
                vfinal = new Vector2D(gm.ColumnBounds.Width / 2 - delta, gm.ColumnBounds.Height / 2 + distanceToColumn);

                var hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(90);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber,
                    gm.dm, hdbz, hdbzB);

                // The mirror element sits at x = -W/2 + delta, and the stretch from it to the
                // top-left corner is filled. The gap between the two fixed elements gets no fill
                // from AddIntermediateElements.
                vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 + delta, gm.ColumnBounds.Height / 2 + distanceToColumn);

                hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(90);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber,
                    gm.dm, hdbzB, hdbz_fillerLeft);

                #endregion

                #region inner lines

                var x = x1(gm);
                // Inner elements are added only when x1/2 - delta exceeds the ring-1 tangential
                // spacing by more than 0.001. Example: W = 1.0, delta = 0.1 and x1 = 0.6 give 0.2.
                // With factor 2 and dm 0.02 the threshold is 0.041, so elements go at x = 0.5 -
                // 0.1 - 0.1 = 0.3 and at -0.3.
                if ((x / 2 - delta) > arrangementModel.TangentialDistanceFactor_Ring1 * gm.dm + 0.001)
                {
                    vfinal = new Vector2D(gm.ColumnBounds.Width / 2 - delta - (x / 2 - delta) / 2,
                        gm.ColumnBounds.Height / 2 + distanceToColumn);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(90);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);

                    vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 + delta + (x / 2 - delta) / 2,
                        gm.ColumnBounds.Height / 2 + distanceToColumn);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(90);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);

                }
                #endregion
            }
            else
            {
                // Without a blade, the whole top stretch is filled in direction 90 by the overload
                // without explicit ends.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 90, motionCorridors, ringNumber,
                    gm.dm);
            }
            #endregion

            // Sorting after each side decides which element Last() returns to the next side.
            arrangement.Elements.Sort();
        }

        protected override void CreateElements_Left(IArrangementModel arrangementModel, Arrangement arrangement,
            int ringNumber, double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var gm = arrangementModel.GeometryModel;
            // hdbz is the list's last element after the top side's sort, and it starts the left
            // side's first blade stretch.
            var hdbz = arrangement.Elements.Last();

            #region Bottom Left Corner_4
            // The bottom-left corner is placed at 225 degrees.
            var vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
            var hdbz_fillerbottom = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz_fillerbottom.Rotate(45 + 180);
            hdbz_fillerbottom.Translate(vfinal.X, vfinal.Y);
            hdbz_fillerbottom.MotionCorridors = motionCorridors;
            hdbz_fillerbottom.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz_fillerbottom);
            #endregion

            #region Blade column

            if (gm.bIsBladeColumn)
            {
                IColumnRectangleModel baseModel = gm is IColumnRectangleModel
                    ? (IColumnRectangleModel)gm
                    : ((IPerimeterModel_HDBZ_ua)gm).BaseModel as IColumnRectangleModel;

                var delta = DeltaYBladeColumn(gm);

                #region outer lines

                // The fixed left-side elements stand at y = H/2 - delta and y = -H/2 + delta,
                // facing 180 degrees, which mirrors the top side along y.
                vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, gm.ColumnBounds.Height / 2 - delta);

                var hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(180);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber,
                    gm.dm, hdbz, hdbzB);

                vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, -gm.ColumnBounds.Height / 2 + delta);

                hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(180);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber,
                    gm.dm, hdbzB, hdbz_fillerbottom);

                #endregion

                #region inner lines

                var y = y1(gm);
                // This uses the same threshold as the top side, with y1 and the y delta.
                if ((y / 2 - delta) > arrangementModel.TangentialDistanceFactor_Ring1 * gm.dm + 0.001)
                {
                    vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn,
                        gm.ColumnBounds.Height / 2 - delta - (y / 2 - delta) / 2);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(180);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);

                    vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn,
                        -gm.ColumnBounds.Height / 2 + delta + (y / 2 - delta) / 2);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(180);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);
                }


                #endregion


            }
            else
            {
                // Without a blade, the whole left stretch is filled in direction 180.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 180, motionCorridors, ringNumber,
                    gm.dm);
            }

            #endregion

            arrangement.Elements.Sort();
        }

        protected override void CreateElements_Bottom(IArrangementModel arrangementModel, Arrangement arrangement,
            int ringNumber, double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var gm = arrangementModel.GeometryModel;
            // This side starts from Last() after the left side's sort.
            var hdbz = arrangement.Elements.Last();

            #region Bottom Right Corner_1

            // The bottom-right corner is placed at 315 degrees. It is the ring's last corner,
            // because the right side adds none.
            var vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
            var hdbz_fillerright = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz_fillerright.Rotate(360 - 45);
            hdbz_fillerright.Translate(vfinal.X, vfinal.Y);
            hdbz_fillerright.MotionCorridors = motionCorridors;
            hdbz_fillerright.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz_fillerright);
            #endregion

            #region BladeColumn
            if (gm.aIsBladeColumn)
            {
                IColumnRectangleModel baseModel = gm is IColumnRectangleModel
                    ? (IColumnRectangleModel)gm
                    : ((IPerimeterModel_HDBZ_ua)gm).BaseModel as IColumnRectangleModel;
                var delta = DeltaXBladeColumn(gm);

                #region outer lines

                // Along the bottom, the fixed elements come left first. The first stretch runs
                // from hdbz to x = -W/2 + delta, and the second runs from x = W/2 - delta to the
                // bottom-right corner, facing 270 degrees.
                vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 + delta, -gm.ColumnBounds.Height / 2 - distanceToColumn);

                var hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(270);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber,
                    gm.dm, hdbz, hdbzB);

                vfinal = new Vector2D(gm.ColumnBounds.Width / 2 - delta, -gm.ColumnBounds.Height / 2 - distanceToColumn);

                hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Rotate(270);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber,
                    gm.dm, hdbzB, hdbz_fillerright);

                #endregion

                #region inner lines

                var x = x1(gm);
                // Example: with W = 1.0, delta = 0.1 and x1 = 0.6, the inner elements land at x =
                // -0.3 and x = 0.3 on y = -(H/2 + d).
                if ((x / 2 - delta) > arrangementModel.TangentialDistanceFactor_Ring1 * gm.dm + 0.001)
                {
                    vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 + delta + (x / 2 - delta) / 2,
                        -gm.ColumnBounds.Height / 2 - distanceToColumn);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(270);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);

                    vfinal = new Vector2D(gm.ColumnBounds.Width / 2 - delta - (x / 2 - delta) / 2,
                        -gm.ColumnBounds.Height / 2 - distanceToColumn);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Rotate(270);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);
                }


                #endregion
            }
            else
            {
                // Without a blade, the whole bottom stretch is filled in direction 270.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 270, motionCorridors, ringNumber,
                    gm.dm);
            }

            #endregion

            arrangement.Elements.Sort();
        }

        protected override void CreateElements_Right(IArrangementModel arrangementModel, Arrangement arrangement,
            int ringNumber, double st, double distanceToColumn, IMotionCorridors<IHDBZPosition> motionCorridors)
        {
            var gm = arrangementModel.GeometryModel;
            // hdbz is the last element after the bottom side's sort, and hdbz2 is the first
            // element of this ring in the sorted list, which the right side closes onto. First()
            // needs at least one element of this ring, and the top side supplies it.
            var hdbz = arrangement.Elements.Last();
            var hdbz2 = arrangement.Elements.Where(n => n.RingNumber == ringNumber).First();
            if (gm.bIsBladeColumn)
            {
                IColumnRectangleModel baseModel = gm is IColumnRectangleModel
                    ? (IColumnRectangleModel)gm
                    : ((IPerimeterModel_HDBZ_ua)gm).BaseModel as IColumnRectangleModel;
                var delta = DeltaYBladeColumn(gm);

                #region outer lines

                // No Rotate call is made, so right-side elements keep the orientation the factory
                // gives them, while the fill uses direction 0.
                var vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, -gm.ColumnBounds.Height / 2 + delta);

                var hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber,
                    gm.dm, hdbz, hdbzB);

                // The second fixed element sits at y = H/2 - delta, and the stretch from it to
                // hdbz2 closes the ring.
                vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, gm.ColumnBounds.Height / 2 - delta);

                hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                hdbzB.Translate(vfinal.X, vfinal.Y);
                hdbzB.MotionCorridors = motionCorridors;
                hdbzB.RingNumber = ringNumber;
                arrangement.Elements.Add(hdbzB);

                base.AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber,
                    gm.dm, hdbzB, hdbz2);

                #endregion

                #region inner lines

                var y = y1(gm);
                // This uses the same inner-element threshold, with y1 and the y delta.
                if ((y / 2 - delta) > arrangementModel.TangentialDistanceFactor_Ring1 * gm.dm + 0.001)
                {
                    vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn,
                        -gm.ColumnBounds.Height / 2 + delta + (y / 2 - delta) / 2);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);

                    vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn,
                        gm.ColumnBounds.Height / 2 - delta - (y / 2 - delta) / 2);

                    hdbzB = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
                    hdbzB.Translate(vfinal.X, vfinal.Y);
                    hdbzB.MotionCorridors = motionCorridors;
                    hdbzB.RingNumber = ringNumber;
                    arrangement.Elements.Add(hdbzB);
                }

                #endregion
            }
            else
            {
                // Without a blade, the whole right side is filled between hdbz and hdbz2 in
                // direction 0.
                AddIntermediateElements(arrangement, st, arrangementModel.HDBZName, 0, motionCorridors, ringNumber,
                    gm.dm, hdbz, hdbz2);
            }

            // The final sort leaves this ring's elements in sort order before the next ring reads
            // the list.
            arrangement.Elements.Sort();
        }
    }
}
