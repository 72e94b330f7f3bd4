/*
 * Declares no members of its own, so it behaves as the rectangular-corner simple-with-diagonals
 * strategy under its own type name.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_InternalCorner_SimpleWithDiagonals : ArrangementStrategy_RectangularCorner_SimpleWithDiagonals
    {
        public ArrangementStrategy_InternalCorner_SimpleWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }
    }
}
