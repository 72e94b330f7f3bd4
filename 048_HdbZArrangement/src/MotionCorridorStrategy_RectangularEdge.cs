/*
 * Builds one ring of motion corridors along the bottom of a rectangular column at an edge
 * position. The ring is bounded above by the EdgeX line, which sits |EdgeX.r| above the top and is
 * tilted by EdgeX.Angle. In path order the pieces run down the left side, along the bottom and up
 * the right side, each cut where it meets that line. CreateMotionCorridorsOnColumn rounds both
 * bottom corners with quarter arcs of radius r. CreateMotionCorridors uses square offset corners
 * and picks the bottom run's ends from where the line crosses each side.
 */
using System;
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    class MotionCorridorStrategy_RectangularEdge : MotionCorridorStrategy_Base
    {
        #region - Constructor -
        public MotionCorridorStrategy_RectangularEdge() : base()
        { }
        #endregion - Constructor -

        #region - Public Methods -
        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber = 1)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊 

            //将半径r在X方向上为0时的情况
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;//表示运动走廊边界到柱边界的距离
            double height = model.ColumnBounds.Height / 2;//相关线段到X轴的距离                                              
            Vector2D point1 = new Vector2D(0, height + Math.Abs(model.EdgeX.r));//定义相关线段的端点
            Vector2D point2 = new Vector2D(100, height + Math.Abs(model.EdgeX.r));
            point2.RotateAt(model.EdgeX.Angle, point1);

            // The left run goes down x = -Width/2 - r from its EdgeX crossing to y = -Height/2,
            // where the lower-left arc starts. It is kept only if that crossing is above the arc's
            // start.
            Vector2D pointLd = new Vector2D(-model.ColumnBounds.Width / 2 - r, model.ColumnBounds.Height / 2);
            Vector2D pointLu = new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2);

            Vector2D crossPoint = VectorGeo.IntersectionLineLine(pointLd, pointLu, point1, point2);
            //判断检查线是否与X轴有交点
            if (crossPoint.Y > pointLu.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPoint, pointLu));
            }

            // The lower-left arc spans 180 to 270 around the corner point. For a tilt above 0.1 it
            // is rebuilt between trim points 0 and 1, deleted when all trim points are null, and
            // left whole when the trim returns false.
            RotateCorridor rotateCorridor = new RotateCorridor(new Vector2D(-model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2), r, 180, 270);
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

            //判断端点是否与X轴交于右侧，并作响应处理
            pointLd = new Vector2D(-model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2 - r);
            pointLu = new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2 - r);
            //判断是否有倾角，若有则对pointLd、pointLu进行重新处理
            if (Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                // LineTrimLeft may move the run's start. LineTrimRight then works on that already
                // moved start and may move the end, so the order of the two calls matters.
                Vector2D[] trimPoints = new Vector2D[2];
                if (VectorGeo.LineTrimLeft(pointLd, pointLu, point1, point2 - point1, ref trimPoints))
                {
                    pointLd = trimPoints[0];
                }
                if (VectorGeo.LineTrimRight(pointLd, pointLu, point1, point2 - point1, ref trimPoints))
                {
                    pointLu = trimPoints[0];
                }
            }
            // The bottom run is added in every case, trimmed or not.
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));

            // The lower-right arc spans 270 to 360 and is trimmed by the same rules as the left
            // one.
            rotateCorridor = new RotateCorridor(new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2), r, 270, 360);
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


            // The right run climbs from the arc's end to the EdgeX line and is dropped when the
            // crossing is not above its start.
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
            MotionCorridors MotionCorridors = new MotionCorridors();
            
            double r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;//表示运动走廊边界到柱边界的距离
            double height = model.ColumnBounds.Height / 2;//相关线段到X轴的距离                                              
            Vector2D point1 = new Vector2D(0, height + Math.Abs(model.EdgeX.r));//定义相关线段的端点
            Vector2D point2 = new Vector2D(100, height + Math.Abs(model.EdgeX.r));
            point2.RotateAt(model.EdgeX.Angle, point1);


            //最左端，连接ld和ldd处理                                                         
           
            Vector2D ld = new Vector2D(-model.ColumnBounds.Width / 2 - r, model.ColumnBounds.Height / 2 + r);
            // In the square-corner variant, ld and ldd span the left offset side. Its crossing
            // with the EdgeX line decides whether a left run exists.
            Vector2D ldd = new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2 - r);

            Vector2D crossPointtem = VectorGeo.IntersectionLineLine(ld, ldd, point1, point2);
            if (crossPointtem.Y > ldd.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPointtem, ldd));
            }




            // lu copies the bottom-left corner, and initl is the bottom-right corner (Width/2 + r,
            // -Height/2 - r). crosspoint is where the EdgeX line meets the right offset side.
            Vector2D lu = new Vector2D(ldd);
            //center处理
            Vector2D initl = new Vector2D(model.ColumnBounds.Width / 2 + r, -model.ColumnBounds.Height / 2 - r);//初始点称为initl
            Vector2D initlu = new Vector2D(initl);
            Vector2D luu = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2 + r);
            Vector2D crosspoint = VectorGeo.IntersectionLineLine(initlu, luu, point1, point2);

            
 
            // The bottom run has three cases. If the line crosses both sides above the bottom, the
            // run is the full bottom edge. If it crosses only the left side above, the run ends
            // where the line meets the bottom edge. If it does not cross the left side above, the
            // run starts at that meeting point and ends at initl.
            if (crossPointtem.Y > ldd.Y)
            {
                if (crosspoint.Y > initlu.Y)
                {
                    MotionCorridors.CorridorList.Add(new TranslateCorridor(lu, initl));
                }
                else
                {
                    // crosspoint is replaced by a point on the bottom line, so the right-run check
                    // below compares that point rather than the right-side crossing.
                    crosspoint = VectorGeo.IntersectionLineLine(lu, initl, point1, point2);
                    MotionCorridors.CorridorList.Add(new TranslateCorridor(lu, crosspoint));
                }
            }
            else
            {
                crossPointtem = VectorGeo.IntersectionLineLine(lu, initl, point1, point2);
                MotionCorridors.CorridorList.Add(new TranslateCorridor(crossPointtem, initl));
            }


            // The right run goes from the bottom-right corner up to crosspoint when it lies above
            // that corner.
            if (crosspoint.Y > initlu.Y)
            {
                MotionCorridors.CorridorList.Add(new TranslateCorridor(initlu, crosspoint));
            }
            return MotionCorridors;
        }

        #endregion - Public Methods -

    }
}
