/*
 * Intermediate-support HDBS support model that adds nothing, forwarding its four values to the
 * base constructor.
 */
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    public class  IntermediateSupportHDBSModel : HDBSSupportBaseModel
    {
        public IntermediateSupportHDBSModel(double slabWidth, double supportDepth, double slabHeight, ESlabWidthOption slabWidthOption) : base(slabWidth,supportDepth,slabHeight,slabWidthOption)
        {
        }
    }
}
