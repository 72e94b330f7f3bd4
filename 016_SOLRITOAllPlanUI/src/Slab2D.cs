/*
 * Draws the slab outline as one 2D polygon from the model's SlabPoints, using every point except
 * the last.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Math;
using SellaVia.ViewGraphic;
using System.Collections.Generic;

namespace SOLRITO.AllPlan.UI
{
    internal class Slab2D : AGraphic2D
    {
        public Slab2D() : base()
        {
        }

        protected override void init()
        {
            this.Clear();

            vp_Polygon poly2d = new vp_Polygon();
            this.Add(poly2d);

            IList<PointD> punktyModel = Model.SlabPoints;
            // The polygon gets Count - 1 vertices, matching the loop, which stops before the final
            // point.
            poly2d.CreatePoints(punktyModel.Count - 1);
            for (int i = 0; i < punktyModel.Count - 1; i++)
            {
                poly2d.SetPoint(i, punktyModel[i].X, punktyModel[i].Y);
            }
        }
    }
}
