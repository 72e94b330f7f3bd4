/*
 * Wall-end variant of the rectangular-edge economical strategy. Its x1 measure is the reduced wall
 * thickness, and for blade-column wall ends it removes positions inside a band around x = 0.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using HdbZ.Contracts;
using HdbZ.Project;
using System.Collections.Generic;
using System.Linq;
using SellaVia.Math;

namespace HdbZ.Arrangement
{
    internal class ArrangementStrategy_Wallend_EconomicalWithDiagonals : ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals
    {
        public ArrangementStrategy_Wallend_EconomicalWithDiagonals(MotionCorridorStrategy_Base motionCorridorStrategy)
            : base(motionCorridorStrategy)
        {
        }

        protected override double x1(IPerimeterModel model)
        {
            // The wall-end model is taken either directly from the geometry or from the BaseModel
            // of the IPerimeterModel_HDBZ_ua wrapper.
            return (model is IColumnWallendModel ? model as IColumnWallendModel : (model as IPerimeterModel_HDBZ_ua).BaseModel as IColumnWallendModel).ReducedWallthickness;
        }

        /// <summary>
        /// Returns without changes unless the geometry is a WallendModel with IsBladeColumn set.
        /// </summary>
        protected override void RemoveElementsByBladeColumns(IArrangementModel model)
        {
            WallendModel wallendModel = model.GeometryModel as WallendModel;
            if (wallendModel == null)
            {
                return;
            }
            if (!wallendModel.IsBladeColumn)
            {
                return;
            }
            Vector2D lowerBound = new Vector2D();
            Vector2D upperBound = new Vector2D();
            if (wallendModel.aIsBladeColumn)
            {
                // The band is half the wall-thickness reduction, narrowed by 1 on each side.
                // Example: Wallthickness 30 and ReducedWallthickness 20 give (−4, 4). The bounds
                // are set only when aIsBladeColumn is true, and only X is tested.
                lowerBound.X = -(wallendModel.Wallthickness - wallendModel.ReducedWallthickness) / 2.0 + 1.0;
                lowerBound.Y = 0.0;
                upperBound.X = -lowerBound.X;
                upperBound.Y = -lowerBound.Y;
            }
            base.Arrangements.OfType<IHDBZArrangement>().ToList().ForEach(delegate (IHDBZArrangement n)
            {
                // Matches are collected first and removed afterwards, so n.Elements is never
                // changed while the foreach enumerates it. The bounds are strict, so an element
                // exactly on a bound stays.
                List<IHDBZPosition> list = new List<IHDBZPosition>();
                foreach (IHDBZPosition element in n.Elements)
                {
                    if ((element as ISimpleHDBZPosition).InsertPoint.X > lowerBound.X && (element as ISimpleHDBZPosition).InsertPoint.X < upperBound.X)
                    {
                        list.Add(element);
                    }
                }
                list.ForEach(delegate (IHDBZPosition m)
                {
                    n.Elements.Remove(m);
                });
            });
        }
    }
}
