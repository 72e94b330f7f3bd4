/*
 * Uses the layout of ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals as is and
 * replaces only its AddIntermediateElements hook. Each call is forwarded with identical arguments,
 * optional null element1 and element2 included, to AddIntermediateElementsMidOnAxxis.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularCorner_SimpleWithDiagonals : ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals
    {

        public ArrangementStrategy_RectangularCorner_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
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
