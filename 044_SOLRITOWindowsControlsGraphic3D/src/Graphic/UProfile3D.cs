using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Contracts.Geometry;
using System.Linq;
using Vector2D = SellaVia.Math.Vector2D;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// One U profile arm of a steel shearhead.
    /// </summary>
    internal class UProfile3D
    {
        private Mesh _profileMesh;

        public Mesh ProfileMesh => _profileMesh;

        public void Update(IUProfile3DGeometry geometry, double offsetZ)
        {
            _profileMesh = CreateProfileMesh(geometry.Contour, geometry.InsertPoint, geometry.Direction, geometry.Length, offsetZ);
        }

        public void Dispose()
        {
            if (_profileMesh != null)
            {
                _profileMesh.Dispose();
                _profileMesh = null;
            }
        }

        /// <summary>
        /// Extrudes the section and lays it along the arm. The section's x runs to the right of
        /// the arm direction and its y up from offsetZ; the arm runs Length from the insert point.
        /// The section is drawn in XY and extruded toward -Z; turning it +90 degrees about X makes
        /// y the height and lets the extrusion run along +Y, and turning it about Z by the
        /// direction's angle less 90 degrees puts x on the right normal and the extrusion on the
        /// direction. An empty section gives no mesh.
        /// </summary>
        internal static Mesh CreateProfileMesh(IPolygon contour, Vector2D insertPoint, Vector2D direction, double length, double offsetZ)
        {
            if (contour == null || contour.Points.Count == 0)
                return null;

            var points = contour.Points.Select(n => new Point3D(n.X, n.Y, 0)).ToList();
            points.Add(points[0]);

            var region = new Region(new ICurve[] { new LinearPath(points) }, Plane.XY, false);
            Mesh mesh = region.ExtrudeAsMesh(-length, 1, Mesh.natureType.Smooth);

            Transformation placement = new Translation(insertPoint.X, insertPoint.Y, offsetZ)
                * new Rotation((direction.Angle - 90) / 180 * System.Math.PI, new Vector3D(0, 0, 1))
                * new Rotation(System.Math.PI / 2, new Vector3D(1, 0, 0));
            mesh.TransformBy(placement);
            mesh.ApplyMaterial("sheet", textureMappingType.Cubic, 1, 1);
            return mesh;
        }
    }
}
