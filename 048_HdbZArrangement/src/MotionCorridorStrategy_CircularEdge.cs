/*
 * Builds one ring of motion corridors for a round column at an edge position. In path order it
 * runs straight down the left side to mid-height, around the lower half circle of radius Width/2 +
 * r about the column center, then straight up the right side. Only the EdgeX line, offset
 * |EdgeX.r| above the top and tilted by EdgeX.Angle, cuts these pieces. Runs with no length and an
 * arc trimmed away are left out.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    class MotionCorridorStrategy_CircularEdge : MotionCorridorStrategy_RectangularEdge
    {
        public MotionCorridorStrategy_CircularEdge() : base()
        { }

        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊 

            //将半径r在X方向上为0时的情况
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;//表示运动走廊边界到柱边界的距离
            double height = model.ColumnBounds.Height / 2;//相关线段到X轴的距离                                              
            Vector2D point1 = new Vector2D(0, height + Math.Abs(model.EdgeX.r));//定义相关线段的端点
            Vector2D point2 = new Vector2D(100, height + Math.Abs(model.EdgeX.r));
            point2.RotateAt(model.EdgeX.Angle, point1);

            Vector2D pointLd = new Vector2D(-model.ColumnBounds.Width / 2 - r, model.ColumnBounds.Height / 2);
            Vector2D pointLu = new Vector2D(-model.ColumnBounds.Width / 2 - r, 0);

            // The left run goes from where the EdgeX line crosses x = -Width/2 - r down to y = 0,
            // where the half circle starts, and exists only if that crossing is above y = 0.
            Vector2D crossPoint = VectorGeo.IntersectionLineLine(pointLd, pointLu, point1, point2);
            //判断检查线是否与X轴有交点
            if (crossPoint.Y > pointLu.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPoint, pointLu));
            }

            // The half circle spans 180 to 360. For a tilt above 0.1 it is rebuilt between trim
            // points 0 and 1, dropped when the trim reports all points null, and kept as is when
            // the trim returns false.
            RotateCorridor rotateCorridor = new RotateCorridor(new Vector2D(0, 0), model.ColumnBounds.Width / 2 + r, 180, 360);
            //判断柱子是否有倾斜
            if (Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                Vector2D[] trimPoinst = new Vector2D[4];
                //判断端点是否在相关线段左侧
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

            //判断端点是否与X轴交于右侧，并作响应处理
            pointLd = new Vector2D(model.ColumnBounds.Width / 2 + r, 0);
            pointLu = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2);


            // The right run reuses the same EdgeX line and is kept only if the crossing lies above
            // y = 0.
            crossPoint = VectorGeo.IntersectionLineLine(pointLd, pointLu, point1, point2);
            if (crossPoint.Y > pointLd.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, crossPoint));
            }

            return MotionCorridors;
        }
    }
}
