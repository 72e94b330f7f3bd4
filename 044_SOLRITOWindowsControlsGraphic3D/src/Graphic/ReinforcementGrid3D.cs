/*
 * Collects one ReinforcementBar3D mesh per bar of a geometry's reinforcement grid. Update rebuilds
 * the list from scratch, adding upper-layer bars first and then lower-layer bars. Clear disposes
 * each bar's mesh before emptying the list.
 */
using devDept.Eyeshot.Entities;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Contracts;
using System.Collections.Generic;

namespace SOLRITO.Windows.Controls.Graphic3D.Graphic
{
    internal class ReinforcementGrid3D
    {
        private List<ReinforcementBar3D> _bars= new List<ReinforcementBar3D>();

        public ReinforcementGrid3D(IGeometry3D geometry3D)
        {

        }

        public List<ReinforcementBar3D> Bars
        { get { return _bars; } }

        public void Update(IGeometry3D geometry3D)
        {
            // The list is emptied before the null checks, so a null geometry or grid leaves Bars
            // empty. The removed bars are not disposed here; Clear does that.
            _bars.Clear();
            if (geometry3D == null || geometry3D.ReinforcementGrid == null)
                return;
            if (geometry3D.ReinforcementGrid.LowerReinforcementLayer != null || geometry3D.ReinforcementGrid.UpperReinforcementLayer!=null)
            {
                if (geometry3D.ReinforcementGrid.UpperReinforcementLayer != null)
                {
                    // Each layer is a sequence of groups, and every bar of every group gets its
                    // own mesh object.
                    foreach (var item in geometry3D.ReinforcementGrid.UpperReinforcementLayer)
                    {
                        foreach (var bar in item)
                        {
                            var barMesh = new ReinforcementBar3D();
                            barMesh.Update(bar);
                            _bars.Add(barMesh);
                        }
                    }
                }
                // Either layer may be null on its own, and a null layer is simply skipped.
                if (geometry3D.ReinforcementGrid.LowerReinforcementLayer != null)
                {
                    foreach (var item2 in geometry3D.ReinforcementGrid.LowerReinforcementLayer)
                    {
                        foreach (var bar in item2)
                        {
                            var barMesh = new ReinforcementBar3D();
                            barMesh.Update(bar);
                            _bars.Add(barMesh);
                        }
                    }
                }
            }
        }

        public void Clear()
        {
            if (_bars != null)
            {
                foreach (var item in _bars)
                {
                    item.Dispose();
                }
                _bars.Clear();
            }
        }
    }
}
