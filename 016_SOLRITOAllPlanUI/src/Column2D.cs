/*
 * Rebuilds one orange-filled polygon for each column of the model, copying each column's points in
 * order with Z included.
 */
using SellaVia.Math;
using SellaVia.ViewGraphic;
using System.Drawing;

namespace SOLRITO.AllPlan.UI
{

    internal class Column2D : AGraphic2D
    {
        public Column2D() : base()
        {

        }

        protected override void init()
        {
            // Cleared first so that each re-init from a new model or service replaces the old
            // columns instead of adding to them.
            Clear();

            foreach (SOLRITO.AllPlan.Contracts.IXML_Column _col in Model.Columns) {
                
                // column is added to graphic
                vp_Polygon graphic = new vp_Polygon();
                Add(graphic);

                graphic.FillColor = Color.Orange;

                graphic.CreatePoints(_col.Points.Count);

                for (int index = 0; index < _col.Points.Count; index++)
                {
                    PointD point = _col.Points[index];
                    graphic.SetPoint(index, point.X, point.Y, point.Z);
                }
            }



        }
    }
}
