/*
 * Inherits the wall-end layout of ArrangementStrategy_Wallend_EconomicalWithDiagonals and
 * overrides only AddIntermediateElements. Each call is forwarded with the same arguments, null
 * element1 and element2 included, to AddIntermediateElementsMidOnAxxis.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_Wallend_SimpleWithDiagonals: ArrangementStrategy_Wallend_EconomicalWithDiagonals
    {
        public ArrangementStrategy_Wallend_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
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
