/*
 * Draws every FEM element of the model's mesh as a polygon with no fill colour set, replacing
 * whatever was drawn before.
 */
using SellaVia.Math;
using SellaVia.ViewGraphic;

namespace SOLRITO.AllPlan.UI
{
    internal class FEMElements : AGraphic2D
    {
        public FEMElements() : base()
        {

        }

        protected override void init()
        {
            Clear();

            foreach (SOLRITO.AllPlan.Contracts.IXML_FEM_Element FEM in Model.Mesh.FEM_Elements)
            {

                // element is added to graphic
                vp_Polygon graphic = new vp_Polygon();
                Add(graphic);

                System.Collections.Generic.List<SellaVia.Math.PointD> fempoints = FEM.Points;
                // the last point repeats an earlier one, so it is left out
                graphic.CreatePoints(fempoints.Count - 1);

                // Only X and Y are copied. For a closed quad given as 5 points, indices 0 to 3 are
                // set and index 4 is skipped.
                for (int index = 0; index < fempoints.Count - 1; index++)
                {
                    graphic.SetPoint(index, fempoints[index].X, fempoints[index].Y);
                }
            }
        }
    }
}
