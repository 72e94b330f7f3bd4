/*
 * Builds one ring of motion corridors around a round column at a corner position. The corridors
 * form an ordered path: a straight bottom run, a quarter arc centered on the column center, and a
 * straight right run. Each piece is cut where it meets two edge lines. One edge line sits left of
 * the column, offset by |EdgeY.r| and tilted by EdgeY.Angle. The other sits above the top, offset
 * by |EdgeX.r| and tilted by EdgeX.Angle. Pieces left with nothing are not added, and
 * CreateMotionCorridors is inherited unchanged from MotionCorridorStrategy_RectangularCorner.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    class MotionCorridorStrategy_CircularCorner : MotionCorridorStrategy_RectangularCorner
    {
        public MotionCorridorStrategy_CircularCorner() : base()
        { }

        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();

            // The offset from the column face grows by half of model.dm per ring: with dm = 20,
            // ring 1 gives 6 and ring 2 gives 16.
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;
            double wide = model.ColumnBounds.Width / 2;//相关线段到Y轴的垂直距离
            // The EdgeY line is a point beside the left face plus a second point 100 units up,
            // rotated about the first by EdgeY.Angle; only its position and direction matter to
            // the intersection calls.
            Vector2D point1 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 0);
            Vector2D point2 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 100);
            point2.RotateAt(model.EdgeY.Angle, point1);

            //左下
            Vector2D pointLd = new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2 - r);
            // The bottom run ends at x = 0, under the column center; its y of -Height/2 - r equals
            // the arc's start only when Height equals Width.
            Vector2D pointLu = new Vector2D(0, -model.ColumnBounds.Height / 2 - r);
            Vector2D crossPoint = VectorGeo.IntersectionLineLine(pointLd, pointLu, point1, point2);
            // Added only when the EdgeY line crosses the bottom line left of x = 0; otherwise the
            // run would have no length or point backwards.
            if (crossPoint.X < pointLu.X)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPoint, pointLu));
            }

            //半径为r的运动走廊
            RotateCorridor rotateCorridor = new RotateCorridor(new Vector2D(0, 0), model.ColumnBounds.Width / 2 + r, 270, 360);
            // The arc's radius is Width/2 + r around the origin, e.g. 20 + 6 = 26 for a 40-wide
            // column at ring 1. Trimming runs only for a tilt above 0.1: a false return keeps the
            // arc whole, a true return with all trim points null drops it, and otherwise the arc
            // is rebuilt between the angles of trim points 0 and 1.
            if (Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                Vector2D[] trimPoinst = new Vector2D[4];
                point1 = new Vector2D(0, model.ColumnBounds.Height / 2 + Math.Abs(model.EdgeX.r));
                point2 = new Vector2D(100, model.ColumnBounds.Height / 2 + Math.Abs(model.EdgeX.r));
                point2.RotateAt(model.EdgeX.Angle, point1);
                if (VectorGeo.ArcTrimLeftOrDelete(rotateCorridor.Midpoint, rotateCorridor.StartVec, rotateCorridor.EndVec, point1, point2 - point1, ref trimPoinst))
                {
                    if (trimPoinst.Any(n => n != null))
                    {
                        rotateCorridor = new
                          RotateCorridor(rotateCorridor.Midpoint, model.ColumnBounds.Width / 2 + r, (trimPoinst[0] - rotateCorridor.Midpoint).Angle,
                          (trimPoinst[1] - rotateCorridor.Midpoint).Angle);
                    }
                    else
                    {
                        rotateCorridor = null;
                    }
                }
            }

            // The EdgeY trim works on the arc already cut by EdgeX and is skipped once that arc
            // was dropped.
            if (rotateCorridor != null && Math.Abs(model.EdgeY.Angle) > 0.1)
            {
                Vector2D[] trimPoinst = new Vector2D[4];
                point1 = new Vector2D(-(model.ColumnBounds.Width / 2 + Math.Abs(model.EdgeY.r)), 0);
                point2 = new Vector2D(-(model.ColumnBounds.Width / 2 + Math.Abs(model.EdgeY.r)), 100);
                point2.RotateAt(model.EdgeY.Angle, point1);
                if (VectorGeo.ArcTrimLeftOrDelete(rotateCorridor.Midpoint, rotateCorridor.StartVec, rotateCorridor.EndVec, point1, point2 - point1, ref trimPoinst))
                {
                    if (trimPoinst.Any(n => n != null))
                    {
                        rotateCorridor = new
                          RotateCorridor(rotateCorridor.Midpoint, model.ColumnBounds.Width / 2 + r, (trimPoinst[0] - rotateCorridor.Midpoint).Angle,
                          (trimPoinst[1] - rotateCorridor.Midpoint).Angle);
                    }
                    else
                    {
                        rotateCorridor = null;
                    }
                }
            }

            if (rotateCorridor != null)
            {
                MotionCorridors.CorridorList.Add(rotateCorridor);
            }

            //角部与梁的运动走廊的交点
            double height = model.ColumnBounds.Height / 2;
            point1 = new Vector2D(0, height + Math.Abs(model.EdgeX.r));
            point2 = new Vector2D(100, height + Math.Abs(model.EdgeX.r));
            point2.RotateAt(model.EdgeX.Angle, point1);

            // The right run starts at the arc's end (Width/2 + r, 0) and is added only when the
            // EdgeX line crosses above that point.
            Vector2D pointld = new Vector2D(model.ColumnBounds.Width / 2 + r, 0);
            pointLu = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2);
            Vector2D crossPointtem = VectorGeo.IntersectionLineLine(pointld, pointLu, point1, point2);
            if (crossPointtem.Y > pointld.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(pointld, crossPointtem));
            }

            return MotionCorridors;
        }
    }
}
