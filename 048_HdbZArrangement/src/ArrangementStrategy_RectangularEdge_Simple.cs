/*
 * Places elements along a rectangular column edge the same way as
 * ArrangementStrategy_RectangularEdge. The one difference is that the middle part of the outermost
 * row is filled by AddIntermediateElementsMidOnAxxis, which receives every argument of the
 * override unchanged, including the optional element1 and element2.
 */
namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularEdge_Simple : ArrangementStrategy_RectangularEdge
    {
        /// <summary>
        /// Keeps no state of its own; the corridor strategy is passed straight to the base class.
        /// </summary>
        public ArrangementStrategy_RectangularEdge_Simple(MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// 增加最边上一行的中间部分
        /// </summary>
        /// <param name="arrangement"></param>
        /// <param name="st"></param>
        /// <param name="hdbzName"></param>
        /// <param name="angle"></param>
        /// <param name="element1">>第一个位置部品</param>
        /// <param name="element2">面边界最近的一个</param>
        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle, SOLRITO.Contracts.IMotionCorridors<HdbZ.Contracts.IHDBZPosition> motionCorridors, int ringNumber, double dm, HdbZ.Contracts.IHDBZPosition element1 = null, HdbZ.Contracts.IHDBZPosition element2 = null)
        {
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1, element2);
        }
    }
}
