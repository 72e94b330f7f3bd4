/*
 * End-support HDBS support model that adds nothing, passing its four values to the base
 * constructor.
 */
using SOLRITO.Contracts;

namespace SOLRITO.Geometry
{
    public class EndSupportHDBSModel : HDBSSupportBaseModel
    {
        public EndSupportHDBSModel(double slabWidth, double supportDepth, double slabHeight, ESlabWidthOption slabWidthOption) : base(slabWidth, supportDepth, slabHeight, slabWidthOption)
        {
        }
    }
}
