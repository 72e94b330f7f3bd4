/*
 * Inherits the layout of ArrangementStrategy_CircularInternal_EconomicalWithDiagonals unchanged.
 * Only the AddIntermediateElements hook is replaced, forwarding each call with the same spacing,
 * name, angle, corridors, ring number, dm and optional null endpoints to
 * AddIntermediateElementsMidOnAxxis.
 */
using System.Windows.Media.Animation;
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_CircularInternal_SimpleWithDiagonals : ArrangementStrategy_CircularInternal_EconomicalWithDiagonals
    {

        public ArrangementStrategy_CircularInternal_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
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
