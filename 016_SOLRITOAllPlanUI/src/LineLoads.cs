/*
 * Draws every line load as a 3D polyline whose height (Z) is the load value, scaled so that
 * MaxLineLoad reaches a tenth of the viewport's larger side. The polyline runs from StartPoint
 * through the point loads to EndPoint. addLine colours each segment by the sign of its Z and
 * splits it with getZeroZPoint where it crosses zero. Each non-zero vertex also gets a vertical
 * drop line and a kN label.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.AllPlan.UI
{
    internal class LineLoads : AGraphic2D
    {

        public LineLoads() : base()
        {
        }

        protected override void init()
        {
            this.Clear();

            double max = Model.MaxLineLoad;
            // Example: a viewport 50 wide and 20 high gives hh = 5, so a load equal to max is
            // drawn at Z = 5.
            double hh = Math.Max(Viewport.Max.X - Viewport.Min.X, Viewport.Max.Y - Viewport.Min.Y) / 10f;
            foreach (IXML_LineLoad item in Model.LineLoads)
            {
                List<IXML_PointLoad> ploads = item.PointLoads;
                vp_Point p1 = new vp_Point(item.StartPoint.X, item.StartPoint.Y, item.StartPoint.Z);
                vp_Point p2 = new vp_Point();
                // Uses all but the last entry of PointLoads before the closing segment to
                // EndPoint. With fewer than two entries, only the line from StartPoint to EndPoint
                // is drawn.
                for (int a = 0; a < ploads.Count - 1; a++)
                {
                    IXML_PointLoad ploadA = ploads[a];
                    // One side is chosen per line load: each point's Max if the line's average max
                    // outweighs its average min in absolute value, otherwise each point's Min,
                    // including on a tie.
                    Pointload val = Pointload.Create(Math.Abs(item.MaxValue_Averange) > Math.Abs(item.MinValue_Averange)
                        ? ploadA.Max
                        : ploadA.Min, Pointload.N);
                    // Example: hh = 5, value 2000 and max 4000 give Z = 2.5.
                    p2 = new vp_Point(ploadA.Point.X, ploadA.Point.Y, hh * val.get_Value(Pointload.N) / max);

                    this.addLine(p1, p2, val.ToString(Pointload.kN, "0.00"));
                    p1 = p2;
                }

                p2 = new vp_Point(item.EndPoint.X, item.EndPoint.Y, item.EndPoint.Z);

                // The empty label keeps the end point from getting text.
                this.addLine(p1, p2, string.Empty);
            }
        }

        private void addLine(vp_Point start, vp_Point end, string value)
        {
            vp_Line line = new vp_Line();
            this.Add(line);

            // Z of zero counts as positive. The colour follows the end point and is reused for the
            // drop line and label.
            System.Drawing.Color c = (end.Z >= 0) ? PositivColor : NegativColor;
            if (start.Z >= 0 && end.Z < 0)
            {
                vp_Point zeroP = this.getZeroZPoint(start, end);
                line.LineColor = PositivColor;
                line.SetValue(start, zeroP);

                line = new vp_Line();
                this.Add(line);
                line.LineColor = NegativColor;
                line.SetValue(zeroP, end);
            }
            else if (start.Z < 0 && end.Z >= 0)
            {
                vp_Point zeroP = this.getZeroZPoint(start, end);
                line.LineColor = NegativColor;
                line.SetValue(start, zeroP);

                line = new vp_Line();
                this.Add(line);
                line.LineColor = PositivColor;
                line.SetValue(zeroP, end);
            }
            else
            {
                line.LineColor = c;
                line.SetValue(start, end);
            }
            // The drop line goes from the vertex to the two-coordinate point at the same X and Y.
            if (end.Z != 0)
            {
                line = new vp_Line();
                this.Add(line);
                line.LineColor = c;
                line.SetValue(end, new vp_Point(end.X, end.Y));
                if (!string.IsNullOrEmpty(value))
                {
                    vp_Text text = new vp_Text();
                    this.Add(text);
                    text.Color = c;
                    text.SetValue(end.X, end.Y, end.Z, value);
                }
            }
        }

        /// <summary>
        /// Linear interpolation with t = -z1/(z2 - z1). Example: z1 = 2 and z2 = -6 give t = 0.25,
        /// a quarter of the way along. Callers pass only segments whose Z values differ in sign, so
        /// the divisor is never zero.
        /// </summary>
        private vp_Point getZeroZPoint(vp_Point p1, vp_Point p2)
        {
            Vector3D v = new Vector3D(p2.X - p1.X, p2.Y - p1.Y, p2.Z - p1.Z);
            double z = -(p1.Z / (p2.Z - p1.Z));
            return new vp_Point(p1.X + (z * (p2.X - p1.X)), p1.Y + (z * (p2.Y - p1.Y)));
        }
    }
}
