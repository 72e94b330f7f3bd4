/*
 * Adds nothing to ArrangementStrategy_RectangularCorner_Simple; the constructor only passes the
 * motion corridor strategy on.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_InternalCorner_Simple : ArrangementStrategy_RectangularCorner_Simple
    {
        public ArrangementStrategy_InternalCorner_Simple(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }
    }
}
