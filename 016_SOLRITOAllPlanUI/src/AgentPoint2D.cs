/*
 * Draws the model's agent point as a white-filled circle of radius 50 with a cross through it.
 * Each arm of the cross runs 2 * Radius = 100 units to either side, so it sticks out 50 past the
 * circle.
 */
using SellaVia.ViewGraphic;
using System.Drawing;

namespace SOLRITO.AllPlan.UI
{
    internal class AgentPoint2D : AGraphic2D
    {
        public AgentPoint2D() : base()
        {

        }

        protected override void init()
        {
            // Emptied first so that a re-init does not stack a second marker on the old one.
            Clear();

            double Radius = 50;

            vp_Circle graphic = new vp_Circle();
            Add(graphic);
            graphic.SetValue(Model.AgentPoint.X, Model.AgentPoint.Y, Radius);
            graphic.FillColor = Color.White;

            vp_Line line = new vp_Line();
            Add(line);
            line.SetValue(Model.AgentPoint.X + 2 * Radius, Model.AgentPoint.Y
                , Model.AgentPoint.X - 2 * Radius, Model.AgentPoint.Y);
            line = new vp_Line();
            Add(line);
            line.SetValue(Model.AgentPoint.X, Model.AgentPoint.Y + 2 * Radius
                , Model.AgentPoint.X, Model.AgentPoint.Y - 2 * Radius);

        }
    }
}
