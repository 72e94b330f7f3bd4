/*
 * Builds the outline that runs ls outside a rectangle centered on the origin, for a corner where
 * both EdgeX and EdgeY are set. CreatePerimeter maps the pair of directions to one of four
 * corners, but only the top-left builder computes geometry. Top-right and bottom-left negate both
 * tilt angles on the caller's model, build top-left, restore the angles and mirror the result
 * across an axis; bottom-right turns it 180 degrees instead. When either tilt exceeds 0.1 in
 * magnitude, the slanted builder is used; it works from two edge lines and the perpendicular feet
 * of the rectangle's corners on them.
 */
using SOLRITO.Perimeter.Contracs;
using System;
using System.Windows.Media;
using SellaVia.Math;

namespace SOLRITO.Perimeter.Calculation
{
    /// <summary>
    /// 矩形外边界线-基本策略实现类 - 角型
    /// </summary>
    internal class PerimeterStrategy_RectangularCorner : PerimeterStrategy_Base
    {
        /// <summary>
        /// 创建PerimeterStrategy_RectangularCorner的新实例
        /// </summary>
        public PerimeterStrategy_RectangularCorner()
        {

        }

        /// <summary>
        /// 根据模型生成外边界线实体
        /// </summary>
        /// <param name="model">矩形“外边界线”对象模型</param>
        /// <param name="ls">外扩长度</param>
        /// <returns>外边界线实体</returns>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            // Another model type, or an edge type other than Corner, yields null. So does a
            // missing edge or any direction pair not matched below.
            var rmodel = model as RectangleModel;
            if (rmodel == null || rmodel.EdgeType != EEdgeType.Corner)
            {
                return default(IPerimeter);
            }
           
            // The pair of edge directions picks the corner: X positive with Y negative is the
            // base top-left case, and the other three pairs are drawn by mirroring it.
            if (rmodel.EdgeX != null && rmodel.EdgeY != null && rmodel.EdgeX.Direction == EMathDirection.Positive && rmodel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerTopLeft(rmodel, ls);
            }
            if (rmodel.EdgeX != null && rmodel.EdgeY != null && rmodel.EdgeX.Direction == EMathDirection.Positive && rmodel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerTopRight(rmodel, ls);
            }

            if (rmodel.EdgeY != null && rmodel.EdgeX != null && rmodel.EdgeX.Direction == EMathDirection.Negative && rmodel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_CornerBottomLeft(rmodel, ls);
            }

            if (rmodel.EdgeY != null && rmodel.EdgeX != null &&rmodel.EdgeX.Direction == EMathDirection.Negative && rmodel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_CornerBottomRight(rmodel, ls);
            }
            return default(IPerimeter);
        }

        /// <summary>
        /// 创建左上角时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_CornerTopLeft(RectangleModel model, double ls)
        {
            // Either tilt above 0.1 in magnitude takes the slanted path; smaller tilts are drawn
            // level.
            if (Math.Abs(model.EdgeX.Angle) > 0.1 || Math.Abs(model.EdgeY.Angle) > 0.1)
            {
                return CreatePerimeter_SlantingCornerTopLeft(model, ls);
            }

            var plh = new Perimeter();
            double hw = model.x / 2;
            double hh = model.y / 2;

            // 外边界线
            LineSection ls1;
            {
                // Level case, with hw and hh half of model.x and model.y. For x = 40, y = 20, ls =
                // 2, EdgeY.r = 3 and EdgeX.r = 5, the horizontal line is y = -12 from x = -23 to
                // 20. The arc around (20, -10) ends at (20, -12) and (22, -10), and the vertical
                // line is x = 22 from -10 to 15.
                double y = -hh - ls;
                ls1 = new LineSection(-hw - model.EdgeY.r, y, hw, y);
                plh.Sections.Add(ls1);
            }

            {
                // With ls at or below 0.0001, the two lines already meet at (hw, -hh), so the
                // zero-radius arc is left out.
                if (ls > 0.0001)
                {
                    ArcSection arc1 = new ArcSection(hw, -hh, ls, -90, 0);
                    plh.Sections.Add(arc1);
                }
            }

            {
                double x = hw + ls;
                ls1 = new LineSection(x, -hh, x, hh + model.EdgeX.r);
                plh.Sections.Add(ls1);
            }

            return plh;
        }

