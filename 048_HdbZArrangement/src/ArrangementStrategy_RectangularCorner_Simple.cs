/*
 * Changes only how the ring builders fill straight sides: every AddIntermediateElements call is
 * routed to AddIntermediateElementsMidOnAxxis with the same arguments.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularCorner_Simple : ArrangementStrategy_RectangularCorner
    {
        public ArrangementStrategy_RectangularCorner_Simple(MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        {
        }

        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm, IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            // element1 and element2 pass through as given, so calls that omit them reach the
            // helper with null.
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1, element2);

        }

    }
}
