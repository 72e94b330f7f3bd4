/*
 * Builds a full circular outline for any CircleModel, whatever its edge settings: two half arcs
 * around the origin with radius half of d plus ls.
 */
using SOLRITO.Perimeter.Contracs;

namespace SOLRITO.Perimeter.Calculation
{
    /// <summary>
    /// “外边界线”-圆形-基本策略实现类-内边型
    /// </summary>
    internal class PerimeterStrategy_CircularInternal : PerimeterStrategy_Base
    {
        /// <summary>
        /// 创建PerimeterStrategy_CircularInternal的新实例
        /// </summary>
        public PerimeterStrategy_CircularInternal()
        {

        }

        /// <summary>
        /// 根据模型生成“外边界线”实体
        /// </summary>
        /// <param name="model">“外边界线”对象模型</param>
        /// <param name="ls">外扩长度</param>
        /// <returns>“外边界线”实体</returns>
        public override IPerimeter CreatePerimeter(IPerimeterModel model, double ls)
        {
            // Any other model type yields null.
            var cmodel = model as CircleModel;
            if (cmodel == null)
            {
                return default(IPerimeter);
            }
            
            var plh = new Perimeter();
            // 外边界线
            var r = cmodel.d / 2;
            // 圆弧
            var arc = new ArcSection(0, 0, r + ls, 0, 180);
            // For d = 20 and ls = 2, both arcs have radius 12 and meet at (12, 0) and (-12, 0),
            // together closing the circle.
            plh.Sections.Add(arc);
            // 圆弧
            arc = new ArcSection(0, 0, r + ls, 180, 0);
            plh.Sections.Add(arc);

            return plh;

        }
    }
}
