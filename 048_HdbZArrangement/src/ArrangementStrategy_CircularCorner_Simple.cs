/*
 * Keeps the whole layout of ArrangementStrategy_CircularCorner and changes only how intermediate
 * elements are added. Each such request goes to AddIntermediateElementsMidOnAxxis.
 */
using System.Windows.Media.Animation;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularCorner_Simple : ArrangementStrategy_CircularCorner
    {
        public ArrangementStrategy_CircularCorner_Simple(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }
        /// <summary>
        /// Forwards every argument unchanged, including element1 and element2 when they keep their
        /// null defaults.
        /// </summary>
        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle,
            IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm,
            IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1,
                element2);
        }
    }
}
