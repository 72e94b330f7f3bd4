/*
 * Builds an extruded column mesh from a 3D geometry's column contour. The base height depends on
 * the slab type of the base geometry, which comes from the IViewController model read as
 * IPosition. Update rebuilds the mesh and Clear disposes it. Mesh exposes the current result,
 * which stays null until an Update succeeds.
 */
using ASFrame.Extensions;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System;
using System.Linq;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    /// <summary>
    /// Klasse zur Darstellung einer Stütze in 3D
    /// </summary>
    internal class Column3D
    {
        private Mesh _columnMesh;
        private IServiceProvider _serviceProvider;

        public Column3D(IGeometry3D geometry3D, IServiceProvider serviceProvider)
        {
            _serviceProvider = serviceProvider;

        }
        public Mesh Mesh
        {
            get { return _columnMesh; }
        }

        public void Update(IGeometry3D geometry3D)
        {
            // A null geometry, a missing contour or a contour with no points leaves the previous
            // mesh in place.
            if (geometry3D == null || geometry3D.ColumnContour == null || geometry3D.ColumnContour?.Points.Count() == 0)
                return;

            //offset der Stütze
            IPosition position = _serviceProvider.GetService<IViewController>().Model as IPosition;
            // If the view controller's model is not an IPosition, nothing changes; the following
            // cast throws if its Geometry is not an IBaseGeometry.
            if (position == null)
                return;
            IBaseGeometry bg = (IBaseGeometry)position.Geometry;
            double offset = 0.0;
            // Bottom plates and single foundations stand the column on the slab top. Otherwise its base sits at
            // minus its height, so it hangs below the slab.
            if (bg.Slab.SlabType.Equals(Contracts.EnumDictionary.SlabTyp.BottomPlate) || bg.Slab.SlabType.Equals(Contracts.EnumDictionary.SlabTyp.SingleFoundation))
                offset = geometry3D.SlabHeight;
            else
                offset = -geometry3D.ColumnHeight;

            var contourPoints = geometry3D.ColumnContour.Points.Select(n => new Point3D(n.X, n.Y, offset)).ToList();
            // The first point is appended again to close the outline before the region and area
            // are built.
            contourPoints.Add(contourPoints[0]);

            var linearPath = new LinearPath(contourPoints.ToList());
            var sparePart = new Region(new ICurve[] { linearPath }, Plane.XY);
            var fix = new AreaProperties(contourPoints).Area;
            // An outline under 1 square unit, for example a 0.5 by 1 rectangle with area 0.5,
            // leaves no mesh at all.
            if (fix < 1)
            {
                _columnMesh = null;
                return;
            }
            // The outline is extruded by ColumnHeight minus 1, so a height of 300 gives 299.
            _columnMesh = sparePart.ExtrudeAsMesh(geometry3D.ColumnHeight - 1, 1, Mesh.natureType.RichPlain);
            _columnMesh.ApplyMaterial("column", textureMappingType.Cubic);
        }

        public void Clear()
        {
            if (_columnMesh != null)
            {
                _columnMesh.Dispose();
                _columnMesh = null;
            }
        }
    }
}
