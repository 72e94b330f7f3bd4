/*
 * Places HdbZ elements in the scene by instancing a single shared block. The block's entities come
 * from the first element's detail geometry. Each element, including the first, gets a
 * BlockReference positioned at its insert point and rotated by its direction. Clear disposes the
 * block and drops the references.
 */
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;
using devDept.Graphics;
using devDept.Geometry;
using SOLRITO.Contracts.Geometry;
using HdbZ.Contracts;
using System.Collections.Generic;
using devDept.Eyeshot.Translators;
using SOLRITO.Contracts;
using SellaVia.Measurement;
using HdbZ.Project;
using System.ComponentModel;
using ASFrame.Extensions.Windows;
namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class HdbZArrangement3D
    {
        private Block _hdbzBlock;
        private List<BlockReference> _references = new List<BlockReference>();
       
        public HdbZArrangement3D(IGeometry3D geometry3D)
        {

        }
        public List<BlockReference> References => _references;
       
        public Block hdbzBlock => _hdbzBlock;

        public void Update(IGeometry3D geometry3D)
        {
            _references.Clear();

            if (!(geometry3D.Arrangement is IHdbZArrangement3DGeometry arrangement))
                return;

            // The block is only rebuilt when elements exist. Otherwise the previous block stays,
            // but the references list is already empty.
            if (arrangement.Elements != null && arrangement.Elements.Count > 0)
            {
                
                _hdbzBlock = new Block("hdbzBlock");
                _hdbzBlock.Description = "hdbzBlock";

                BlockReference b = null;
                foreach (var element in arrangement.Elements)
                {
                    // Only the first element fills the block, so every reference draws that same
                    // geometry.
                    if(arrangement.Elements.IndexOf(element) == 0)
                    {
                        HdbZElement3D elementDetail = new HdbZElement3D();
                        elementDetail.Update(element, arrangement.OffsetZ);                       

                        _hdbzBlock.Entities.AddRange(elementDetail.HdbZElementDetails);
                    }
                    
                    var translateXY = new devDept.Geometry.Translation(element.InsertPoint.X, element.InsertPoint.Y, arrangement.OffsetZ);

                    // Because the rotation is multiplied by the translation, the translation
                    // applies first: the block origin moves to (X, Y, OffsetZ) and then turns
                    // about a vertical axis through the insert point. An Angle of 90 becomes π/2
                    // radians.
                    b = new BlockReference(new devDept.Geometry.Rotation(element.Direction.Angle / 180 * System.Math.PI,
                                new devDept.Geometry.Vector3D(0d, 0d, 1d),
                                new Vector3D(element.InsertPoint.X, element.InsertPoint.Y, 0)) * translateXY, "hdbzBlock");

                    _references.Add(b);                                                   
                }
            }
        }
        /// <summary>
        /// Disposing the block and clearing the references leaves nothing to draw until the next
        /// Update.
        /// </summary>
        public void Clear()
        {
            if (_hdbzBlock != null)
            {
                _hdbzBlock.Dispose();
                _hdbzBlock = null;
            }
            _references.Clear();
        }
    }
}
