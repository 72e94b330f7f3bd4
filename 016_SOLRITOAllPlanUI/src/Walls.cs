/*
 * Draws each wall from the model as a 2D polygon built from its points and filled with a
 * gray-on-white diagonal cross hatch. init clears earlier shapes first, so redrawing replaces
 * rather than adds.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.ViewGraphic;
using System;
using System.Linq;

namespace SOLRITO.AllPlan.UI
{
    internal class Walls : AGraphic2D
    {
        public Walls() : base()
        {
        }

        protected override void init()
        {
            this.Clear();
            foreach (IXML_Wall item in Model.Walls)
            {
                vp_Polygon poly2d = new vp_Polygon();
                this.Add(poly2d);
                // Each wall gets its own brush instance.
                poly2d.Brush = new System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DiagonalCross, System.Drawing.Color.Gray, System.Drawing.Color.White);
                poly2d.CreatePoints(item.Points.Count);
                for (int i = 0; i < item.Points.Count; i++)
                {
                    poly2d.SetPoint(i, item.Points[i].X, item.Points[i].Y);
                }
            }
        }
    }
}
