/*
 * Builds the column corridors for a circular column as two half arcs around the origin, 0 to 180
 * and 180 to 360. Outer-ring corridors are inherited.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Math;

namespace HdbZ.Arrangement
{

    /// <summary>
    /// 列后台部品回转走廊添加类型
    /// </summary>
    internal class MotionCorridorStrategy_CircularInternal : MotionCorridorStrategy_RectangularInternal
    {
        public MotionCorridorStrategy_CircularInternal()
        {
            
        }

        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber)
        {
            var motionCorridors = new MotionCorridors();
            // The clearance grows by half a dm per ring: 0.3 dm on ring 1 and 0.8 dm on ring 2.
            // For example, width 400, dm 20 and ring 1 give radius 206.
            var d = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

            motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(0, 0), model.ColumnBounds.Width / 2 + d, 0, 180));
            motionCorridors.CorridorList.Add(new RotateCorridor(new Vector2D(0, 0), model.ColumnBounds.Width / 2 + d, 180, 360));

            return motionCorridors;
        }
    }
}
