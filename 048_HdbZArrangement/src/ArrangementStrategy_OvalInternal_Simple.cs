/*
 * Oval inner-ring strategy that keeps all of its parent's layout and changes only how intermediate
 * positions are added between two elements, handing that work to
 * AddIntermediateElementsMidOnAxxis.
 */
using SOLRITO.Contracts;
using HdbZ.Contracts;
using HdbZ.Project;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_OvalInternal_Simple : ArrangementStrategy_OvalInternal
    {
        public ArrangementStrategy_OvalInternal_Simple(MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// Passes every argument through unchanged, including the optional end elements, which may
        /// be null.
        /// </summary>
        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm, IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            this.AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1, element2);
        }
    }
}
