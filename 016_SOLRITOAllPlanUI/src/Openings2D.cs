/*
 * Draws each opening from the model as a 2D polygon with one vertex per stored point, using only X
 * and Y. init clears earlier shapes first, so repeated calls replace the drawing.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.ViewGraphic;
using System;
using System.Linq;

namespace SOLRITO.AllPlan.UI
{
    internal class Openings2D : AGraphic2D
    {

        public Openings2D() : base()
        {
        }

        protected override void init()
        {
            this.Clear();
            foreach (IXML_Opening item in Model.Openings)
            {
                vp_Polygon poly2d = new vp_Polygon();
                this.Add(poly2d);
                poly2d.CreatePoints(item.Points.Count);
                for (int i = 0; i < item.Points.Count; i++)
                {
                    poly2d.SetPoint(i, item.Points[i].X, item.Points[i].Y);
                }
            }
        }

    }
}
