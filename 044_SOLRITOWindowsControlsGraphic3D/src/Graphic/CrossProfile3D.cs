/*
 * Turns a polygon outline into one extruded mesh placed at a given Z. Update builds the mesh and
 * ProfileMesh exposes it; Dispose releases it.
 */
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using SOLRITO.Contracts.Geometry;
using SellaVia.Math;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class CrossProfile3D
    {
        private Mesh _profileMesh;

        public CrossProfile3D()
        {
        }

        public Mesh ProfileMesh => _profileMesh;

        public void Update(IPolygon profileGeometry, double sshOffset, double height, double height_ht)
        {
            // A null or empty polygon returns early and leaves any earlier mesh in place.
            if (profileGeometry == null || (profileGeometry != null && profileGeometry.Points.Count() == 0))
                return;

            List<devDept.Geometry.Point3D> pt3D = profileGeometry.Points.Select(n => new devDept.Geometry.Point3D(n.X, n.Y, sshOffset)).ToList();
            // Repeating the first point closes the path, which the planar region needs as its
            // boundary.
            pt3D.Add(pt3D[0]);

            var curves = new LinearPath(pt3D.ToList());

            var region = new Region(new ICurve[] { curves }, devDept.Geometry.Plane.XY, false);

            // height_ht wins whenever it is positive; otherwise height is used. For example,
            // height 300 with height_ht 0 extrudes 300.
            _profileMesh = region.ExtrudeAsMesh(height_ht > 0 ? height_ht : height, 1, Mesh.natureType.Smooth);
            _profileMesh.ApplyMaterial("sheet", textureMappingType.Cubic, 1, 1);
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
