/*
 * Builds the full outline of an uncut oval, offset by ls. It is a circle when x and y match within
 * 0.001; otherwise it is two end arcs joined by top and bottom straights. The shape is always
 * built lying along X and turned 90° at the end when y is the longer side.
 */
using System;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;

using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation
{
    class PerimeterStrategy_OvalInternal : PerimeterStrategy_Base
    {
        public PerimeterStrategy_OvalInternal():base()
        {

        }

        public override IPerimeter CreatePerimeter(IPerimeterModel model,  double ls)
        {
            if ((model as OvalModel) == null)
                return null;
            var perimeter = new Perimeter();
            var mm = model as OvalModel;
            if (Math.Abs(mm.x - mm.y) < 0.001)
            {
                // Circle: two half arcs of radius x/2 + ls around the origin, one from 0° to 180°
                // and one from 180° back to 0°.
                var r = mm.x / 2.0;
                var section = new ArcSection(0, 0, r + ls, 0, 180);
                perimeter.Sections.Add(section);
                section = new ArcSection(0, 0, r + ls, 180, 0);
                perimeter.Sections.Add(section);
                return perimeter;
            }
            var minx = mm.x / 2.0;
            var miny = mm.y / 2.0;
            var b_x_y_squre = (Math.Abs(mm.x - mm.x1) < 0.0001);
            var b_y_y_squre = Math.Abs(mm.y - mm.y1) < 0.0001;
            // With x matching x1 and y matching y1 (within 0.0001), top and bottom are single
            // straights between the arc centers. Example: x=10, y=6, ls=1 gives teX=2 and r=4,
            // arcs around (±2,0), and straights at y=±4 from -2 to 2.
            if (b_x_y_squre && b_y_y_squre)
            {
                var maxx = mm.x;
                var maxy = mm.y;
                var teX = Math.Abs(mm.x - mm.y) / 2.0;

                if (maxy > maxx)
                {
                    maxx = mm.y;
                    maxy = mm.x;
                }
                var r = maxy / 2.0 + ls;

                var section = new ArcSection(teX, 0.0, r, -90.0, 90.0);
                perimeter.Sections.Add(section);
                section = new ArcSection(-teX, 0.0, r, 90.0, 90.0+180);
                perimeter.Sections.Add(section);

                var l = new LineSection(new Vector2D(-teX, r), new Vector2D(teX, r));
                perimeter.Sections.Add(l);
                l = new LineSection(new Vector2D(-teX, -r), new Vector2D(teX, -r));
                perimeter.Sections.Add(l);
            }
            else
            {
                var maxx = mm.x;
                var maxy = mm.y;
                // Otherwise each straight is split into two pieces of length rectX, one ending at
                // each arc center. rectX is half of x1 less the short side, or half of y1 less x
                // when y is longer.
                var rectX = (mm.x1 - mm.y) / 2;
                var teX = Math.Abs(mm.x - mm.y) / 2.0;
                if (maxy > maxx)
                {
                    maxx = mm.y;
                    maxy = mm.x;
                    rectX = (mm.y1 - mm.x) / 2;
                }
                var r = maxy / 2.0 + ls;

                var section = new ArcSection(teX, 0.0, r, -90.0, 90.0);
                perimeter.Sections.Add(section);
                section = new ArcSection(-teX, 0.0, r, 90.0, 90.0 + 180);
                perimeter.Sections.Add(section);

                var l = new LineSection(new Vector2D(teX - rectX, r), new Vector2D(teX, r));
                perimeter.Sections.Add(l);
                l = new LineSection(new Vector2D(-teX, r), new Vector2D(-teX + rectX, r));
                perimeter.Sections.Add(l);
                l = new LineSection(new Vector2D(teX - rectX, -r), new Vector2D(teX, -r));
                perimeter.Sections.Add(l);
                l = new LineSection(new Vector2D(-teX, -r), new Vector2D(-teX + rectX, -r));
                perimeter.Sections.Add(l);
            }


            // A taller oval was built lying down, so a 90° turn, which maps (1,0) to (0,1), stands
            // it up. The turn is applied to every line's direction, start and end and to every
            // arc's center, start and end.
            if (mm.y > mm.x)
            {
                var m = System.Windows.Media.Matrix.Identity;
                m.Rotate(90);
                foreach (var v in perimeter.Sections)
                {
                    if (v as ILineSection != null)
                    {
                        var l = v as LineSection;
                        Extensions.TransformVector2D(m, l.DirectionVector);
                        Extensions.TransformVector2D(m, l.StartVector);
                        Extensions.TransformVector2D(m, l.EndVector);

                    }
                    else if (v as IArcSection != null)
                    {
                        var l = v as ArcSection;
                        Extensions.TransformVector2D(m, l.CenterVector);
                        Extensions.TransformVector2D(m, l.StartVector);
                        Extensions.TransformVector2D(m, l.EndVector);
                    }
                }
            }

            return perimeter;
        }


            
    }
}
