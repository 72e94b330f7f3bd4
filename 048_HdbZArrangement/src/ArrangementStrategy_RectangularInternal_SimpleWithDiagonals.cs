/*
 * Uses the layout of ArrangementStrategy_RectangularInternal_EconomicalWithDiagonals unchanged and
 * overrides only AddIntermediateElements. Each call, with its spacing, angle, corridors, ring
 * number, dm and optional null endpoints, goes as is to AddIntermediateElementsMidOnAxxis.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularInternal_SimpleWithDiagonals : ArrangementStrategy_RectangularInternal_EconomicalWithDiagonals
    {
        public ArrangementStrategy_RectangularInternal_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }
        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle,
            IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm,
            IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1,
                element2);
        }
    }
}
