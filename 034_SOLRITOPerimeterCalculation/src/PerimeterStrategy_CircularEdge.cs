/*
 * Builds the outline that runs ls outside a circular part with one straight edge, given by either
 * EdgeX or EdgeY of a CircleModel. CreatePerimeter picks one of four cases from which edge object
 * is set and its direction. Only the top case computes geometry. The bottom, left and right cases
 * reuse it, then pass every section's vectors through a matrix about the origin. The left and
 * right cases briefly move EdgeY into EdgeX on the caller's model so the top builder can read it,
 * then put it back.
 */
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using System;
using System.Windows.Media;

namespace SOLRITO.Perimeter.Calculation
{
    /// <summary>
    /// 圆形外边界线-基本策略实现类 - 边型
    /// </summary>
    internal class PerimeterStrategy_CircularEdge : PerimeterStrategy_Base
    {
        /// <summary>
        /// 创建PerimeterStrategy_CircularEdge的新实例
        /// </summary>
        public PerimeterStrategy_CircularEdge()
        {

        }

        /// <summary>
        /// 根据模型生成“外边界线”实体
        /// </summary>
        /// <param name="model">圆形“外边界线”实体</param>
        /// <param name="ls">外扩长度</param>
        /// <returns>“外边界线”实体</returns>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            // A model of another type, or one whose edge type is not Edge, yields the default
            // value, which is null for this interface.
            var cmodel = model as CircleModel;
            if (cmodel == null || cmodel.EdgeType != EEdgeType.Edge)
            {
                return default(IPerimeter);
            }

            // Exactly one of EdgeX and EdgeY must be set. EdgeX alone picks top or bottom by its
            // direction; EdgeY alone picks left for Negative and right for Positive. Both set,
            // both null, or any other direction falls through to the null return.
            if (cmodel.EdgeX != null && cmodel.EdgeY == null && cmodel.EdgeX.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_EdgeTop(cmodel, ls);
            }
            if (cmodel.EdgeX != null && cmodel.EdgeY == null && cmodel.EdgeX.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_EdgeBottom(cmodel, ls);
            }
            if (cmodel.EdgeY != null && cmodel.EdgeX == null && cmodel.EdgeY.Direction == EMathDirection.Negative)
            {
                return CreatePerimeter_EdgeLeft(cmodel, ls);
            }

            if (cmodel.EdgeY != null && cmodel.EdgeX == null && cmodel.EdgeY.Direction == EMathDirection.Positive)
            {
                return CreatePerimeter_EdgeRight(cmodel, ls);
            }
            return default(IPerimeter);
        }

        /// <summary>
        /// 创建上边时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_EdgeTop(CircleModel model, double ls)
        {
            // Tilts of 0.1 or less in magnitude are drawn as if level.
            if (Math.Abs(model.EdgeX.Angle) > 0.1)
            {
                return CreatePerimeter_SlantingEdgeTop(model, ls);
            }
            var plh = new Perimeter();
            double r = model.Radius;

            // 外边界线
            {
                // Level case: two vertical lines at x = ±(r + ls) rise from y = 0 to r + EdgeX.r,
                // and an arc of radius r + ls around the origin joins their feet. For r = 10, ls =
                // 2 and EdgeX.r = 3, the lines are x = -12 and x = 12 from y = 0 to 13, and the
                // arc ends at (-12, 0) and (12, 0).
                double x1 = -(r + ls);

                LineSection ls1 = new LineSection(x1, 0, x1, r + model.EdgeX.r);
                plh.Sections.Add(ls1);

                ArcSection arc = new ArcSection(0, 0, r + ls, 180, 0);
                plh.Sections.Add(arc);

                x1 = r + ls;
                ls1 = new LineSection(x1, 0, x1, r +model.EdgeX.r);
                plh.Sections.Add(ls1);

            }
            return plh;
        }

