/*
 * Builds one ring of motion corridors around the lower-right corner of a rectangular column, in
 * path order: a bottom run, the corner piece, then a right run. Two edge lines bound the path. One
 * lies left of the column, built from EdgeY; the other lies above it, built from EdgeX. Each is
 * offset by the absolute r of its edge and tilted by its Angle. CreateMotionCorridorsOnColumn
 * rounds the corner with a quarter arc trimmed against both lines. CreateMotionCorridors instead
 * extends both runs to a square offset corner. MotionCorridorStrategy_CircularCorner inherits
 * CreateMotionCorridors from here.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    class MotionCorridorStrategy_RectangularCorner : MotionCorridorStrategy_Base
    {
        #region - Constructor -
        public MotionCorridorStrategy_RectangularCorner() : base()
        { }
        #endregion - Constructor -

        #region - Public Methods -
        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber = 1)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊

             
            // Example: with dm = 20, ring 1 gives r = 6 and ring 2 gives r = 16.
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;//表示运动走廊边界到柱边界的距离
            double wide = model.ColumnBounds.Width / 2;//相关线段到Y轴的垂直距离                                          
            Vector2D point1 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 0);//定义相关线段的端点
            Vector2D point2 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 100);
            point2.RotateAt(model.EdgeY.Angle, point1);
            
            
            //左下
            Vector2D pointLd = new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2 - r);
            // The bottom run stops at x = Width/2, directly below the corner. The arc centered on
            // (Width/2, -Height/2) with radius r starts there.
            Vector2D pointLu = new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2 - r);
            Vector2D crossPoint = VectorGeo.IntersectionLineLine(pointLd, pointLu, point1, point2);
            // Kept only when the EdgeY line meets the bottom line left of that end point.
            if (crossPoint.X < pointLu.X)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPoint, pointLu));
            }

            //处理下部圆形运动走廊；在通过左部裁剪一次，若有倾角再通过倾角线段裁剪一次
            RotateCorridor rotateCorridor = new RotateCorridor(new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2), r, 270, 360);
            // The arc is trimmed first by the EdgeX line, then by the EdgeY line, each only for a
            // tilt above 0.1. A false return keeps the arc, and a true return with every trim
            // point null deletes it. Otherwise the new start and end angles are the directions
            // from the corner to trim points 0 and 1.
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
                       RotateCorridor(rotateCorridor.Midpoint, r, (trimPoinst[0] - rotateCorridor.Midpoint).Angle,
                       (trimPoinst[1] - rotateCorridor.Midpoint).Angle);
                    }
                    else
                    {
                        rotateCorridor = null;
                    }
                }

            }
            
            
            // Skipped once the EdgeX trim deleted the arc, so the second trim never reads a null
            // corridor.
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
                       RotateCorridor(rotateCorridor.Midpoint, r, (trimPoinst[0] - rotateCorridor.Midpoint).Angle,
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
            // The right run starts at (Width/2 + r, -Height/2), the arc's end, and rises to the
            // EdgeX line. It is dropped when that crossing is not above its start.
            Vector2D pointld = new Vector2D(model.ColumnBounds.Width / 2 + r, -model.ColumnBounds.Height / 2);
            pointLu = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2);
            Vector2D crossPointtem = VectorGeo.IntersectionLineLine(pointld, pointLu, point1, point2);
            if (crossPointtem.Y > pointld.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(pointld, crossPointtem));
            }
            return MotionCorridors;
        }

        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridors(IPerimeterModel model, int ringNumber)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊
            
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;//表示运动走廊边界到柱边界的距离
            double wide = model.ColumnBounds.Width / 2;//相关线段到Y轴的垂直距离                                          
            Vector2D point1 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 0);//定义相关线段的端点
            Vector2D point2 = new Vector2D(-(wide + Math.Abs(model.EdgeY.r)), 100);
            point2.RotateAt(model.EdgeY.Angle, point1);

            // Without an arc both runs meet at the offset corner (Width/2 + r, -Height/2 - r). For
            // Width 40, Height 60 and r 6 that is (26, -36), the end of the bottom run and the
            // start of the right run.
            Vector2D ld= new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2 - r);
            Vector2D lu = new Vector2D(model.ColumnBounds.Width / 2 + r, -model.ColumnBounds.Height / 2 - r);
            Vector2D crossPoint = VectorGeo.IntersectionLineLine(ld, lu, point1, point2);
            // The bottom run exists only if the EdgeY line crosses the bottom line left of the
            // corner.
            if (crossPoint.X < lu.X)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPoint, lu));
            }


            double height = model.ColumnBounds.Height / 2;
            point1 = new Vector2D(0, height + Math.Abs(model.EdgeX.r));
            point2 = new Vector2D(100, height + Math.Abs(model.EdgeX.r));
            point2.RotateAt(model.EdgeX.Angle, point1);

            Vector2D ld1= new Vector2D(model.ColumnBounds.Width / 2 + r, -model.ColumnBounds.Height / 2 - r);
            Vector2D lu1 = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2 + r);
            Vector2D crossPointtem = VectorGeo.IntersectionLineLine(ld1, lu1, point1, point2);
            // lu1 only fixes the direction of the vertical line; the right run actually ends at
            // its crossing with the EdgeX line.
            if (crossPointtem.Y > ld1.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(ld1, crossPointtem));
            }
            return MotionCorridors;
        }

        #endregion - Public Methods -

    }
}
