/*
 * Converts the rail and steel shearhead part of a 3D geometry into render objects. Update rebuilds
 * Rails and SteelShearhead from an IHdbArrangement3DGeometry. Clear disposes the stud rail
 * elements and profile meshes, then empties every collection. The constructor ignores its
 * argument.
 */
using devDept.Eyeshot.Entities;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class Arrangement3D
    {
        private List<Rail3D> _rails = new List<Rail3D>();
        private SteelShearhead3D _steelShearhead = new SteelShearhead3D();

        public Arrangement3D(IGeometry3D geometry3D)
        {

        }

        public List<Rail3D> Rails => _rails;

        public SteelShearhead3D SteelShearhead => _steelShearhead;

        public void Update(IGeometry3D geometry3D)
        {
            // The old content is emptied before the type check, so a geometry whose arrangement is
            // not an HDB arrangement leaves no rails and empty profile lists.
            _rails.Clear();

            _steelShearhead.CrossProfiles.Clear();
            _steelShearhead.UProfiles.Clear();
            _steelShearhead.HEBProfiles.Clear();

            if (!(geometry3D.Arrangement is IHdbArrangement3DGeometry arrangement))
                return;

            if (arrangement.Rails != null)
            {
                foreach (var railElement in arrangement.Rails)
                {
                    var rail = new Rail3D();
                    // Each rail receives the arrangement-wide anchor geometries alongside its own
                    // element.
                    rail.Update(railElement, arrangement.AnchorGeometries);
                    _rails.Add(rail);
                }
            }

            if (arrangement.SteelShearhead != null)
            {
                // A fresh SteelShearhead3D replaces the current instance. Anyone still holding the
                // previous instance sees only the lists emptied above.
                var ssh = new SteelShearhead3D();
                ssh.Update(arrangement.SteelShearhead);
                _steelShearhead = ssh;
            }
        }

        /// <summary>
        /// Each mesh is disposed before its list is cleared, so no rendered object stays alive
        /// after Clear.
        /// </summary>
        public void Clear()
        {
            foreach (var rail in _rails)
            {
                foreach (var railElement in rail.StudRailElements)
                {
                    railElement.Dispose();
                }
                rail.StudRailElements.Clear();
            }
            _rails.Clear();

            foreach (var ushaped in _steelShearhead.UProfiles)
            {
                ushaped.Dispose();
            }
            _steelShearhead.UProfiles.Clear();

            foreach (var hebshaped in _steelShearhead.HEBProfiles)
            {
                hebshaped.Dispose();
            }
            _steelShearhead.HEBProfiles.Clear();

            foreach (var crossshaped in _steelShearhead.CrossProfiles)
            {
                crossshaped.Dispose();
            }
            _steelShearhead.CrossProfiles.Clear();
        }

    }
}
