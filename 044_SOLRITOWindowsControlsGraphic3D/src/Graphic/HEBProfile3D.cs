using devDept.Eyeshot.Entities;
using SOLRITO.Contracts.Geometry;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// One HEB profile arm of a steel shearhead, laid out as a U profile arm is.
    /// </summary>
    internal class HEBProfile3D
    {
        private Mesh _profileMesh;

        public Mesh ProfileMesh => _profileMesh;

        public void Update(IHEBProfile3DGeometry geometry, double offsetZ)
        {
            _profileMesh = UProfile3D.CreateProfileMesh(geometry.Contour, geometry.InsertPoint, geometry.Direction, geometry.Length, offsetZ);
        }

        public void Dispose()
        {
            if (_profileMesh != null)
            {
                _profileMesh.Dispose();
                _profileMesh = null;
            }
        }
    }
}
