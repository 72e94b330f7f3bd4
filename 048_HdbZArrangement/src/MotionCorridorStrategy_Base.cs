/*
 * Base for the strategies that build corridor lists for elements on the column and in outer rings.
 * It also maps the corridors of a finished arrangement through a WPF Matrix, which the edge and
 * corner strategies use to carry corridors built in a reference orientation over to the real one.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Math;
using System.Linq;
using System.Windows.Media;

namespace HdbZ.Arrangement
{
    internal abstract class MotionCorridorStrategy_Base
    {
        public MotionCorridorStrategy_Base()
        {
        }

        /// <summary>
        /// 创建位于Column上的元素的行动走廊
        /// </summary>
        /// <param name="model"></param>
        /// <param name="ringNumber">元素的Ring Number（理论上应该都是1）</param>
        /// <returns></returns>
        public abstract IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber = 1);

        /// <summary>
        /// 创建RingNumber不为1的元素的行动走廊
        /// </summary>
        /// <param name="model"></param>
        /// <param name="ringNumber">元素的Ring Number</param>
        /// <returns></returns>
        public abstract IMotionCorridors<IHDBZPosition> CreateMotionCorridors(IPerimeterModel model, int ringNumber);

        #region 变换
        public void TransformMotionCorridors(Matrix mat, Arrangement arrangement)
        {
            // Distinct drops repeated corridors objects, so one shared by a whole ring is
            // transformed once rather than once per element.
            var corridorsSelected = arrangement.Elements.Select(element => element.MotionCorridors).Distinct().ToList();
            foreach (var motionCorridors in corridorsSelected)
            {
                foreach (var corridor in motionCorridors.CorridorList)
                {
                    if (corridor is TranslateCorridor)
                    {
                        var c = corridor as TranslateCorridor;
                        Extensions.TransformVector2D(mat, c.StartVec);
                        Extensions.TransformVector2D(mat, c.EndVec);

                        c.Refresh();
                    }
                    else if (corridor is RotateCorridor)
                    {
                        var c = corridor as RotateCorridor;
                        Extensions.TransformVector2D(mat, c.StartVec);
                        Extensions.TransformVector2D(mat, c.EndVec);
                        Extensions.TransformVector2D(mat, c.Midpoint);
                        // The arc angles are recomputed from the mapped points rather than shifted
                        // by a fixed amount, because a mirror moves points to the opposite side as
                        // well as turning them.
                        c.StartAngle = (c.StartVec - c.Midpoint).Angle;
                        c.EndAngle = (c.EndVec - c.Midpoint).Angle;

                        c.SetCalAngles();
                    }
                }
            }
        }
        #endregion
    }
}
