/*
 * Keeps everything from ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals except the
 * AddIntermediateElements hook. Every request to fill the space between placed elements is
 * forwarded unchanged to AddIntermediateElementsMidOnAxxis, including the spacing, angle, shared
 * corridors, ring number, dm and the optional endpoints that default to null.
 */
using SOLRITO.Perimeter.Contracs;
using SOLRITO.Contracts;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Math;
using ASFrame.Extensions;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_RectangularEdge_SimpleWithDiagonals : ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals
    {

        public ArrangementStrategy_RectangularEdge_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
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
