/*
 * Turns one reinforcement bar into a round extruded mesh. A circle of half the bar diameter is
 * placed at the insertion point and swept along the bar length.
 */
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using SOLRITO.Contracts;
using System;
using Vector3D = System.Windows.Media.Media3D.Vector3D;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class ReinforcementBar3D
    {
        private Mesh _barMesh;

        public ReinforcementBar3D()
        {
        }

        public void Update(IReinforcementBar bar)
        {
            if (bar == null)
                return;
            // Only a direction exactly equal to (1,0,0) uses the YZ plane and a positive length.
            // Every other direction uses XZ and the negated length, so Length 2.5 becomes -2.5. A
            // diameter of 12 gives a radius of 6.
            var circle = new Circle(bar.Direction.Equals(new Vector3D(1, 0, 0)) ? Plane.YZ : Plane.XZ, new Point3D(bar.InsertionPoint.X, bar.InsertionPoint.Y, bar.InsertionPoint.Z), bar.Diameter / 2);
            var sparePart = new Region(new ICurve[] { circle }, bar.Direction.Equals(new Vector3D(1, 0, 0)) ? Plane.YZ : Plane.XZ);
            var extrudeValue = bar.Direction.Equals(new Vector3D(1, 0, 0)) ? bar.Length : -bar.Length;
            _barMesh = sparePart.ExtrudeAsMesh(extrudeValue, 1, Mesh.natureType.RichPlain);
            _barMesh.ApplyMaterial("sheet", textureMappingType.Cubic);
        }
           

        public void Dispose()
        {
            if(_barMesh!=null)
            {
                _barMesh.Dispose();
                _barMesh = null;
            }
        }
        public Mesh BarMesh
        {
            get { return _barMesh; }
        }
    }
}