        /// <summary>
        /// 创建左上角有倾斜时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_SlantingCornerTopLeft(RectangleModel model, double ls)
        {
            var plh = new Perimeter();
            double hw = model.x / 2;
            double hh = model.y / 2;

            // The y edge line is vertical through (-hw - |EdgeY.r|, 0), turned about that point by
            // EdgeY.Angle. The x edge line is horizontal through (0, hh + |EdgeX.r|), turned by
            // EdgeX.Angle. The 100-unit points only fix direction.
            var y_edge = new Vector2D(-hw - Math.Abs(model.EdgeY.r), 0);
            var y_edge_p = new Vector2D(-hw - Math.Abs(model.EdgeY.r), 100);
            y_edge_p.RotateAt(model.EdgeY.Angle, y_edge);
            var y_direction_v = new UnitVector2D(y_edge_p - y_edge);
            var x_edge = new Vector2D(0, hh + Math.Abs(model.EdgeX.r));
            var x_edge_p = new Vector2D(100, hh + Math.Abs(model.EdgeX.r));
            x_edge_p.RotateAt(model.EdgeX.Angle, x_edge);
            var x_direction_v = new UnitVector2D(x_edge_p - x_edge);

            // Index 0 is the center, and indices 1 to 4 are the corners in the order listed.
            // Indices 1, 2 and 3 are used below as fixed names for those corners.
            var refV = new Vector2D[5]
            {
                new Vector2D(),
                new Vector2D(- hw, - hh),
                new Vector2D(hw, -hh),
                new Vector2D(hw, hh),
                new Vector2D(-hw, hh),
                 
            };
            var plumbV_y = new Vector2D[5];
            for (int i = 0; i < 5; i++)
            {
                plumbV_y[i] = VectorGeo.GetPlumbPointOnLine(y_edge, y_edge_p, refV[i]);
            }

            // Corner 1 is chosen only when its foot lies more than 0.001 farther from the center's
            // foot than corner 2's; ties go to corner 2. yline runs from the chosen corner to its
            // foot, perpendicular to the edge line.
            int iy_i = (plumbV_y[1] - plumbV_y[0]).Length > (plumbV_y[2] - plumbV_y[0]).Length + 0.001 ? 1 : 2;
            var yV_p = plumbV_y[iy_i];
            var yP = refV[iy_i];
            var yline = plumbV_y[iy_i] - yP;


            var plumbV_x = new Vector2D[5];
            for (int i = 0; i < 5; i++)
            {
                plumbV_x[i] = VectorGeo.GetPlumbPointOnLine(x_edge, x_edge_p, refV[i]);
            }

            // The same choice between corners 2 and 3 is made on the x edge line, with ties going
            // to corner 3.
            int ix_i = (plumbV_x[2] - plumbV_x[0]).Length > (plumbV_x[3] - plumbV_x[0]).Length + 0.001 ? 2 : 3;
            var xV_p = plumbV_x[ix_i];
            var xP = refV[ix_i];
            var xline = plumbV_x[ix_i] - xP;

            // p1 lies on the y edge line, ls back along its direction from the corner's foot. p2 =
            // p1 - yline works out to the corner minus ls along that direction, so segment p1-p2
            // crosses from the edge line to a point ls from the corner.
            var p1 = yV_p - (Vector2D)y_direction_v * ls;
            var p2 = p1 - yline;
            LineSection line0 = null;
            ArcSection arc = null;  
            if (iy_i == 1)
            {
                // 交集点在左侧竖线AB上
                // 左侧竖线加长
                line0 = new LineSection(p1.X, p1.Y, p2.X, p2.Y);
                plh.Sections.Add(line0);

                // 左上角弧线
                arc = new ArcSection(yP.X, yP.Y, ls, (p2 - yP).Angle, 270);
                plh.Sections.Add(arc);

                // 上面外边界线
                {
                    var y = -hh - ls;
                    line0 = new LineSection(-hw, y, hw, y);
                    plh.Sections.Add(line0);
                }
            }
            else
            {
                // 交集点在上侧横线AB上，且在A点左侧
                if (VectorGeo.IsPointOnRightSide(y_edge, y_edge_p, yP))
                {
                    // 左侧竖线加长
                    line0 = new LineSection(p1.X, p1.Y, p2.X, p2.Y);
                    if ((p2 - p1).Length > 0.001)
                    {
                        plh.Sections.Add(line0);
                    }
                }
                else
                {
                    // 交集点在上侧横线AB上，且在A点右侧
                    p1 = xV_p + (Vector2D)x_direction_v*ls;
                    p2 = p1 - xline;
                    var line1 = new LineSection(p1.X, p1.Y, p2.X, p2.Y);
                    var plumbV = VectorGeo.GetPointOfIntersectionOfTwoLines(line1.StartVector, 
                        line1.EndVector - line1.StartVector,
                        y_edge, y_edge_p - y_edge);
                    if (line1.length > (plumbV - line1.StartVector).Length)
                    {
                        line1.EndVector.X = plumbV.X;
                        line1.EndVector.Y = plumbV.Y; 
                        plh.Sections.Add(line1);
                        return plh;
                    }
                    Vector2D arcV1 = null, arcV2 = null;
                    // A hit counts only if it lies ls from the corner within 0.0001, which also
                    // rejects a missing hit whose length was set to -1, and if it lies right of
                    // corner 1 to corner 2. When both hits qualify, the second wins. Without a hit
                    // nothing is added, and this path returns without any x-side part.
                    VectorGeo.IntersectionLineCircle(yP, ls, y_edge, y_edge_p - y_edge, ref arcV1, ref arcV2);
                    var length1 = arcV1 != null? (arcV1 - yP).Length : -1;
                    var length2 = arcV2 != null ? (arcV2 - yP).Length : -1;
                    Vector2D arcV = null;
                    if (Math.Abs(length1 - ls) < 0.0001)
                    {
                        if (VectorGeo.IsPointOnRightSide(refV[1], refV[2], arcV1))
                        {
                            arcV = arcV1;
                        }
                    }
                    if (Math.Abs(length2 - ls) < 0.0001)
                    {
                        if (VectorGeo.IsPointOnRightSide(refV[1], refV[2], arcV2))
                        {
                            arcV = arcV2;
                        }
                    }
                    if (arcV != null)
                    {
                        arc = new ArcSection(hw, -hh, ls, (arcV - yP).Angle, (p2 - yP).Angle);
                        plh.Sections.Add(arc);
                        plh.Sections.Add(line1);
                    }

                    

                    return plh;
                }
                    
            }

            // line0_ keeps the y-side line so the closing arc can start from its end. p2 ends ls
            // along the x edge direction from corner ix_i.
            LineSection line0_ = line0;
            var v = xV_p + (Vector2D)x_direction_v * ls;
            p2 = v - xline;
            if (ix_i == 3)
            {
                // 交集点在右侧竖线CD上
                // 右侧竖线加长
                line0 = new LineSection(v.X, v.Y, p2.X, p2.Y);
                plh.Sections.Add(line0);

                // 右上角弧线
                arc = new ArcSection(xP.X, xP.Y, ls,0, (p2 - xP).Angle);
                plh.Sections.Add(arc);

                // 右侧外边界线
                {
                    var x = hw + ls;
                    line0 = new LineSection(x, hh, x, -hh);
                    plh.Sections.Add(line0);
                }
            }
            else
            {
                // 交集点在上侧横线CD上，且在C点右侧
                if (VectorGeo.IsPointOnRightSide(x_edge, x_edge_p, xP))
                {
                    // 左侧竖线加长
                    line0 = new LineSection(v.X, v.Y, p2.X, p2.Y);
                    if ((p2 - v).Length > 0.001)
                    {
                        plh.Sections.Add(line0);
                    }
                }
                else
                {
                    // 交集点在上侧横线CD上，且在A点左侧
                    Vector2D arcV1 = null, arcV2 = null;
                    // The hit on the x edge line is chosen by the same rules as on the y side. The
                    // arc then runs around corner 2 from the end of line0, the y-side line, to
                    // that hit.
                    VectorGeo.IntersectionLineCircle(xP, ls, x_edge, x_edge_p - x_edge, ref arcV1, ref arcV2);
                    var length1 = arcV1 != null ? (arcV1 - xP).Length : -1;
                    var length2 = arcV2 != null ? (arcV2 - xP).Length : -1;
                    Vector2D arcV = null;
                    if (Math.Abs(length1 - ls) < 0.0001)
                    {
                        if (VectorGeo.IsPointOnRightSide(refV[1], refV[2], arcV1))
                        {
                            arcV = arcV1;
                        }
                    }
                    if (Math.Abs(length2 - ls) < 0.0001)
                    {
                        if (VectorGeo.IsPointOnRightSide(refV[1], refV[2], arcV2))
                        {
                            arcV = arcV2;
                        }
                    }
                    if (arcV != null)
                    {
                        arc = new ArcSection(xP.X, xP.Y, ls, (line0.EndVector - xP).Angle, (arcV - xP).Angle);
                    }
                    

                    // arc is only used when arcV was found above.
                    if (arcV != null && VectorGeo.IsPointOnRightSide(x_edge, x_edge_p, arc.StartVector))
                    {
                        plh.Sections.Add(arc);
                    }
                    else
                    {
                        // 先画横线，修正竖线长度
                        var plumbV = VectorGeo.GetPointOfIntersectionOfTwoLines(x_edge, x_edge_p - x_edge, 
                            line0.StartVector,
                            line0.EndVector - line0.StartVector);
                        line0.EndVector.X = plumbV.X;
                        line0.EndVector.Y = plumbV.Y;
                    }
                    return plh;
                }
            }



            // 右侧弧线的结束端  
            if (line0_ != null)
            {
                // The closing arc around corner 2 joins the y-side line's end to the x-side line's
                // end. When corners 1 and 3 were chosen, these are (hw, -hh - ls) and (hw + ls,
                // -hh), the same -90 to 0 arc as the level case.
                arc = new ArcSection(hw, -hh, ls, (line0_.EndVector - refV[2]).Angle, (line0.EndVector - refV[2]).Angle);
                plh.Sections.Add(arc);
            }
            return plh;
        }

