/*
 * Describes one slab opening by centre, sizes and type, with a link to a perimeter opening.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using IOpening = SOLRITO.Perimeter.Contracs.IOpening;
using SellaVia.Math;

namespace SOLRITO.Geometry
{
    public class OpeningModel : IOpeningModel
    {
        /// <summary>
        /// Leaves Shape at its default and Index at 0; both have private setters, so only the other
        /// constructor can set them.
        /// </summary>
        public OpeningModel() {}
        public OpeningModel(EOpeningShape shape, int index)
        {
            Shape = shape;
            Index = index;
        }

        public Vector2D Center { get; set; }

        public double dx { get; set; }

        public double dy { get; set; }

        public EOpeningShape Shape { get; private set; }

        public int Index { get; private set; }

        public EOpeningType OpeningType { get; set; }

        public IOpening Opening { get; set; }
    }
}
