using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Contracts;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// One stud rail element: the strip extruded upward from its offset, and its anchors hanging
    /// down from the anchor offset.
    /// </summary>
    internal class StudRailElement3D
    {
        private Mesh _sheetMesh;
        private List<Anchor3D> _anchors = new List<Anchor3D>();

        public Mesh SheetMesh => _sheetMesh;

        public List<Anchor3D> Anchors => _anchors;

        /// <summary>
        /// The i-th anchor stands at the i-th anchor position and takes the shape whose index is
        /// the i-th entry of the element's anchor geometries.
        /// </summary>
        public void Update(IStudRailElement3DGeometry geometry, List<IAnchorGeometry> anchorGeometries)
        {
            Dispose();

            if (geometry.SheetContour != null && geometry.SheetContour.Points.Count > 0)
            {
                var contourPoints = geometry.SheetContour.Points.Select(n => new Point3D(n.X, n.Y, geometry.SheetOffsetZ)).ToList();
                // The contour is implicitly closed; the region needs the first point repeated.
                contourPoints.Add(contourPoints[0]);

                var region = new Region(new ICurve[] { new LinearPath(contourPoints) }, Plane.XY, false);
                _sheetMesh = region.ExtrudeAsMesh(geometry.SheetThickness, 1, Mesh.natureType.Smooth);
                _sheetMesh.ApplyMaterial("sheet", textureMappingType.Cubic, 1, 1);
            }

            if (geometry.AnchorPositions == null || anchorGeometries == null)
                return;

            for (int i = 0; i < geometry.AnchorPositions.Count; i++)
            {
                var anchor = new Anchor3D();
                anchor.Update(geometry.AnchorPositions[i], geometry.AnchorOffsetZ, anchorGeometries[geometry.AnchorGeometries[i]]);
                _anchors.Add(anchor);
            }
        }

        /// <summary>
        /// Releases the strip and every anchor; the element can be filled again by Update.
        /// </summary>
        public void Dispose()
        {
            if (_sheetMesh != null)
            {
                _sheetMesh.Dispose();
                _sheetMesh = null;
            }

            foreach (var anchor in _anchors)
            {
                anchor.Dispose();
            }
            _anchors.Clear();
        }
    }
}
