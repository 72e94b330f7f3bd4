/*
 * Builds the column corridors for a racetrack-shaped column: two end arcs joined by two straight
 * runs, all pushed out by a clearance that grows with ring number. The track is laid out along x
 * and, for a column taller than it is wide, turned a quarter turn afterwards. A column whose width
 * and height differ by less than 0.001 is treated as a circle.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Math;
using System;

namespace HdbZ.Arrangement
{

    /// <summary>
    /// 跑道型列后台回转走廊添加类型
    /// </summary>
    internal class MotionCorridorStrategy_OvalInternal : MotionCorridorStrategy_RectangularInternal
    {
        public MotionCorridorStrategy_OvalInternal()
        {

        }

        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber)
        {
            var motionCorridors = new MotionCorridors();

            var d = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;
            // This r is only used in the near-circle case; the racetrack path sets it again from
            // r1.
            double r = model.ColumnBounds.Width / 2 + (0.3 + 0.5 * (ringNumber - 1)) * model.dm;
            if (Math.Abs(model.ColumnBounds.Width - model.ColumnBounds.Height) < 0.001)
            {
                motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(0, 0), r, 0, 180));
                motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(0, 0), r, 180, 360));

                return motionCorridors;
            }

            var aBigger = model.ColumnBounds.Width;
            var bSmaller = model.ColumnBounds.Height;
            if (model.ColumnBounds.Height > model.ColumnBounds.Width)
            {
                aBigger = model.ColumnBounds.Height;
                bSmaller = model.ColumnBounds.Width;
            }

            // l is the length of the straight runs and r1 the end radius. For example, 600 by 400,
            // dm 20, ring 1 give l 200, r1 200, d 6, and arcs of radius 206 centred at (±100, 0).
            var l = aBigger - bSmaller;
            var r1 = bSmaller / 2;

            r = r1 + (0.3 + 0.5 * (ringNumber - 1)) * model.dm;
            // The order is right arc (270 to 90), top run going left at y = r1 + d, left arc (90
            // to 270), then bottom run going right at y = -r1 - d.
            motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(l / 2, 0), r, 270, 90));

            var v3 = new Vector2D(l / 2, r1 + d);
            var v4 = new Vector2D(-l / 2, r1 + d);
            motionCorridors.CorridorList.Add(new TranslateCorridor(v3, v4));

            motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(-l / 2, 0), r, 90, 270));

            var v1 = new Vector2D(-l / 2, -r1 - d);
            var v2 = new Vector2D(l / 2, -r1 - d);
            motionCorridors.CorridorList.Add(new TranslateCorridor(v1, v2));


            // The quarter turn takes (x, y) to (-y, x), so the arc centres move to (0, ±l/2), and
            // the arc angles are shifted by 90 to match.
            if (model.ColumnBounds.Height > model.ColumnBounds.Width)
            {
                System.Windows.Media.Matrix m = new System.Windows.Media.Matrix();
                m.Rotate(90);

                foreach (var corridor in motionCorridors.CorridorList)
                {
                    if (corridor is ITranslateCorridor)
                    {
                        var c = corridor as ITranslateCorridor;
                        SellaVia.Math.Extensions.TransformVector2D(m, c.StartVec);
                        SellaVia.Math.Extensions.TransformVector2D(m, c.EndVec);
                    }
                    else if (corridor is IRotateCorridor)
                    {
                        var c = corridor as IRotateCorridor;
                        SellaVia.Math.Extensions.TransformVector2D(m, c.StartVec);
                        SellaVia.Math.Extensions.TransformVector2D(m, c.EndVec);
                        SellaVia.Math.Extensions.TransformVector2D(m, c.Midpoint);
                        c.StartAngle += 90;
                        c.EndAngle += 90;
                    }
                }
            }

            return motionCorridors;
        }
    }
}
