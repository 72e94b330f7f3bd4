/*
 * Base support geometry for HDBS slabs, storing slab width and height, support depth and a width
 * option; the end and intermediate subclasses shown add no members of their own.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Geometry
{
    public class HDBSSupportBaseModel : ISlabSupportGeometryModel
    {
        public HDBSSupportBaseModel(double slabWidth,double supportDepth, double slabHeight, ESlabWidthOption slabWidthOption)
        {
            SlabWidth = slabWidth;
            SlabHeight = slabHeight;
            SupportDepth = supportDepth;
            SlabWidthOption = slabWidthOption;
        }

        public double SlabWidth { get; set; }

        public double SlabHeight { get; set; }

        public double SupportDepth { get; set; }

        public ESlabWidthOption SlabWidthOption { get; set; }


    }
}
