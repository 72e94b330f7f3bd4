/*
 * Draws each point load as an arrow pointing up to Z = 0 at the load's position, plus a kN label.
 * Shaft length is scaled so that MaxPointLoad reaches a tenth of the viewport's larger side, and
 * the arrowhead is a fifth of the shaft.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Math;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using System;
using System.Linq;

namespace SOLRITO.AllPlan.UI
{
    internal class PointLoads : AGraphic2D
    {

        public PointLoads() : base()
        {
        }

        protected override void init()
        {
            this.Clear();

            double max = Model.MaxPointLoad;
            double hh = Math.Max(Viewport.Max.X - Viewport.Min.X, Viewport.Max.Y - Viewport.Min.Y) / 10f;
            foreach (IXML_PointLoad item in Model.PointLoads)
            {
                vp_Line[] lines = new vp_Line[3];
                for (int i = 0; i < lines.Length; i++)
                {
                    lines[i] = new vp_Line();
                    lines[i].LineColor = PositivColor;

                    this.Add(lines[i]);
                }

                // The label shows Max if it outweighs Min in absolute value, otherwise Min, while
                // the length uses AbsMax.
                Pointload val = Pointload.Create(Math.Abs(item.Max) > Math.Abs(item.Min) ? item.Max : item.Min, Pointload.N);
                // Example: AbsMax 3, max 6 and hh 10 give a shaft l = 5 and a head h = 1.
                double l = item.AbsMax / max * hh;
                double h = l / 5d;

                lines[0].SetValue(item.Point.X, item.Point.Y, -l, item.Point.X, item.Point.Y, 0f); // LOAD DIRECTION
                // The two head lines start h below the tip and h/2 to either side in X, meeting at
                // the load point.
                lines[1].SetValue(item.Point.X - h / 2d, item.Point.Y, 0f - h, item.Point.X, item.Point.Y, 0f); // HEAD
                lines[2].SetValue(item.Point.X + h / 2d, item.Point.Y, 0f - h, item.Point.X, item.Point.Y, 0f); // HEAD

                string s = val.ToString(Pointload.kN, "0.00");

                //add text
                vp_Text text = new vp_Text();
                this.Add(text);
                text.Color = PositivColor;
                text.SetValue(item.Point.X, item.Point.Y, s);
            }
        }
    }
}
