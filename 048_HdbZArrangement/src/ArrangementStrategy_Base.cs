/*
 * Builds candidate element arrangements for a geometry model and returns the first candidate whose
 * IsSuccess is set, or null if none is. A subclass fills the shared Arrangements list in
 * BuildArrangements. The base class then edits every candidate in place: it removes elements cut
 * by blade columns, openings or single-foundation slab bounds, splits the shared motion-corridor
 * lists at blade-column strips and opening wedges, records the open corridor ends as breakpoints
 * and marks outlying inner-ring elements as constructive. Breakpoints are derived from the
 * corridors after trimming, so the order of steps in CreateArrangement matters. The remaining
 * protected helpers insert evenly spaced elements between two positions, find where a segment
 * crosses an axis, drop elements beyond an edge line and give blade-column and edge distances for
 * subclasses.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Geometry;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using SellaVia.Math;
using IColumnRectangleModel = SOLRITO.Perimeter.Contracs.IColumnRectangleModel;
using IColumnWallendModel = SOLRITO.Perimeter.Contracs.IColumnWallendModel;
using IEdgeModel = SOLRITO.Perimeter.Contracs.IEdgeModel;

namespace HdbZ.Arrangement
{
    /// <summary>
    /// 布置策略的基类
    /// </summary>
    internal abstract class ArrangementStrategy_Base
    {
        protected MotionCorridorStrategy_Base motionCorridorStrategy;

        /// <summary>
        /// Multiplied by the model's dm in DeltaXBladeColumn and DeltaYBladeColumn, where the
        /// product is capped at a quarter of x1 or y1.
        /// </summary>
        public const double BladeColumnDistanceFactor = 0.533;


        #region Properties

        /// <summary>
        /// 布置
        /// </summary>
        public List<IHDBZArrangement> Arrangements { get; } = new List<IHDBZArrangement>();
        #endregion Properties



        /// <summary>
        /// Konstruktor
        /// </summary>
        public ArrangementStrategy_Base()
        {
        }

        /// <summary>
        /// 创建布置
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        public IHDBZArrangement CreateArrangement(IArrangementModel model)
        {
            // Init runs before anything else; the base version empties Arrangements, so candidates
            // from an earlier call on the same instance are not returned again.
            Init(model);

            // Every later step loops over all candidates this call puts into Arrangements; nothing
            // is evaluated until all of them exist.
            BuildArrangements(model);

            // Element removals come before corridor trimming. They only take positions out of
            // Elements, while the corridor steps rewrite the corridor lists that the remaining
            // elements share.
            RemoveElementsByBladeColumns(model);

            RemoveElementsByOpenings(model);

            // Runs only for single-foundation slabs and drops any element that reaches outside the
            // slab rectangle.
            RemoveElementsBySingleFoundation(model);

            //创建山墙扣柱开间后的墙所在的运动走廊
            RemoveMotionCorridorsByBladeColumns(model);

            //创建开洞后的运动走廊
            RemoveMotionCorridorsByOpenings(model);

            //整理布置，检查运动走廊
            CreateBreakPoints(model);

            //构筑型构件
            ConstructiveElements(model);

            //获取第一个组合正确的布置并返回
            IHDBZArrangement retArrangement = Arrangements.Where(n => n.IsSuccess).FirstOrDefault();

            // FirstOrDefault yields null when no candidate has IsSuccess set, so callers must
            // handle a null result.
            return retArrangement;
        }

        /// <summary>
        /// 包含构建各种形式的布置（主要算法）在子类中
        /// </summary>
        /// <param name="model"></param>
        protected abstract void BuildArrangements(IArrangementModel model);


        #region 基类中的各种过程方法
        /// <summary>
        /// 初始化
        /// </summary>
        /// <param name="model"></param>
        protected virtual void Init(IArrangementModel model)
        {
            // Shared state between the steps is this list alone, so clearing it is what makes one
            // call independent of the previous one.
            Arrangements.Clear();
        }

        /// <summary>
        /// 根据山墙扣柱剪切元素
        /// </summary>
        /// <param name="model"></param>
        protected virtual void RemoveElementsByBladeColumns(IArrangementModel model)
        {
            // Only rectangle models flagged as blade columns are handled; any other geometry
            // leaves the elements untouched.
            RectangleModel rect = model.GeometryModel as RectangleModel;
            if (rect == null || !rect.IsBladeColumn) return;

            // A side that is not a blade column leaves its pair of bounds equal. The strict
            // "greater than lower and less than upper" test below can then never hold, so that
            // side removes nothing.
            Vector2D va0 = new Vector2D();
            Vector2D va1 = new Vector2D();
            Vector2D vb0 = new Vector2D();
            Vector2D vb1 = new Vector2D();
            if (rect.aIsBladeColumn)
            {
                // The strip is centred on the Y axis and is 2 narrower than x − x1. Example: x =
                // 400 and x1 = 300 give va0.X = −49 and va1.X = 49, so elements whose insert point
                // X lies strictly between −49 and 49 are removed.
                va0.X = -(rect.x - rect.x1) / 2 + 1;
                va0.Y = 0;

                va1.X = -va0.X;
                va1.Y = -va0.Y;
            }
            if (rect.bIsBladeColumn)
            {
                vb0.X = 0;
                // Same rule across the X axis. Example: y = 500 and y1 = 300 remove elements whose
                // insert point Y lies strictly between −99 and 99.
                vb0.Y = -(rect.y - rect.y1) / 2 + 1;

                vb1.X = -vb0.X;
                vb1.Y = -vb0.Y;
            }

            // Matches are gathered first and removed after the loop, so Elements is not changed
            // while it is being enumerated.
            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(n =>
             {
                 List<IHDBZPosition> remElements = new List<IHDBZPosition>();
                 //构件插入点在山墙边内
                 foreach (IHDBZPosition element in n.Elements)
                 {
                     // Only the insert point is tested here, not the element's contour. The
                     // continue keeps an element that lies in both strips from being listed twice.
                     if (element.InsertPoint.X > va0.X && element.InsertPoint.X < va1.X)
                     {
                         remElements.Add(element);
                         continue;
                     }
                     if (element.InsertPoint.Y > vb0.Y && element.InsertPoint.Y < vb1.Y)
                     {
                         remElements.Add(element);
                     }
                 }
                 remElements.ForEach(m =>
                 {
                     n.Elements.Remove(m);
                 });
             });
        }

        /// <summary>
        /// 根据开洞剪切元素
        /// </summary>
        /// <param name="model"></param>
        protected void RemoveElementsByOpenings(IArrangementModel model)
        {
            // With no geometry or no openings, all elements are kept.
            if (model.GeometryModel == null || model.GeometryModel.Openings == null || model.GeometryModel.Openings.Count() == 0) return;
            //假设所有开洞都在墙中线上且与墙边重合
            //形心至开口点连线与构件重叠
            //假设开口规则
            
            Vector2D nullVector = new Vector2D();

            // The optional plus service can exempt the inner rings. Example:
            // IgnoreOpeningsForHDBZupToRow = 2 keeps rings 1 and 2 whatever the openings, and only
            // ring 3 and higher are tested. Without the service the limit stays 0, so every ring
            // above 0 is tested.
            IPlusService plus = model.ServiceContainer.GetService<IPlusService>();
            int ignoreOpeningsForHDBZupToRow = 0;
            if (plus != null && plus.Enabled && plus.IgnoreOpeningsForHDBZ)
            {
                ignoreOpeningsForHDBZupToRow = plus.IgnoreOpeningsForHDBZupToRow;
            }


            //遍历布置
            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(n =>
            {
                // For each opening, two tangent points seen from the origin (the default Vector2D)
                // mark the wedge that the opening shadows.
                foreach (var opening in model.GeometryModel.Openings)
                {
                    List<IHDBZPosition> remElements = new List<IHDBZPosition>();

                    Vector2D nP1 = null;
                    Vector2D nP2 = null;
                    // A depth below 0.01 means a circular opening whose diameter is dx.
                    if (opening.dy < 0.01)
                    {
                        //圆洞
                        VectorGeo.TangentToCircle(new Vector2D(), opening.Center, opening.dx / 2, out nP1, out nP2);
                    }
                    else
                    {
                        // For the listed design codes, the rectangle tangents may be pushed
                        // further apart by Calculation_TangentToRectangleOpening. Every other code
                        // uses the plain tangents to the rectangle.
                        switch (model.GeometryModel.DesignCode)
                        {
                            case "ETA":
                            case "ETAD":
                            case "ETAA":
                            case "ETANOR":
                            case "ETASWE":
                            case "ETAFR":
                            case "ETAIT":
                            case "ETANL":
                            case "ETAPL":
                            case "ETAES":
                                Calculation_TangentToRectangleOpening(opening, ref nP1, ref nP2);
                                break;
                            default:
                                VectorGeo.TangentToRectangle(new Vector2D(), opening.Center.X - opening.dx / 2, opening.Center.Y - opening.dy / 2, opening.dx, opening.dy, out nP1, out nP2);
                                break;
                        }
                        //矩洞
                    }
                    // This return leaves the lambda for the current arrangement, so the remaining
                    // openings are not applied to that arrangement.
                    if (nP1 == null || nP2 == null)
                        return;

                    // The tangent points are swapped when needed, so every opening's wedge has the
                    // same orientation before the containment tests.
                    if (!VectorGeo.IsPointOnRightSide(nullVector, nP1, nP2))
                    {
                        var temp = nP1;
                        nP1 = nP2;
                        nP2 = temp;
                    }

                    foreach (IHDBZPosition element in n.Elements)
                    {
                        // Rings up to the exemption limit are skipped entirely.
                        if (element.RingNumber > ignoreOpeningsForHDBZupToRow)
                        {

                            // An element is removed if its insert point or any corner of its
                            // contour falls in the region spanned by the origin and the two
                            // tangent points. The break stops after the first hit.
                            if (VectorGeo.PointOnPlane2D(element.InsertPoint, nullVector, nP1, nP2))
                            { 
                                remElements.Add(element);
                                continue;
                            }
                            foreach (var vec in element.BoundsContur)
                            {
                                if (VectorGeo.PointOnPlane2D(vec, nullVector, nP1, nP2))
                                {
                                    remElements.Add(element);
                                    break;
                                }
                            }
                        }
                    }
                    // Removal happens per opening, so the next opening only tests elements that
                    // are still present.
                    remElements.ForEach(m =>
                    {
                        n.Elements.Remove(m);
                    });
                }
            });
        }

        /// <summary>
        /// 根据山墙扣柱创建开间后的墙所在的运动走廊
        /// </summary>
        /// <param name="model"></param>
        protected virtual void RemoveMotionCorridorsByBladeColumns(IArrangementModel model)
        {
            // Runs only for blade-column geometry that is either a rectangle or a wall end.
            if (model.GeometryModel == null || model.GeometryModel.IsBladeColumn != true || (!(model.GeometryModel is RectangleModel) && !(model.GeometryModel is WallendModel))) return;
            double x, x1, y, y1;
            if (model.GeometryModel is RectangleModel)
            {
                RectangleModel rect = model.GeometryModel as RectangleModel;
                x = rect.x;
                x1 = rect.x1;
                y = rect.y;
                y1 = rect.y1;
            }
            else
            {
                // Wall thickness and reduced thickness take the place of x and x1. Because y1
                // equals y, the b-strip has half-width (y − y1)/2 = 0.
                WallendModel w = model.GeometryModel as WallendModel;
                x = w.Wallthickness;
                x1 = w.ReducedWallthickness;
                y = w.LengthOfInfluence;
                y1 = y;
            }

            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(n =>
             {
                 // Every distinct corridor in the arrangement is collected only to measure the
                 // bounding box of the translate corridors.
                 IEnumerable<ICorridor> corridors = n.Elements
                     .SelectMany(element => element.MotionCorridors.CorridorList, (element, corridor) => corridor)
                     .Distinct();

                 Vector2D vMax = new Vector2D();
                 Vector2D vMin = new Vector2D();

                 // Max and Min on doubles throw InvalidOperationException when the arrangement has
                 // no translate corridor.
                 vMax.X = corridors.OfType<ITranslateCorridor>().Max(m => Math.Max(m.StartVec.X, m.EndVec.X));
                 vMax.Y = corridors.OfType<ITranslateCorridor>().Max(m => Math.Max(m.StartVec.Y, m.EndVec.Y));

                 vMin.X = corridors.OfType<ITranslateCorridor>().Min(m => Math.Min(m.StartVec.X, m.EndVec.X));
                 vMin.Y = corridors.OfType<ITranslateCorridor>().Min(m => Math.Min(m.StartVec.Y, m.EndVec.Y));

                 //vMax.X此时为走廊的最大x轴正值
                 //vMax.Y此时为走廊的最大y轴正值
                 Vector2D va0 = new Vector2D();
                 Vector2D va1 = new Vector2D();
                 Vector2D vb0 = new Vector2D();
                 Vector2D vb1 = new Vector2D();

                 //根据山墙位置及厚度确定线段起终点延伸后长度
                 double length_a = 0;
                 double length_b = 0;
                 if (model.GeometryModel.aIsBladeColumn)
                 {
                     // Two parallel cut lines sit at X = ±(x − x1)/2. They start 100 below the box
                     // and are long enough to pass 100 beyond it. Example: x = 400, x1 = 300, Y
                     // range 0..800 give lines at X = ±50 from Y = −100, each 1000 long.
                     va0.X = -(x - x1) / 2;
                     va0.Y = vMin.Y - 1e2;
                     va1.X = -va0.X;
                     va1.Y = va0.Y;
                     length_a = vMax.Y - vMin.Y + 1e2 * 2;
                 }
                 if (model.GeometryModel.bIsBladeColumn)
                 {
                     // Two horizontal cut lines sit at Y = ±(y − y1)/2. They start 100 left of the
                     // box and run along +X past its right side by 100.
                     vb0.X = vMin.X - 1e2;
                     vb0.Y = (y - y1) / 2;
                     vb1.X = vb0.X;
                     vb1.Y = -vb0.Y;
                     length_b = vMax.X - vMin.X + 1e2 * 2;
                 }

                 //去除重复走廊
                 IEnumerable<List<ICorridor>> ncorridors = n.Elements.Select(element => element.MotionCorridors.CorridorList).Distinct();

                 Vector2D directionX = new Vector2D(1, 0);
                 Vector2D directionY = new Vector2D(0, 1);

                 //遍历布置
                 foreach (List<ICorridor> corridors2 in ncorridors)
                 {
                     List<ICorridor> mdelCorridors = new List<ICorridor>();
                     // A copy is iterated because corridors2 is cleared and refilled once all of
                     // its corridors have been processed.
                     corridors2.ToList().ForEach(corridor =>
                     {
                         //得到隔墙线与走廊的的交点
                         Vector2D[] vs = new Vector2D[4];
                         if (corridor is ITranslateCorridor)
                         {
                             //如果相交，则将走廊按线段拆分
                             ITranslateCorridor trl = corridor as ITranslateCorridor;
                             // A trimmed corridor yields up to two pieces, before and after the
                             // strip. A pair containing null is dropped, and if both pairs are
                             // null the corridor disappears. The a-strip is tried first, so a
                             // corridor it trims is never also tested against the b-strip.
                             if (trl != null 
                                 && VectorGeo.LineTrimMidOrDelete(corridor.StartVec, corridor.EndVec, va0, directionY, length_a, va1, directionY, length_a, out vs))
                             {
                                 if (vs[0] != null && vs[1] != null)
                                     mdelCorridors.Add(new TranslateCorridor(vs[0], vs[1]));
                                 if (vs[2] != null && vs[3] != null)
                                     mdelCorridors.Add(new TranslateCorridor(vs[2], vs[3]));
                             }
                             else if (trl != null 
                                 && VectorGeo.LineTrimMidOrDelete(corridor.StartVec, corridor.EndVec, vb0, directionX, length_b, vb1, directionX, length_b, out vs))
                             {
                                 if (vs[0] != null && vs[1] != null)
                                     mdelCorridors.Add(new TranslateCorridor(vs[0], vs[1]));
                                 if (vs[2] != null && vs[3] != null)
                                     mdelCorridors.Add(new TranslateCorridor(vs[2], vs[3]));
                             }
                             else
                             {
                                 // Corridors that neither strip cuts are kept unchanged.
                                 mdelCorridors.Add(corridor);
                             }
                         }
                         else if (corridor is IRotateCorridor)
                         {
                             // Rotation corridors are never cut by blade columns.
                             mdelCorridors.Add
                                 (corridor);
                         }
                     });

                     //将新走廊替换旧走廊，重新赋值（直接替换不行）
                     corridors2.Clear();
                     // Refilling the same list object makes every element that references it see
                     // the trimmed corridors. Assigning a new list would only change the local
                     // variable.
                     corridors2.AddRange(mdelCorridors);
                 }
             });
        }

        /// <summary>
        /// 根据开洞创建开口后的运动走廊
        /// </summary>
        /// <param name="model"></param>
        protected virtual void RemoveMotionCorridorsByOpenings(IArrangementModel model)
        {
            // With no openings, the corridors stay as they are.
            if (model.GeometryModel == null || model.GeometryModel.Openings == null || model.GeometryModel.Openings.Count() == 0) return;
            //将与开口切分
            Vector2D nullVector = new Vector2D();
            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(n =>
            {
                IEnumerable<ICorridor> corridors = n.Elements.SelectMany(element => element.MotionCorridors.CorridorList,
                    (element, corridor) => corridor).Distinct();
                // An arrangement without corridors is skipped; if it has corridors but no
                // translate corridor, the Max and Min below throw.
                if (corridors.Count() == 0)
                    return;

                Vector2D max = new Vector2D();
                Vector2D min = new Vector2D();

                max.X = corridors.OfType<ITranslateCorridor>().Max(m => Math.Max(m.StartVec.X, m.EndVec.X));
                max.Y = corridors.OfType<ITranslateCorridor>().Max(m => Math.Max(m.StartVec.Y, m.EndVec.Y));

                min.X = corridors.OfType<ITranslateCorridor>().Min(m => Math.Min(m.StartVec.X, m.EndVec.X));
                min.Y = corridors.OfType<ITranslateCorridor>().Min(m => Math.Min(m.StartVec.Y, m.EndVec.Y));

                // Rays twice the length of the bounding-box diagonal are used as cut lines.
                // Example: a box of 300 by 400 has a diagonal of 500, so each ray is 1000 long.
                double vectorLength = Math.Sqrt(Math.Pow((max.X - min.X), 2) + Math.Pow((max.Y - min.Y), 2)) * 2;

                //遍历布置
                foreach (var opening in model.GeometryModel.Openings)
                {

                    Vector2D nP1 = null;
                    Vector2D nP2 = null;
                    if (opening.dy < 0.01)
                    {
                        //圆洞
                        VectorGeo.TangentToCircle(new Vector2D(), opening.Center, opening.dx / 2, out nP1, out nP2);
                    }
                    else
                    {
                        switch (model.GeometryModel.DesignCode)
                        {
                            case "ETA":
                            case "ETAD":
                            case "ETAA":
                            case "ETANOR":
                            case "ETASWE":
                            case "ETAFR":
                            case "ETAIT":
                            case "ETANL":
                            case "ETAPL":
                            case "ETAES":
                                Calculation_TangentToRectangleOpening(opening, ref nP1, ref nP2);
                                break;
                            default:
                                VectorGeo.TangentToRectangle(new Vector2D(), opening.Center.X - opening.dx / 2, opening.Center.Y - opening.dy / 2, opening.dx, opening.dy, out nP1, out nP2);
                                break;
                        }
                        //矩洞
                        
                    }
                    // As in the element step, missing tangents end the work on this arrangement,
                    // including any remaining openings.
                    if (nP1 == null || nP2 == null)
                        return;

                    if (!VectorGeo.IsPointOnRightSide(nullVector, nP1, nP2))
                    {
                        var temp = nP1;
                        nP1 = nP2;
                        nP2 = temp;
                    }

                    // The two rays from the origin through the tangent points bound the wedge that
                    // is cut out of the corridors.
                    Vector2D nP1Direction = nP1 - nullVector;
                    Vector2D nP2Direction = nP2 - nullVector;

                    //去除重复走廊
                    IEnumerable<List<ICorridor>> ncorridors = n.Elements.Select(element => element.MotionCorridors.CorridorList).Distinct();
                    //遍历布置
                    foreach (List<ICorridor> corridors2 in ncorridors)
                    {
                        List<ICorridor> mdelDridors = new List<ICorridor>();
                        corridors2.ToList().ForEach(corridor =>
                        {
                            //得到隔墙线与走廊的的交点
                            Vector2D[] vs = new Vector2D[4];
                            if (corridor is ITranslateCorridor)
                            {
                                //如果相交，则将走廊按线段拆分
                                ITranslateCorridor trl = corridor as ITranslateCorridor;
                                // A straight corridor that crosses the wedge is split into at most
                                // two pieces outside it; one that does not cross is kept whole.
                                if (trl != null && VectorGeo.LineTrimMidOrDelete(corridor.StartVec, corridor.EndVec, nullVector, nP1Direction, vectorLength, nullVector, nP2Direction, vectorLength, out vs))
                                {
                                    if (vs[0] != null && vs[1] != null)
                                        mdelDridors.Add(new TranslateCorridor(vs[0], vs[1]));
                                    if (vs[2] != null && vs[3] != null)
                                        mdelDridors.Add(new TranslateCorridor(vs[2], vs[3]));
                                }
                                else
                                {
                                    mdelDridors.Add(corridor);
                                }
                            }
                            else if (corridor is IRotateCorridor)
                            {
                                //如果相交，则将走廊按弧线段拆分
                                IRotateCorridor arc = corridor as IRotateCorridor;
                                Vector2D[] vs2 = new Vector2D[6];
                                // An arc can be split into up to three pieces. Each piece becomes
                                // a new rotation corridor with the original Midpoint and Radius,
                                // and its start and end angles are measured from Midpoint to the
                                // piece's endpoints.
                                if (arc != null && VectorGeo.ArcTrimMidOrDelete(arc.Midpoint, arc.StartVec, arc.EndVec, nullVector, nP1Direction, vectorLength, nullVector, nP2Direction, vectorLength, out vs2))
                                {
                                    if (vs2[0] != null && vs2[1] != null)
                                        mdelDridors.Add(new RotateCorridor(arc.Midpoint, arc.Radius, (vs2[0] - arc.Midpoint).Angle, (vs2[1] - arc.Midpoint).Angle));
                                    if (vs2[2] != null && vs2[3] != null)
                                        mdelDridors.Add(new RotateCorridor(arc.Midpoint, arc.Radius, (vs2[2] - arc.Midpoint).Angle, (vs2[3] - arc.Midpoint).Angle));
                                    if (vs2[4] != null && vs2[5] != null)
                                        mdelDridors.Add(new RotateCorridor(arc.Midpoint, arc.Radius, (vs2[4] - arc.Midpoint).Angle, (vs2[5] - arc.Midpoint).Angle));
                                }
                                else
                                {
                                    mdelDridors.Add(corridor);
                                }
                            }
                        });
                        //将新走廊替换旧走廊，重新赋值（直接替换不行）
                        corridors2.Clear();
                        // As above, the list is refilled in place so every element that shares it
                        // sees the cut corridors.
                        corridors2.AddRange(mdelDridors);
                    }
                }
            });
        }

        /// <summary>
        /// Starts from the plain tangent points and, if the opening's shadow is narrower than
        /// √(dx·dy) across the bisector, moves both points outward until that width is reached.
        /// </summary>
        private void Calculation_TangentToRectangleOpening(IOpening opening, ref Vector2D nP1, ref Vector2D nP2)
        {
            VectorGeo.TangentToRectangle(new Vector2D(), opening.Center.X - opening.dx / 2, opening.Center.Y - opening.dy / 2, opening.dx, opening.dy, out nP1, out nP2);
            if (nP1 == null || nP2 == null)
                return;

            // Copies keep the original tangent directions, because nP1 and nP2 may be overwritten
            // field by field further down.
            Vector2D v0 = new Vector2D(nP1);
            Vector2D v1 = new Vector2D(nP2);
            // dir bisects the angle between the two tangent rays, and its normal below gives the
            // direction of the width measurement.
            Vector2D dir = VectorGeo.BisectorsOfAnAngle(v0, v1);

            // The reference corner is the one second-closest to the origin, found by sorting the
            // four corners by length and taking index 1.
            Vector2D v_l = new List<Vector2D>(){
            new Vector2D(opening.Center.X - opening.dx / 2, opening.Center.Y - opening.dy / 2),
            new Vector2D(opening.Center.X + opening.dx / 2, opening.Center.Y - opening.dy / 2),
            new Vector2D(opening.Center.X - opening.dx / 2, opening.Center.Y + opening.dy / 2),
            new Vector2D(opening.Center.X + opening.dx / 2, opening.Center.Y + opening.dy / 2)
            }
            .OrderBy(v => v.Length).ToList()[1];

            Vector2D dir_n = dir.Normal;
            Vector2D v_r = v_l + dir_n;

            // o_l and o_r are where the tangent rays meet the line through that corner
            // perpendicular to the bisector; their distance is the shadow's width there.
            Vector2D o_l = VectorGeo.IntersectionLineLine(new Vector2D(), v0, v_l, v_r);
            Vector2D o_r = VectorGeo.IntersectionLineLine(new Vector2D(), v1, v_l, v_r);

            double dis_o_lr = (o_r - o_l).Length;

            double diag = Math.Sqrt(opening.dx * opening.dy);

            // Example: dx = 100 and dy = 400 give √(dx·dy) = 200. A measured width of 160 moves
            // each point 20 outward, so the width becomes 200. A width of 200 or more leaves the
            // plain tangents.
            if (dis_o_lr < diag)
            {
                double length = (diag - dis_o_lr) / 2;
                Vector2D direction = new Vector2D(dir_n);
                // The sign of the shift follows the orientation of the two tangents, so the points
                // move apart rather than together.
                if (!VectorGeo.IsPointOnRightSide(new Vector2D(), v0, v1))
                    length *= -1;
                direction *= length;

                Vector2D nP2_ = o_r + direction;
                direction.Negate();
                Vector2D nP1_ = o_l + direction;

                // The new points lie on the measurement line, not on the opening's outline, so the
                // wedge spans the widened width.
                nP1.X = nP1_.X;
                nP1.Y = nP1_.Y;
                nP2.X = nP2_.X;
                nP2.Y = nP2_.Y;
            }
        }



        #region 廊柜

        /// <summary>
        /// Unless element1 and element2 are given, the last two elements are used, which requires
        /// at least two elements. Example: a gap of 1000 with st = 300 gives count = ⌊1000.1/300⌋ =
        /// 3 and a step of 250, so elements are placed at 250, 500 and 750. The 0.1 absorbs
        /// rounding, and the spacing gap/(count+1) never exceeds st.
        /// </summary>
        protected virtual void AddIntermediateElements(Arrangement arrangement, double st, string hdbzName, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm,
           IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            if (element1 == null) element1 = arrangement.Elements[arrangement.Elements.Count - 2];
            if (element2 == null) element2 = arrangement.Elements[arrangement.Elements.Count - 1];

            //end : 在startPoint，endPoint中插入构件
            Vector2D direction = element2.InsertPoint - element1.InsertPoint;
            double totalLength = direction.Length;
            int count = (int)((totalLength + 0.1) / st);

            double stepLength = totalLength / (count + 1);
            direction.Normalize();
            direction *= stepLength;

            Vector2D insertPoint = element1.InsertPoint;

            // When the gap is shorter than st − 0.1, count is 0 and nothing is added.
            for (int i = 0; i < count; i++)
            {
                //构建一个executor
                IHDBZPosition newElement = ProductFactory.CreateHdbZPosition(hdbzName, dm);
                newElement.Rotate(angle);
                insertPoint = insertPoint + direction;
                newElement.Translate(insertPoint.X, insertPoint.Y);
                // Each new element goes just before the current last element. This keeps them in
                // order between element1 and element2 when element2 is last.
                arrangement.Elements.Insert(arrangement.Elements.Count - 1, newElement);
                // All inserted elements share the same motion-corridor object, so later in-place
                // trimming affects all of them together.
                newElement.MotionCorridors = motionCorridors;
                newElement.RingNumber = ringNumber;
                // Positions advance from the element's resulting insert point rather than from the
                // computed sum.
                insertPoint = newElement.InsertPoint;
            }
        }

        /// <summary>
        /// 轴线中点重添加
        /// </summary>
        /// <param name="arrangement"></param>
        /// <param name="st"></param>
        /// <param name="hdbzName"></param>
        /// <param name="angle"></param>
        /// <param name="motionCorridors"></param>
        /// <param name="ringNumber"></param>
        /// <param name="dm"></param>
        /// <param name="element1"></param>
        /// <param name="element2"></param>
        protected void AddIntermediateElementsMidOnAxxis(Arrangement arrangement, double st, string hdbzName, double angle, IMotionCorridors<IHDBZPosition> motionCorridors, int ringNumber, double dm,
          IHDBZPosition element1 = null, IHDBZPosition element2 = null)
        {
            // Same defaults as AddIntermediateElements, but the path is split at the point where
            // the segment crosses the axis, so one element sits exactly on that point.
            if (element1 == null) element1 = arrangement.Elements[arrangement.Elements.Count - 2];
            if (element2 == null) element2 = arrangement.Elements[arrangement.Elements.Count - 1];

            Vector2D direction = element2.InsertPoint - element1.InsertPoint;

            // A gap shorter than st − 0.1 adds nothing, even if each half would be long enough.
            int count = (int)((direction.Length + 0.1) / st);
            if (count == 0)
                return;

            // The two insert points must share X or Y within 0.1, otherwise PointAtNull gives no
            // point.
            Vector2D nullPoint = PointAtNull(element1.InsertPoint, element2.InsertPoint);
            direction = nullPoint - element1.InsertPoint;
            double totalLength = direction.Length;

            count = (int)((totalLength + 0.1) / st);
            double stepLength = totalLength / (count + 1);
            direction.Normalize();
            direction *= stepLength;

            Vector2D insertPoint = element1.InsertPoint;


            //中线从点1到直角
            for (int i = 0; i <= count; i++)
            {
                //构建一个executor
                IHDBZPosition newElement = ProductFactory.CreateHdbZPosition(hdbzName, dm);
                newElement.Rotate(angle);
                insertPoint = insertPoint + direction;
                newElement.Translate(insertPoint.X, insertPoint.Y);
                arrangement.Elements.Insert(arrangement.Elements.Count - 1, newElement);
                newElement.MotionCorridors = motionCorridors;
                newElement.RingNumber = ringNumber;
                insertPoint = newElement.InsertPoint;
            }

            //中线直角到点2
            direction = element2.InsertPoint - nullPoint;
            totalLength = direction.Length;

            count = (int)((totalLength + 0.1) / st);
            stepLength = totalLength / (count + 1);
            direction.Normalize();
            direction *= stepLength;

            for (int i = 0; i < count; i++)
            {
                //构建一个executor
                IHDBZPosition newElement = ProductFactory.CreateHdbZPosition(hdbzName, dm);
                newElement.Rotate(angle);
                insertPoint = insertPoint + direction;
                newElement.Translate(insertPoint.X, insertPoint.Y);
                arrangement.Elements.Insert(arrangement.Elements.Count - 1, newElement);
                newElement.MotionCorridors = motionCorridors;
                newElement.RingNumber = ringNumber;
                insertPoint = newElement.InsertPoint;
            }
        }

        /// <summary>
        /// Returns the point on the line through the two points where Y = 0 (vertical pair) or X =
        /// 0 (horizontal pair). It returns null when neither coordinate matches within 0.1. The
        /// point is not limited to the segment.
        /// </summary>
        protected Vector2D PointAtNull(Vector2D point1, Vector2D point2)
        {
            Vector2D vector_null = null;
            //构件维持与轴中线对齐
            if (Math.Abs(point1.X - point2.X) < 0.1)
            {
                // Example: (50, −300) and (50, 500) give a proportion of 300/800 = 0.375, so the
                // result is (50, 0). If both coordinates coincide, the divisor is near zero.
                double proportion_y = ((-point1.Y) / (point2.Y - point1.Y));
                vector_null = new Vector2D(point1.X, point1.Y + proportion_y * (point2.Y - point1.Y));
            }
            else if (Math.Abs(point1.Y - point2.Y) < 0.1)
            {
                //X与轴线平行
                double proportion_x = ((-point1.X) / (point2.X - point1.X));
                vector_null = new Vector2D(point1.X + proportion_x * (point2.X - point1.X), point1.Y);
            }
            return vector_null;
        }

        /// <summary>
        /// Builds a boundary line parallel to EdgeX and removes every element that has any contour
        /// corner not on the right of that directed line.
        /// </summary>
        protected void DeleteElementsOutside_EdgeX(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            IPerimeterModel perimeterModel = arrangementModel.GeometryModel;

            RectangleF rectangleF = perimeterModel.ColumnBounds;
            double halfColumnHeight = rectangleF.Height / 2;
            // The line sits half the column-bounds height plus |r| from the origin. Example:
            // height 400 and r = −150 put it at Y = 350 before rotation.
            Vector2D vector2D = new Vector2D(0.0, halfColumnHeight + Math.Abs(perimeterModel.EdgeX.r));
            Vector2D vector2D2 = new Vector2D(100.0, halfColumnHeight + Math.Abs(perimeterModel.EdgeX.r));
            // The second point is rotated about the first by EdgeX.Angle, which tilts the line to
            // follow the edge.
            vector2D2.RotateAt(perimeterModel.EdgeX.Angle, vector2D);
            List<IHDBZPosition> list = new List<IHDBZPosition>();
            foreach (IHDBZPosition hdbzPosition in arrangement.Elements)
            {
                bool flag2 = false;
                foreach (Vector2D vector2D3 in hdbzPosition.BoundsContur)
                {
                    if (!VectorGeo.IsPointOnRightSide(vector2D, vector2D2, vector2D3))
                    {
                        flag2 = true;
                        break;
                    }
                }
                if (flag2)
                {
                    list.Add(hdbzPosition);
                }
            }
            foreach (IHDBZPosition hdbzPosition2 in list)
            {
                arrangement.Elements.Remove(hdbzPosition2);
            }
        }

        /// <summary>
        /// Same rule for EdgeY, with a line X = −(half width + |r|) directed along +Y and rotated
        /// by EdgeY.Angle.
        /// </summary>
        protected void DeleteElementsOutside_EdgeY(IArrangementModel arrangementModel, Arrangement arrangement)
        {
            IPerimeterModel perimeterModel = arrangementModel.GeometryModel;

            RectangleF rectangleF = perimeterModel.ColumnBounds;
            double halfColumnWidth = rectangleF.Width / 2;
            Vector2D vector2D = new Vector2D(-(halfColumnWidth + Math.Abs(perimeterModel.EdgeY.r)), 0.0);
            Vector2D vector2D2 = new Vector2D(-(halfColumnWidth + Math.Abs(perimeterModel.EdgeY.r)), 100.0);
            vector2D2.RotateAt(perimeterModel.EdgeY.Angle, vector2D);
            List<IHDBZPosition> list = new List<IHDBZPosition>();
            foreach (IHDBZPosition hdbzPosition in arrangement.Elements)
            {
                bool flag2 = false;
                foreach (Vector2D vector2D3 in hdbzPosition.BoundsContur)
                {
                    if (!VectorGeo.IsPointOnRightSide(vector2D, vector2D2, vector2D3))
                    {
                        flag2 = true;
                        break;
                    }
                }
                if (flag2)
                {
                    list.Add(hdbzPosition);
                }
            }
            foreach (IHDBZPosition hdbzPosition2 in list)
            {
                arrangement.Elements.Remove(hdbzPosition2);
            }
        }

        /// <summary>
        /// 整理布置，检查运动走廊，创建走廊断点
        /// </summary>
        /// <param name="model"></param>
        private void CreateBreakPoints(IArrangementModel model)
        {
            //遍历布置
            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(arrangement =>
            {
                // Breakpoints are rebuilt from scratch, so they reflect only the corridors as they
                // stand after trimming.
                arrangement.BreakPoints.Clear();
                foreach (List<ICorridor> corridorList in arrangement.Elements.Select(element => element.MotionCorridors.CorridorList).Distinct())
                {
                    // The ring number comes from the first element that holds this exact list.
                    IHDBZPosition element = arrangement.Elements.Where(n => n.MotionCorridors.CorridorList.Equals(corridorList)).FirstOrDefault();
                    if (element != null)
                    {
                        int ringNumber = element.RingNumber;
                        //添加首端点
                        for (int i = 0; i < corridorList.Count; i++)
                        {
                            bool flag = true;
                            Vector2D startVec = corridorList[i].StartVec;
                            for (int j = 0; j < corridorList.Count; j++)
                            {
                                if (j == i)
                                    continue;

                                if (VectorGeo.Distance(startVec, corridorList[j].EndVec) < 0.001)
                                {
                                    flag = false;
                                    break;
                                }
                            }
                            if (flag)
                            {
                                // The point is copied, so later changes to the corridor do not
                                // move the breakpoint.
                                arrangement.BreakPoints.Add(new BreakPoint() { InsertPoint = new Vector2D(startVec), RingNumber = ringNumber });
                            }
                        }
                        //添加末端点
                        for (int i = 0; i < corridorList.Count; i++)
                        {
                            bool flag = true;
                            Vector2D endVec = corridorList[i].EndVec;
                            for (int j = 0; j < corridorList.Count; j++)
                            {
                                if (j == i)
                                    continue;

                                if (VectorGeo.Distance(endVec, corridorList[j].StartVec) < 0.001)
                                {
                                    flag = false;
                                    break;
                                }
                            }
                            if (flag)
                            {
                                arrangement.BreakPoints.Add(new BreakPoint() { InsertPoint = new Vector2D(endVec), RingNumber = ringNumber });
                            }
                        }

                    }
                }
            });
        }


        /// <summary>
        /// Reads x1 from the model if it is a column rectangle, otherwise from the BaseModel of an
        /// IPerimeterModel_HDBZ_ua. Any other model type leaves nothing to read from and throws.
        /// </summary>
        protected virtual double x1(IPerimeterModel model)
        {
            IColumnRectangleModel rect = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return rect.x1;
        }
        protected virtual double y1(IPerimeterModel model)
        {
            IColumnRectangleModel rect = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return rect.y1;

        }
        /// <summary>
        /// Example: dm = 600 gives 0.533·600 = 319.8; with x1 = 1000, x1/4 = 250 is smaller and is
        /// returned.
        /// </summary>
        protected virtual double DeltaXBladeColumn(IPerimeterModel model)
        {
            IColumnRectangleModel rect = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return Math.Min(BladeColumnDistanceFactor * model.dm, rect.x1 / 4);
        }
        protected virtual double DeltaYBladeColumn(IPerimeterModel model)
        {
            IColumnRectangleModel rect = model is IColumnRectangleModel ? model as IColumnRectangleModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnRectangleModel;
            return Math.Min(BladeColumnDistanceFactor * model.dm, rect.y1 / 4);
        }
        /// <summary>
        /// Result is max(half element height + 50, min(r/2, 0.75·dm)). Example: height 200, r = 400
        /// and dm = 600 give max(150, min(200, 450)) = 200. A negative r makes the first term win.
        /// </summary>
        protected double DistanceFirstElementFromEdge(IHDBZPosition element, IEdgeModel edge, double dm)
        {
            //变化元素过渡渐变修正元素与边缘距离参数
            double v1 = element.Bounds.Height / 2 + 50;
            double v2 = edge.r * 0.5;
            double v3 = 0.75 * dm;

            return Math.Max(v1, Math.Min(v2, v3));
        }
        #endregion

        /// <summary>
        /// The slab is centred on the origin with size lx by ly. A contour corner exactly on the
        /// border is kept, and one strictly outside removes the element.
        /// </summary>
        private void RemoveElementsBySingleFoundation(IArrangementModel model)
        {
            if (model.SlabType != EnumDictionary.SlabTyp.SingleFoundation)
                return;

            Vector2D minSlabContour = new Vector2D(-model.lx / 2, -model.ly / 2);
            Vector2D maxSlabContour = new Vector2D(model.lx / 2, model.ly / 2);

            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(arrangement =>
            {
                List<IHDBZPosition> remElements = new List<IHDBZPosition>();

                foreach (IHDBZPosition element in arrangement.Elements)
                {
                    foreach (var vec in element.BoundsContur)
                    {
                        if (vec.X > maxSlabContour.X || vec.X < minSlabContour.X ||
                            vec.Y > maxSlabContour.Y || vec.Y < minSlabContour.Y)
                        {
                            remElements.Add(element);
                            break;
                        }
                    }
                }

                remElements.ForEach(n => arrangement.Elements.Remove(n));
            });
        }

        private void ConstructiveElements(IArrangementModel model)
        {
            // Wall ends and internal corners keep the element types they already have.
            if (model.GeometryModel is IColumnWallendModel || model.GeometryModel is InternalCornerModel)
                return;

            // Every element is reset to main first, so the outcome does not depend on types set by
            // BuildArrangements.
            Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(arrangement =>
            {
                foreach (IHDBZPosition element in arrangement.Elements)
                    element.Element.ElementType = EElementType.MainElement;

                // Column bounds grow by 0.8·dm + 1 on each side. Example: bounds −200..200 with dm
                // = 500 give a band from −601 to 601.
                double offsetColumn = 0.8 * model.GeometryModel.dm + 1;

                Vector2D max = new Vector2D(model.GeometryModel.ColumnBounds.Right + offsetColumn,
                    model.GeometryModel.ColumnBounds.Bottom + offsetColumn);

                // RectangleF.Top is the smaller Y value, so Top minus the offset is the lower
                // limit and Bottom plus the offset the upper limit.
                Vector2D min = new Vector2D(model.GeometryModel.ColumnBounds.Left - offsetColumn,
                    model.GeometryModel.ColumnBounds.Top - offsetColumn);

                // Only rings below 3 can become constructive, and only when their insert point
                // lies outside the grown bounds; outer rings always stay main elements.
                foreach (IHDBZPosition element in arrangement.Elements.Where(n => n.RingNumber < 3))
                {
                    if (element.InsertPoint.X > max.X || element.InsertPoint.X < min.X ||
                        element.InsertPoint.Y > max.Y || element.InsertPoint.Y < min.Y)
                    {
                        element.Element.ElementType = EElementType.ConstructiveElement;
                    }
                }
            });
        }
        #endregion
    }
}
