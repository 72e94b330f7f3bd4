/*
 * Builds the slab mesh by extruding the slab contour from z 0 by SlabHeight and cutting out each
 * opening contour with a solid difference. UpdateAsync does the work on a thread-pool task and
 * returns the mesh. Update waits for that result and stores it for Mesh, and Clear disposes the
 * stored mesh.
 */
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System.Linq;
using System.Threading.Tasks;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// Klasse zur Darstellung einer Platte in 3D
    /// </summary>
    internal class Slab3D
    {
        private Mesh _slabMesh;

        public Slab3D(IGeometry3D geometry3D)
        {

        }

        public Mesh Mesh
        {
            get { return _slabMesh; }
        }

        public void Update(IGeometry3D geometry3D)
        {
            // This blocks the calling thread until the task finishes. A null result, from an empty
            // or missing contour, replaces the stored mesh.
            _slabMesh = UpdateAsync(geometry3D).Result;
        }

        public Task<Mesh> UpdateAsync(IGeometry3D geometry3D)
        {
            return Task.Run(() =>
            {
                if (geometry3D == null || geometry3D.SlabContour == null || geometry3D.SlabContour?.Points.Count() == 0)
                    return null;

                var contourPoints = geometry3D.SlabContour.Points.Select(n => new Point3D(n.X, n.Y, 0)).ToList();
                // The outline is closed by repeating the first point, as is done again for each
                // opening.
                contourPoints.Add(contourPoints[0]);

                var linearPath = new LinearPath(contourPoints.ToList());
                var sparePart = new Region(new ICurve[] { linearPath }, Plane.XY).ExtrudeAsMesh(geometry3D.SlabHeight, 1, Mesh.natureType.RichPlain);

                //Öffnungen werden ausgeschnitten
                foreach (IPolygon polygon in geometry3D.OpeningContours)
                {
                    contourPoints = polygon.Points.Select(n => new Point3D(n.X, n.Y, 0)).ToList();
                    contourPoints.Add(contourPoints[0]);

                    linearPath = new LinearPath(contourPoints.ToList());

                    // The opening prism starts at z 0 and spans the full slab height, so it cuts
                    // right through the slab.
                    Solid openingArea = new Region(new ICurve[] { linearPath }, Plane.XY).ExtrudeAsSolid(0, 0, geometry3D.SlabHeight, 0);
                    var result = Solid.Difference(sparePart.ConvertToSolid(), openingArea);
                    // If the difference yields null, the slab keeps its shape without this
                    // opening; otherwise only the first resulting solid is kept.
                    if (result != null)
                    {
                        sparePart = result[0].ConvertToMesh(true);
                    }
                }
                sparePart.ApplyMaterial("beton", textureMappingType.Cubic, 1.6, 1.6);
                return sparePart;
            });
        }

        public void Clear()
        {
            if (_slabMesh != null)
            {
                _slabMesh.Dispose();
                _slabMesh = null;
            }
        }
    }
}
