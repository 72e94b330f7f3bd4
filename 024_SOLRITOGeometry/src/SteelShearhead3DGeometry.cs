/*
 * 3D steel shear head made of U profiles, HEB profiles and cross-profile polygons, each in a list
 * that starts empty, plus a vertical offset and two heights as plain settable values.
 */
using SOLRITO.Contracts.Geometry;
using System.Collections.Generic;

namespace SOLRITO.Geometry
{
    internal class SteelShearhead3DGeometry : ISteelShearhead3DGeometry
    {
        public List<IUProfile3DGeometry> UProfiles { get; } = new List<IUProfile3DGeometry>();

        public List<IHEBProfile3DGeometry> HEBProfiles { get; } = new List<IHEBProfile3DGeometry>();

        public List<IPolygon> CrossProfiles { get; } = new List<IPolygon>();

        public SteelShearhead3DGeometry() {}
        
        public double OffsetZ { get; set; }

        public double Height { get; set; }

        public double Height_HT { get; set; }
    }
}