        /// <summary>
        /// 创建右上角时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_CornerTopRight(RectangleModel model, double ls)
        {
            // Mirroring reverses the sense of rotation, so both tilts are negated before building
            // and restored right after; once mirrored, the edges carry the model's real tilt. The
            // 0.1 threshold uses absolute values, so the level-or-slanted choice does not change.
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;
            var plh = CreatePerimeter_CornerTopLeft(model, ls);
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;
            // Maps (x, y) to (-x, y).
            Matrix m_y = new Matrix(-1, 0, 0, 1, 0, 0); // 沿Y轴翻转
            foreach (var section in plh.Sections)
            {
                if (section is ILineSection)
                {
                    var line = section as ILineSection;
                    m_y.TransformVector2D(line.DirectionVector);
                    m_y.TransformVector2D(line.StartVector);
                    m_y.TransformVector2D(line.EndVector);
                }
                else if (section is IArcSection)
                {
                    var arc = section as IArcSection;
                    m_y.TransformVector2D(arc.CenterVector);
                    m_y.TransformVector2D(arc.StartVector);
                    m_y.TransformVector2D(arc.EndVector);

                    // 如果圆弧顺序是逆时针，转换成顺时针
                    var tempX = arc.StartVector.X;
                    var tempY = arc.StartVector.Y;
                    arc.StartVector.X = arc.EndVector.X;
                    arc.StartVector.Y = arc.EndVector.Y;
                    arc.EndVector.X = tempX;
                    arc.EndVector.Y = tempY;
                }
            }

            
            return plh;
        }

