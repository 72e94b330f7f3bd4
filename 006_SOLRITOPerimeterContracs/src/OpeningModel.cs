/*
 * Serializable, settable IOpening implementation that stores an opening's center vector and its dx
 * and dy values.
 */
using SellaVia.Math;
using System;

namespace SOLRITO.Perimeter.Contracs
{
    [Serializable]
    public class OpeningModel : IOpening
    {
        public OpeningModel()
        {
        }

        public Vector2D Center { get; set; }

        public double dx { get; set; }

        public double dy { get; set; }
    }
}
