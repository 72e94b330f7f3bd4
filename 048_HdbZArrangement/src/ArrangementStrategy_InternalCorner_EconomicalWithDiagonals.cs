/*
 * Reuses the rectangular-corner arrangement with diagonals unchanged; the constructor only passes
 * the motion corridor strategy on to that base.
 */
using HdbZ.Contracts;
using HdbZ.Project;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_InternalCorner_EconomicalWithDiagonals : ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals
    {
        public ArrangementStrategy_InternalCorner_EconomicalWithDiagonals(
            MotionCorridorStrategy_Base motionCorridorStrategy) : base(motionCorridorStrategy)
        { }

    }
}