        /// <summary>
        /// 创建左下角时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_CornerBottomLeft(RectangleModel model, double ls)
        {
            // Same angle negation as top-right, followed by a mirror across the X axis, (x, y) to
            // (x, -y).
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;
            var plh = CreatePerimeter_CornerTopLeft(model, ls);
            model.EdgeX.Angle *= -1;
            model.EdgeY.Angle *= -1;
            Matrix m_y = new Matrix(1, 0, 0, -1, 0, 0); // 沿X轴翻转
            foreach (var section in plh.Sections)
            {
                if (section is ILineSection)
                {
                    var line = section as ILineSection;
                    m_y.TransformVector2D(line.DirectionVector);
                    m_y.TransformVector2D(line.StartVector);
                    m_y.TransformVector2D(line.EndVector);
                }
                else if (section is IArcSection)
                {
                    var arc = section as IArcSection;
                    m_y.TransformVector2D(arc.CenterVector);
                    m_y.TransformVector2D(arc.StartVector);
                    m_y.TransformVector2D(arc.EndVector);

                    // 如果圆弧顺序是逆时针，转换成顺时针
                    var tempX = arc.StartVector.X;
                    var tempY = arc.StartVector.Y;
                    arc.StartVector.X = arc.EndVector.X;
                    arc.StartVector.Y = arc.EndVector.Y;
                    arc.EndVector.X = tempX;
                    arc.EndVector.Y = tempY;
                }
            }
            return plh;
        }

        /// <summary>
        /// 创建右下角时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_CornerBottomRight(RectangleModel model, double ls)
        {
            // No angle negation or swap is needed, because a 180-degree turn, (x, y) to (-x, -y),
            // keeps both the tilt sense and the arc sweep.
            var plh = CreatePerimeter_CornerTopLeft(model, ls);
            Matrix m_y = new Matrix(-1, 0, 0, -1, 0, 0); // 沿原点翻转
            foreach (var section in plh.Sections)
            {
                if (section is ILineSection)
                {
                    var line = section as ILineSection;
                    m_y.TransformVector2D(line.DirectionVector);
                    m_y.TransformVector2D(line.StartVector);
                    m_y.TransformVector2D(line.EndVector);
                }
                else if (section is IArcSection)
                {
                    var arc = section as IArcSection;
                    m_y.TransformVector2D(arc.CenterVector);
                    m_y.TransformVector2D(arc.StartVector);
                    m_y.TransformVector2D(arc.EndVector);
                }
            }
            return plh;
        }
    }
}
