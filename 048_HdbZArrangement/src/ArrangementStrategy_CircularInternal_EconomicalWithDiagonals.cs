/*
 * Builds the complete closed layout for a column that stands free inside the slab.
 * BuildArrangements creates one arrangement and fills ring 1, plus ring 2 when there are more than
 * two rings, with CreateInnerRingsCircular. It fills rings 3 up to the one before last with the
 * CreateRing override and the last ring with the inherited CreateRing; no trimming follows. The
 * override sets four diagonal corner elements on a square offset box and fills the sides between
 * them counterclockwise.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularInternal_EconomicalWithDiagonals : ArrangementStrategy_CircularInternal
    {
        public ArrangementStrategy_CircularInternal_EconomicalWithDiagonals(
            MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        {
        }

        protected override void BuildArrangements(IArrangementModel arrangementModel)
        {
            var arrangement = new Arrangement();
            // The arrangement is registered before it is filled, and all rings go into this one
            // object.
            Arrangements.Add(arrangement);

            // Example: RingCount 3 places rings 1 and 2 as inner rings and ring 3 from the base;
            // RingCount 4 also adds ring 3 from the override, with ring 4 from the base.
            int innerRingsLimit = arrangementModel.RingCount > 2 ? 2 : 1;

            for (var ring = 1; ring <= innerRingsLimit; ring++)
            {
                CreateInnerRingsCircular(arrangementModel, arrangement, ring);
            }

            for (var ring = 3; ring < arrangementModel.RingCount; ring++)
            {
                CreateRing(arrangementModel, arrangement, ring);
            }

            if (arrangementModel.RingCount > innerRingsLimit)
                base.CreateRing(arrangementModel, arrangement, arrangementModel.RingCount);
        }

        protected override void CreateRing(IArrangementModel arrangementModel, Arrangement arrangement, int ringNumber)
        {
            var gm = arrangementModel.GeometryModel;
            // Ring 3 lies 1.3 dm from the column face and ring 4 lies 1.8 dm from it.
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

            var corridors = motionCorridorStrategy.CreateMotionCorridors(gm, ringNumber);

            #region Top Right Corner_2

            // Corner elements sit at (±(W/2 + d), ±(H/2 + d)), each turned 45 degrees off the side
            // directions. They are placed top-right, top-left, bottom-left, then bottom-right.
            var vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, gm.ColumnBounds.Height / 2 + distanceToColumn);
            var hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(45);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            // The first corner is kept in p so that the right side can be closed between the last
            // corner and this one at the end.
            var p = hdbz;
            #endregion

            #region Top Left Corner_3

            vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, gm.ColumnBounds.Height / 2 + distanceToColumn);
            hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(45 + 90);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            // The top side is filled in direction 90 right after the top-left corner is added.
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 90, corridors,
                ringNumber, gm.dm);

            #endregion

            #region Bottom Left Corner_4

            vfinal = new Vector2D(-gm.ColumnBounds.Width / 2 - distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
            hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(45 + 180);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            // The left side is filled in direction 180 after the bottom-left corner; the bottom
            // side follows the same pattern in direction 270.
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 180, corridors,
                ringNumber, gm.dm);

            #endregion

            #region Bottom Right Corner_1

            vfinal = new Vector2D(gm.ColumnBounds.Width / 2 + distanceToColumn, -gm.ColumnBounds.Height / 2 - distanceToColumn);
            hdbz = ProductFactory.CreateHdbZPosition(arrangementModel.HDBZName, gm.dm);
            hdbz.Rotate(360 - 45);
            hdbz.Translate(vfinal.X, vfinal.Y);
            hdbz.MotionCorridors = corridors;
            hdbz.RingNumber = ringNumber;
            arrangement.Elements.Add(hdbz);
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 270, corridors,
                ringNumber, gm.dm);

            #endregion

            // The right side gets no corner of its own. This call, with explicit ends, fills from
            // the bottom-right corner back to the top-right corner p in direction 0.
            AddIntermediateElements(arrangement, tangentialDistance, arrangementModel.HDBZName, 0, corridors,
                ringNumber, gm.dm, hdbz, p);
        }
    }
}