        /// <summary>
        /// 创建上边且有倾斜时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_SlantingEdgeTop(CircleModel model, double ls)
        {
            var plh = new Perimeter();
            double r = model.Radius;

            // 外边界线 
            var center = new Vector2D();
            // The edge line passes through (0, r + |EdgeX.r|) and is turned about that point by
            // EdgeX.Angle; the point at x = 100 only fixes its direction.
            var p = new Vector2D(0, r + Math.Abs(model.EdgeX.r));
            var p1 = new Vector2D(100, r + Math.Abs(model.EdgeX.r));
            p1.RotateAt(model.EdgeX.Angle, p);
           
            var u_v = new UnitVector2D(p1 - p);
            // pP is the foot of the perpendicular from the center to the edge line, and vP works
            // out to -pP. Adding vP to a point on the edge line therefore moves it onto the
            // parallel line through the center.
            var pP = VectorGeo.GetPlumbPointOnLine(p, p1, center);
            var vP = new Vector2D(pP);
            vP.Normalize();
            vP.Negate();
            vP *= pP.Length;

            // Each side line starts on the edge line r + ls from pP and ends at ∓u_v·(r + ls), a
            // point on the circle of radius r + ls. With angle 0, pP = (0, h), and ls1 runs from
            // (-(r + ls), h) to (-(r + ls), 0), as in the level case.
            var pl = pP - (Vector2D)u_v * (ls + r);
            var pl1 = pl + vP;
            LineSection ls1 = new LineSection(pl.X, pl.Y, pl1.X, pl1.Y);
            plh.Sections.Add(ls1);

            pl = pP + (Vector2D)u_v * (ls + r);
            pl1 = pl + vP;
            LineSection ls2 = new LineSection(pl.X, pl.Y, pl1.X, pl1.Y);
            plh.Sections.Add(ls2);

            // The arc is taken between the angles of the two line ends, so its endpoints meet
            // them. Sections are stored line, line, arc here, not in path order.
            ArcSection arc = new ArcSection(0, 0, r + ls, ls1.EndVector.Angle, ls2.EndVector.Angle);
            plh.Sections.Add(arc);

            return plh;
        }

        /// <summary>
        /// 创建下边时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_EdgeBottom(CircleModel model, double ls)
        {
            // Turning 180 degrees maps (x, y) to (-x, -y). A rotation keeps each arc's sweep
            // direction, so start and end are not swapped.
            var plh = CreatePerimeter_EdgeTop(model, ls);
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

        /// <summary>
        /// 创建左边时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_EdgeLeft(CircleModel model, double ls)
        {
            // The top builder reads only EdgeX, so EdgeY is moved there for the call and both
            // fields are restored afterwards.
            var angle = model.EdgeY;
            model.EdgeX = angle;
            model.EdgeY = null;
            var plh = CreatePerimeter_EdgeTop(model, ls);
            model.EdgeX = null;
            model.EdgeY = angle;

            // Rotate(90) maps (x, y) to (-y, x), so what was above the circle lands on the
            // negative x side; for example, (0, 13) becomes (-13, 0).
            Matrix m_y = Matrix.Identity;
            m_y.Rotate(90); // 旋转90度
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

        /// <summary>
        /// 创建右边时的外边界线
        /// </summary>
        /// <param name="model">模型</param>
        /// <param name="ls">距离</param>
        /// <returns>外边界线</returns>
        private IPerimeter CreatePerimeter_EdgeRight(CircleModel model, double ls)
        {
            var angle = model.EdgeY;
            model.EdgeX = angle;
            model.EdgeY = null;
            var plh = CreatePerimeter_EdgeTop(model, ls);
            model.EdgeX = null;
            model.EdgeY = angle;

            Matrix m_y = Matrix.Identity;
            m_y.Rotate(90); // 旋转90度
            // Combined with the 180-degree turn, the mapping becomes (x, y) to (y, -x), so (0, 13)
            // becomes (13, 0), on the positive x side.
            m_y = new Matrix(-1, 0, 0, -1, 0, 0) * m_y; // 沿原点翻转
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
