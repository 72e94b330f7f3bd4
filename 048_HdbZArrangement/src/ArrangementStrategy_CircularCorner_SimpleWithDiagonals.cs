/*
 * Builds circular-corner arrangements exactly as the economical-with-diagonals variant does,
 * except for how gaps between two positions are filled.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularCorner_SimpleWithDiagonals : ArrangementStrategy_CircularCorner_EconomicalWithDiagonals
    {
        public ArrangementStrategy_CircularCorner_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        /// <summary>
        /// Every gap fill in this variant, whether it has end elements or not, goes to
        /// AddIntermediateElementsMidOnAxxis.
        /// </summary>
        protected override void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle, SOLRITO.Contracts.IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm, IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            AddIntermediateElementsMidOnAxxis(arrangement, st, hdbzName, angle, motionCorridors, ringNumber, dm, element1, element2);
        }
    }
}
