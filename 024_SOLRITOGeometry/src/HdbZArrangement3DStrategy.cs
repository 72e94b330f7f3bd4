/*
 * Packs the elements of an HdbZ arrangement into a 3D geometry object together with a vertical
 * offset. A null arrangement yields null, and every element must be an IHDBZPosition for the typed
 * foreach cast to succeed.
 */
using HdbZ.Contracts;

namespace SOLRITO.Geometry
{
    internal class HdbZArrangement3DStrategy
    {
        public HdbZArrangement3DStrategy()
        {

        }

        public SOLRITO.Contracts.IArrangement3DGeometry Create(IHDBZArrangement arrangement, double offsetZ)
        {
            if (arrangement == null) { return null; }
            var geo = new HdbZArrangement3DGeometry();
            foreach (IHDBZPosition ele in arrangement.Elements)
            {
                geo.Elements.Add(ele);
            }
            geo.OffsetZ = offsetZ;
            return geo;
        }
    }
}
