using SOLRITO.Contracts.Geometry;
using System.Collections.Generic;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// The 3D parts of a steel shearhead: its U or HEB profile arms and its cross plates.
    /// </summary>
    internal class SteelShearhead3D
    {
        private List<UProfile3D> _uProfiles = new List<UProfile3D>();
        private List<HEBProfile3D> _hebProfiles = new List<HEBProfile3D>();
        private List<CrossProfile3D> _crossProfiles = new List<CrossProfile3D>();

        public List<UProfile3D> UProfiles => _uProfiles;

        public List<HEBProfile3D> HEBProfiles => _hebProfiles;

        public List<CrossProfile3D> CrossProfiles => _crossProfiles;

        /// <summary>
        /// Every part stands on the shearhead's OffsetZ; the cross plates take its heights.
        /// </summary>
        public void Update(ISteelShearhead3DGeometry geometry)
        {
            foreach (var uProfileGeometry in geometry.UProfiles)
            {
                var uProfile = new UProfile3D();
                uProfile.Update(uProfileGeometry, geometry.OffsetZ);
                _uProfiles.Add(uProfile);
            }

            foreach (var hebProfileGeometry in geometry.HEBProfiles)
            {
                var hebProfile = new HEBProfile3D();
                hebProfile.Update(hebProfileGeometry, geometry.OffsetZ);
                _hebProfiles.Add(hebProfile);
            }

            foreach (var polygon in geometry.CrossProfiles)
            {
                var crossProfile = new CrossProfile3D();
                crossProfile.Update(polygon, geometry.OffsetZ, geometry.Height, geometry.Height_HT);
                _crossProfiles.Add(crossProfile);
            }
        }
    }
}
