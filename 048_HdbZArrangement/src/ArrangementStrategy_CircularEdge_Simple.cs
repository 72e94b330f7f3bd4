/*
 * Keeps the circular-edge layout unchanged and replaces only the AddIntermediateElements hook.
 * That hook hands every argument, optional null element1 and element2 included, straight to
 * AddIntermediateElementsMidOnAxxis, so every gap the base fills goes through that method.
 */
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularEdge_Simple : ArrangementStrategy_CircularEdge
    {

        public ArrangementStrategy_CircularEdge_Simple(MotionCorridorStrategy_Base motionCorridorStrategy)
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
