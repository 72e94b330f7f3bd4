/*
 * Builds a 3D anchor as a stack of five meshes centred on one XY point and hanging downward from a
 * sheet plane at a given Z. Update rebuilds the whole stack from an anchor geometry and exposes it
 * through AnchorParts. Dispose releases the meshes and empties that list.
 */
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using System.Collections.Generic;
using SOLRITO.Contracts;
using SellaVia.Math;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class Anchor3D
    {
        public Anchor3D()
        {
        }

        private Mesh _cone;
        private Mesh _cylinder;

        private List<Mesh> _anchorParts = new List<Mesh>();
        public List<Mesh> AnchorParts => _anchorParts;

        /// <summary>
        /// These sizes are only defaults. Update overwrites every one of them except
        /// _cylinderTopHeight, which stays 5 and sets the thickness of both end discs.
        /// </summary>
        private double _coneHeight = 10;
        private double _coneTopRadius = 7;
        private double _coneBaseRadius = 20;

        private double _cylinderTubeHeight = 50;
        private double _cylinderTopHeight = 5;

        /// <summary>
        /// The list is cleared first, so calling Update again replaces the stack rather than adding
        /// to it. Parts are added top to bottom: head disc, cone narrowing to the shaft, shaft,
        /// cone widening to the header radius, foot disc.
        /// </summary>
        public void Update(Vector2D vec, double sheetOffsetZ, IAnchorGeometry geometry)
        {
            _anchorParts.Clear();
            _coneBaseRadius = geometry.AnchorHeaderDiameter / 2;
            _coneTopRadius = geometry.AnchorDiameter / 2;
            // The cone height comes from the radius difference and a 24° slope. For example, a
            // header diameter of 40 and an anchor diameter of 14 give radii of 20 and 7, and a
            // height of 13 × tan 24° ≈ 5.79.
            _coneHeight = (_coneBaseRadius - _coneTopRadius) * System.Math.Tan(System.Math.PI / 180 * 24);
            // The shaft takes whatever length remains, so the five parts together span exactly
            // AnchorHeight. With the numbers above and an AnchorHeight of 125, the shaft is 125 −
            // 10 − 11.58 = 103.42; a short anchor height can make this negative.
            _cylinderTubeHeight = geometry.AnchorHeight - 2 * _cylinderTopHeight - 2 * _coneHeight;

            _cylinder = Mesh.CreateCylinder(_coneBaseRadius, _cylinderTopHeight, 20, Mesh.natureType.Plain);
            _cylinder.ApplyMaterial("anchor", textureMappingType.Cubic, 1, 1);
            // Each mesh starts at z = 0 and extends upward. Shifting it down by its own height
            // puts its top flush with the sheet plane, and each later part is shifted so its top
            // meets the previous part's bottom.
            _cylinder.Translate(vec.X, vec.Y, (sheetOffsetZ - _cylinderTopHeight));
            _anchorParts.Add(_cylinder);

            _cone = Mesh.CreateCone(_coneTopRadius, _coneBaseRadius, _coneHeight, 30, Mesh.natureType.Plain);
            _cone.ApplyMaterial("anchor", textureMappingType.Cubic, 1, 1);
            _cone.Translate(vec.X, vec.Y, (sheetOffsetZ - _cylinderTopHeight - _coneHeight));
            _anchorParts.Add(_cone);

            _cylinder = Mesh.CreateCylinder(_coneTopRadius, _cylinderTubeHeight, 20, Mesh.natureType.Plain);
            _cylinder.ApplyMaterial("anchor", textureMappingType.Cubic, 1, 1);
            _cylinder.Translate(vec.X, vec.Y, (sheetOffsetZ - _cylinderTopHeight - _coneHeight - _cylinderTubeHeight));
            _anchorParts.Add(_cylinder);

            _cone = Mesh.CreateCone(_coneBaseRadius, _coneTopRadius, _coneHeight, 30, Mesh.natureType.Plain);
            _cone.ApplyMaterial("anchor", textureMappingType.Cubic, 1, 1);
            _cone.Translate(vec.X, vec.Y, (sheetOffsetZ - _cylinderTopHeight - 2 * _coneHeight - _cylinderTubeHeight));
            _anchorParts.Add(_cone);

            _cylinder = Mesh.CreateCylinder(_coneBaseRadius, _cylinderTopHeight, 20, Mesh.natureType.Plain);
            _cylinder.ApplyMaterial("anchor", textureMappingType.Cubic, 1, 1);
            _cylinder.Translate(vec.X, vec.Y, (sheetOffsetZ - 2 * _cylinderTopHeight - 2 * _coneHeight - _cylinderTubeHeight));
            _anchorParts.Add(_cylinder);

        }
        /// <summary>
        /// _cone and _cylinder hold the last cone and cylinder created, which are also entries in
        /// _anchorParts.
        /// </summary>
        public void Dispose()
        {
            if (_cone != null)
            {
                _cone.Dispose();
                _cone = null;
            }

            if (_cylinder != null)
            {
                _cylinder.Dispose();
                _cylinder = null;
            }

            foreach (var part in _anchorParts)
            {
                if (part != null)
                    part.Dispose();
            }

            _anchorParts.Clear();
        }
    }
}
