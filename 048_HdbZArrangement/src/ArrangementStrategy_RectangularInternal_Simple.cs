/*
 * Pile-layout strategy for a retaining-pile support system. It inherits construction and every
 * other step from the rectangular internal strategy, and changes only how intermediate piles are
 * added.
 */
using HdbZ.Contracts;
using HdbZ.Project;

namespace HdbZ.Arrangement
{
    /// <summary>
    /// 围护桩支护体系下使用的桩位布置方法
    /// </summary>
    internal class ArrangementStrategy_RectangularInternal_Simple : ArrangementStrategy_RectangularInternal
    {
        public ArrangementStrategy_RectangularInternal_Simple(
            MotionCorridorStrategy_Base motionCorridorStrategy) : 
            base(motionCorridorStrategy) { }


        protected override void AddIntermediateElements(
            Arrangement arrangement,
            double st,
            string hdbzName,
            double angle,
            SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors,
            int ringNumber,
            double dm,
            IHDBZPosition element1 = null,
            IHDBZPosition element2 = null)
        {
            // All arguments, including the optional neighbouring elements, pass unchanged to
            // AddIntermediateElementsMidOnAxxis.
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1,element2);
        }
    }
}
