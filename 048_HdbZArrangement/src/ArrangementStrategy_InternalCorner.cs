/*
 * Adds no behaviour of its own: it is an ArrangementStrategy_RectangularCorner built with the
 * given motion corridor strategy.
 */
using System.Windows.Media.Animation;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;
using HdbZ.Project;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_InternalCorner: ArrangementStrategy_RectangularCorner
    {

        public ArrangementStrategy_InternalCorner(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }
    }
}
