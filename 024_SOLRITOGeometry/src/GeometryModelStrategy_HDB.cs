/*
 * Converts an HDB position into a column geometry model for the plan strategies.
 * CreateGeometryModel picks the model class and edge location from UnitCase, then fills in the
 * static height, the slab type and the single-foundation sizes in millimetres. SetOpenings and
 * SetEdges then add openings and edge data. ColumnInternalCornerStrategy mirrors its outline by
 * these edges, ColumnWallendStrategy reads EdgeY to orient its rectangle, and SlabBaseStrategy
 * builds its six-times value from dm.
 */
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using IOpening = SOLRITO.Perimeter.Contracs.IOpening;
using SOLRITO.Project;
using SellaVia.Measurement;
using System;
using System.Linq;

namespace SOLRITO.Geometry
{
    internal class GeometryModelStrategy_HDB : GeometryModelBaseStrategy
    {
        public GeometryModelStrategy_HDB()
        {

        }

        public override IGeometryModel CreateGeometryModel(IPosition position)
        {
            if (position==null)
            {
                return null;
            }
            // The position is read as an HDBPosition for the column and slab values. A null
            // position returns null before any of them is accessed.
            var hdbPos = position as HDBPosition;
            ColumnBaseModel model = null;
            var staticHeight = GetstaticHeight(position);
            // UnitCase values 1 to 4 are rectangular columns (internal, edge, edge, corner), 5 to
            // 7 are circular (internal, edge, corner), 8 is an inner corner, 9 is a wall end and
            // 10 is an oval. Only these ten values create a model.
            switch (position.Common.UnitCase)
            {
                case 1:
                    // The two column dimensions, get_a and the indexer value, both in millimetres,
                    // are passed in that order.
                    model = new ColumnRectangleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm), hdbPos.Geometry.Column[Linear.mm]);
                    model.EdgeType = EColumnLocation.Internal;
                    break;
                case 2:
                case 3:
                    model = new ColumnRectangleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm), hdbPos.Geometry.Column[Linear.mm]);
                    model.EdgeType = EColumnLocation.Edge;
                    break;
                case 4:
                    model = new ColumnRectangleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm), hdbPos.Geometry.Column[Linear.mm]);
                    model.EdgeType = EColumnLocation.Corner;
                    break;
                case 5:
                    // A circular column is described by get_a alone.
                    model = new ColumnCircleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm));
                    model.EdgeType = EColumnLocation.Internal;
                    break;
                case 6:
                    model = new ColumnCircleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm));
                    model.EdgeType = EColumnLocation.Edge;
                    break;
                case 7:
                    model = new ColumnCircleModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm));
                    model.EdgeType = EColumnLocation.Corner;
                    break;
                case 8:
                    // The inner corner passes the two dimensions in the reverse order of the other
                    // cases: the indexer value first, then get_a.
                    model = new ColumnInternalCornerModel(
                        hdbPos.Geometry.Column[Linear.mm], hdbPos.Geometry.Column.get_a(Linear.mm));
                    model.EdgeType = EColumnLocation.WallCorner;
                    break;
                case 9:
                    model = new ColumnWallendModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm), hdbPos.Geometry.Column[Linear.mm]);
                    model.EdgeType = EColumnLocation.WallEnd;
                    break;
                case 10:
                    model = new ColumnOvalModel(
                        hdbPos.Geometry.Column.get_a(Linear.mm), hdbPos.Geometry.Column[Linear.mm]);
                    model.EdgeType = EColumnLocation.Internal;
                    break;
                default:
                    break;
            }
            // Every model gets the same slab-level values whatever its UnitCase. They are set
            // after the switch, so each branch only decides the shape and the location.
            model.dm = staticHeight;
            model.SlabType = position.Geometry.Slab.SlabType;
            model.SingleFoundationLX = hdbPos.Geometry.Slab.SingleFoundationLX.Value(Linear.mm);
            model.SingleFoundationLY = hdbPos.Geometry.Slab.SingleFoundationLY.Value(Linear.mm);
            // SetEdges has its own switch that repeats the UnitCase grouping above, so a new
            // UnitCase needs an entry in both switches.
            SetOpenings(hdbPos, model);
            SetEdges(hdbPos, model);
            return model;
        }



        /// <summary>
        /// Sets edges to match UnitCase. EdgeX follows IsEdgeUp and distance e; EdgeY follows
        /// IsEdgeRight and distance c. Positive means the edge lies on that side (up or right).
        /// </summary>
        private void SetEdges(HDBPosition position, ColumnBaseModel model)
        {
            // The groups match the shape switch. Cases 1, 5 and 10 get no edge, 2 and 6 get only
            // EdgeX, 3 gets only EdgeY (with no circular equivalent), 4 and 7 get both, 8 gets
            // both without angles, and 9 gets EdgeX at distance zero.
            switch (position.Common.UnitCase)
            {
                case 1:
                case 5:
                case 10:
                    {   // 中柱无边
                        return;
                    }
                case 2:
                case 6:
                    {   // 上边柱
                        model.EdgeX = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeUp ? EMathDirection.Positive : EMathDirection.Negative,
                        };
                        // Distance e and its angle in degrees describe the X edge. In the cases
                        // below, c and its angle describe the Y edge.
                        model.EdgeX.r = position.Geometry.Column.get_e(Linear.mm);
                        model.EdgeX.Angle = position.Geometry.Column.get_e_Angle(Degree.DEG);
                        return;
                    }
                case 3:
                    {   // 左边柱
                        model.EdgeY = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeRight ? EMathDirection.Positive : EMathDirection.Negative,
                        };
                        model.EdgeY.r = position.Geometry.Column.get_c(Linear.mm);
                        model.EdgeY.Angle = position.Geometry.Column.get_c_Angle(Degree.DEG);
                        return;
                    }
                case 4:
                case 7:
                    {   // 角柱
                        model.EdgeX = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeUp ? EMathDirection.Positive : EMathDirection.Negative,
                        };
                        model.EdgeX.r = position.Geometry.Column.get_e(Linear.mm);
                        model.EdgeX.Angle = position.Geometry.Column.get_e_Angle(Degree.DEG);
                        model.EdgeY = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeRight ? EMathDirection.Positive : EMathDirection.Negative
                        };
                        model.EdgeY.r = position.Geometry.Column.get_c(Linear.mm);
                        model.EdgeY.Angle = position.Geometry.Column.get_c_Angle(Degree.DEG);
                        return;
                    }
                // Only directions and distances are assigned here; Angle is never set. These
                // directions decide how ColumnInternalCornerStrategy mirrors its L outline: for
                // example, IsEdgeRight true flips it across the Y axis.
                case 8:
                    {   // 内角柱
                        model.EdgeX = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeUp ? EMathDirection.Positive : EMathDirection.Negative,
                        };
                        model.EdgeX.r = position.Geometry.Column.get_e(Linear.mm);
                        model.EdgeY = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeRight ? EMathDirection.Positive : EMathDirection.Negative
                        };
                        model.EdgeY.r = position.Geometry.Column.get_c(Linear.mm);
                        return;
                    }
                // Only the direction comes from the position, and the distance is fixed at 0. No
                // EdgeY is created in this branch.
                case 9:
                    {   // 封墙端
                        model.EdgeX = new EdgeModel
                        {
                            Direction = position.Geometry.Column.IsEdgeUp ? EMathDirection.Positive : EMathDirection.Negative,
                        };
                        model.EdgeX.r = 0;
                        return;
                    }

            }

        }
        /// <summary>
        /// 获取静点最小高度值
        /// </summary>
        private double GetstaticHeight(IPosition position)
        {
            // Takes the larger of the slab's dm and DmY in millimetres, so 200 and 220 give 220.
            // The result becomes model.dm.
            return Math.Max((position.Geometry.Slab as ISlab).dm.Value(Linear.mm),
                (position.Geometry.Slab as ISlab).DmY.Value(Linear.mm));
        }
        /// <summary>
        /// Splits the openings into circular and rectangular models by dy. Two passes are used, so
        /// every circular model is added to model.Openings before any rectangular one. Each kind is
        /// numbered from 1 on its own: a list of rectangle, circle, rectangle gives circle 1,
        /// rectangle 1, rectangle 2.
        /// </summary>
        private void SetOpenings(HDBPosition position, ColumnBaseModel model)
        {
            if (position.Geometry.OpeningsList.Count==0)
            {
                return;
            }
            var holeIndex = 0;
            for (int i = 0; i < position.Geometry.OpeningsList.Count; i++)
            {
                var opening = position.Geometry.OpeningsList[i];
                // A dy of at most 0.0001 mm is taken as circular, with dx as the diameter and (xs,
                // ys) as the centre.
                if (opening.get_dy(Linear.mm) <= 0.0001)
                {
                    var circularOpeningModel = new OpeningModel(EOpeningShape.Circular, ++holeIndex);
                    circularOpeningModel.Center = new SellaVia.Math.Vector2D(opening.get_xs(Linear.mm), opening.get_ys(Linear.mm));
                    circularOpeningModel.dx = opening.get_dx(Linear.mm);
                    // The cast gives null for an opening that is not of the Perimeter IOpening
                    // type.
                    circularOpeningModel.Opening = opening as IOpening;
                    model.Openings.Add(circularOpeningModel);
                }
            }

            // Reset here so that rectangular indices restart at 1.
            holeIndex = 0;
            for (int i = 0; i < position.Geometry.OpeningsList.Count; i++)
            {
                var opening = position.Geometry.OpeningsList[i];
                // Any non-zero dy counts as rectangular, and both dx and dy are kept.
                if (opening.get_dy(Linear.mm) != 0)
                {
                    var rectangularOpeningModel = new OpeningModel(EOpeningShape.Rectangular, ++holeIndex);
                    rectangularOpeningModel.Center = new SellaVia.Math.Vector2D(opening.get_xs(Linear.mm), opening.get_ys(Linear.mm));
                    rectangularOpeningModel.dx = opening.get_dx(Linear.mm);
                    rectangularOpeningModel.dy = opening.get_dy(Linear.mm);
                    rectangularOpeningModel.Opening = opening as IOpening;
                    model.Openings.Add(rectangularOpeningModel);
                }
            }
        }
    }
}
