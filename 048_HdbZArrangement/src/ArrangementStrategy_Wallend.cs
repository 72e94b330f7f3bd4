/*
 * Lays out an edge row of piles bounded by a shear wall by reusing the rectangular edge strategy
 * with two overrides. The edge offset x1 comes from the wall's reduced thickness, and for blade
 * columns, piles inside the wall span are removed from each IHDBZArrangement.
 */
using System.Collections.Generic;
using System.Linq;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using SellaVia.Measurement;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    /// <summary>
    /// 以剪力墙为边界形成的边排的桩位布置策略
    /// </summary>
    internal class ArrangementStrategy_Wallend : ArrangementStrategy_RectangularEdge
    {
        public ArrangementStrategy_Wallend(MotionCorridorStrategy_Base motionCorridorStrategy) :
            base(motionCorridorStrategy)
        { }

        protected override double x1(IPerimeterModel model)
        {

            // Accepts either a wall-end model directly or an IPerimeterModel_HDBZ_ua whose
            // BaseModel is one.
            var geoModel = (model is IColumnWallendModel ? model as IColumnWallendModel : ((model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnWallendModel));
            return geoModel.ReducedWallthickness;
        }


        /// <summary>
        /// 针对“一字型墙肢”的情况
        /// 将位于墙肢范围内的桩位剔除
        /// </summary>
        protected override void RemoveElementsByBladeColumns(IArrangementModel model)
        {
            var geoModel = (model.GeometryModel as WallendModel);
            // Nothing is removed unless the geometry is a WallendModel flagged as a blade column.
            if (geoModel == null || (geoModel.IsBladeColumn == false))
                return;

            Vector2D P0 = new Vector2D();
            Vector2D P1 = new Vector2D();
            if (geoModel.aIsBladeColumn)
            {
                // The cut window is centred on the origin. For example, Wallthickness 300 and
                // ReducedWallthickness 200 give P0.X = -(100)/2 + 1 = -49 and P1.X = 49.
                P0.X = -(geoModel.Wallthickness - geoModel.ReducedWallthickness) / 2 + 1;
                P0.Y = 0;
                P1.X = -P0.X;
                P1.Y = -P0.Y;
            }
            Arrangements.OfType<IHDBZArrangement>().ToList()
                .ForEach(n =>
                {
                    List<IHDBZPosition> elements2Remove = new List<IHDBZPosition>();
                    foreach (var element in n.Elements)
                    {
                        // Only X is tested, and both bounds are strict, so a pile at exactly ±49
                        // stays.
                        if (element.InsertPoint.X > P0.X
                            && element.InsertPoint.X < P1.X)
                        {
                            elements2Remove.Add(element);
                        }
                    }
                    // Removal runs after the scan so that Elements is not modified while it is
                    // being enumerated.
                    elements2Remove.ForEach(m => { n.Elements.Remove(m);  });
                });



        }

    }
}
