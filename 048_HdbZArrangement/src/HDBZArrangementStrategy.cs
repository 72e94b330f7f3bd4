/*
 * Two factories turn an IArrangementModel into an HDBZ arrangement. Each picks an
 * ArrangementStrategy_Base subclass and the motion corridor strategy it is constructed with, then
 * passes the same model to that strategy's CreateArrangement.
 * HDBZArrangementWithGivenArrangementStrategy picks from three given-arrangement classes by column
 * type and edge type. HDBZArrangementStrategy also switches on model.ArrangementType and picks one
 * of thirty-six style classes. Neither class has fields, and both return null instead of throwing
 * when no case matches.
 */
using SOLRITO.Perimeter.Contracs;
using HdbZ.Arrangement;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    /// <summary>
    /// 用于在已知桩位坐标的情况下形成相应位置的HDBZ桩
    /// </summary>
    class HDBZArrangementWithGivenArrangementStrategy : IHDBZArrangementStrategy
    {
        /// <summary>
        /// 工厂方法，获取相应的桩位布置
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        public IHDBZArrangement GetArrangement(IArrangementModel model)
        {
            // Here the arrangement style is ignored; only the column shape and edge position
            // choose the strategy, since the pile coordinates are already given.
            ArrangementStrategy_Base instance = null;
            // Example: a circular column with EdgeType.Corner takes the Circle branch and then the
            // Corner case, which yields ArrangementStrategy_WithGivenArrangement_Corner holding a
            // MotionCorridorStrategy_CircularCorner.
            switch (model.GeometryModel.ColumnType)
            {
                // Rectangular and circular columns differ only in the corridor strategy; the
                // strategy class depends on whether the column is internal, on an edge or at a
                // corner.
                case EColumnType.Rectangle:
                    // EdgeType is read only for Rectangle and Circle columns. The other three
                    // shapes fix the position class themselves.
                    switch (model.GeometryModel.EdgeType)
                    {
                        case EEdgeType.None:
                            // An internal rectangular column gets the plain given-arrangement
                            // class, and the rectangular internal corridor is its only
                            // shape-specific part.
                            instance = new ArrangementStrategy_WithGivenArrangement(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularInternal());
                            break;
                        case EEdgeType.Edge:
                            // Wallend below reuses this exact pairing of the _Edge class and the
                            // rectangular edge corridor.
                            instance = new ArrangementStrategy_WithGivenArrangement_Edge(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                            break;
                        case EEdgeType.Corner:
                            // InternalCorner below reuses this pairing of the _Corner class and
                            // the rectangular corner corridor.
                            instance = new ArrangementStrategy_WithGivenArrangement_Corner(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                            break;
                        // An edge type outside the three handled values leaves instance null, so
                        // the method returns null.
                        default:
                            break;
                    }
                    break;
                case EColumnType.Circle:
                    // The same three cases as for Rectangle, in the same order, with the same
                    // strategy classes; every corridor here is a circular one.
                    switch (model.GeometryModel.EdgeType)
                    {
                        case EEdgeType.None:
                            instance = new ArrangementStrategy_WithGivenArrangement(
                                motionCorridorStrategy: new MotionCorridorStrategy_CircularInternal());
                            break;
                        case EEdgeType.Edge:
                            instance = new ArrangementStrategy_WithGivenArrangement_Edge(
                                motionCorridorStrategy: new MotionCorridorStrategy_CircularEdge());
                            break;
                        case EEdgeType.Corner:
                            instance = new ArrangementStrategy_WithGivenArrangement_Corner(
                                motionCorridorStrategy: new MotionCorridorStrategy_CircularCorner());
                            break;
                        default:
                            break;
                    }
                    break;
                // Oval columns are always handled as internal; their edge type is not read.
                case EColumnType.Oval:
                    // An oval column at a slab edge or corner therefore gets the same class and
                    // MotionCorridorStrategy_OvalInternal as one in the interior.
                    instance = new ArrangementStrategy_WithGivenArrangement(
                        motionCorridorStrategy: new MotionCorridorStrategy_OvalInternal());
                    break;
                // An internal corner reuses the corner strategy together with the rectangular
                // corner corridor.
                case EColumnType.InternalCorner:
                    // This builds the same pair of objects as a rectangular column with
                    // EdgeType.Corner. HDBZArrangementStrategy below instead has
                    // ArrangementStrategy_InternalCorner classes of its own.
                    instance = new ArrangementStrategy_WithGivenArrangement_Corner(
                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                    break;
                // A wall end is placed as a rectangular edge; blade-column removal is not applied
                // here.
                case EColumnType.Wallend:
                    // The result equals that of a rectangular column with EdgeType.Edge, whatever
                    // EdgeType the wall end carries. HDBZArrangementStrategy below uses the
                    // ArrangementStrategy_Wallend classes for wall ends instead.
                    instance = new ArrangementStrategy_WithGivenArrangement_Edge(
                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                    break;
                // This is reached for a ColumnType with no case above, and instance stays null.
                default:
                    break;
            }
            // A null result means the shape, edge type or layout style had no matching strategy;
            // callers must handle it.
            if (instance == null)
                return null;

            // The chosen strategy receives the same model that selected it. This class keeps no
            // reference to the strategy or its corridor after the call.
            return instance.CreateArrangement(model);
        }
    }

    /// <summary>
    /// 桩位布置策略工厂类
    /// </summary>
    class HDBZArrangementStrategy : IHDBZArrangementStrategy
    {
        /// <summary>
        /// 根据几何形状 / 是否为边排桩 / 桩位布置方案来确定相应的桩位布置策略
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        public IHDBZArrangement GetArrangement(IArrangementModel model)
        {
            // A fresh strategy and corridor strategy are built on every call, so no state is kept
            // between arrangements.
            ArrangementStrategy_Base instance = null;
            // The choice is made in three levels: column shape, then edge position, then layout
            // style. Oval, internal corner and wall end skip the edge level.
            switch (model.GeometryModel.ColumnType)
            {
                // Each ArrangementType value maps to a class by suffix: 简约 to _Simple, 简约对角线 to
                // _SimpleWithDiagonals, 满布 to the class without a suffix, and 经济对角线 to
                // _EconomicalWithDiagonals. The same pattern holds in every branch of this method.
                case EColumnType.Rectangle:
                    // This EdgeType switch has no default, so an edge type other than None, Edge
                    // or Corner leaves instance null.
                    switch (model.GeometryModel.EdgeType)
                    {
                        case EEdgeType.None:
                            // A layout style with no case here leaves instance null, so no
                            // arrangement is produced.
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    // Example: a rectangular internal column with 简约 yields
                                    // ArrangementStrategy_RectangularInternal_Simple holding a new
                                    // MotionCorridorStrategy_RectangularInternal.
                                    instance = new ArrangementStrategy_RectangularInternal_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_RectangularInternal_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    // 满布 gives ArrangementStrategy_RectangularInternal, the only
                                    // class in this group without a style suffix.
                                    instance = new ArrangementStrategy_RectangularInternal(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    instance = new ArrangementStrategy_RectangularInternal_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularInternal());
                                    break;
                            }
                            break;
                        // For a column on one edge, the four styles pick from the RectangularEdge
                        // classes, and each one gets the rectangular edge corridor.
                        case EEdgeType.Edge:
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    instance = new ArrangementStrategy_RectangularEdge_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_RectangularEdge_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    instance = new ArrangementStrategy_RectangularEdge(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    instance = new ArrangementStrategy_RectangularEdge_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                                    break;
                            }
                            break;
                        // At a corner, the RectangularCorner classes are paired with
                        // MotionCorridorStrategy_RectangularCorner. The four InternalCorner
                        // classes further down get that same corridor.
                        case EEdgeType.Corner:
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    instance = new ArrangementStrategy_RectangularCorner_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_RectangularCorner_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    instance = new ArrangementStrategy_RectangularCorner(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    // Example: a rectangular corner column with 经济对角线 ends here
                                    // with
                                    // ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals.
                                    instance = new ArrangementStrategy_RectangularCorner_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                                    break;
                            }
                            break;
                    }
                    break;
                // This branch mirrors the rectangular one, with circular strategies and corridors
                // in each of the twelve combinations.
                case EColumnType.Circle:
                    // As for rectangles, this EdgeType switch has no default, so an unlisted edge
                    // type gives null.
                    switch (model.GeometryModel.EdgeType)
                    {
                        case EEdgeType.None:
                            // Internal circular columns get the CircularInternal classes, each
                            // with its own new MotionCorridorStrategy_CircularInternal.
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    instance = new ArrangementStrategy_CircularInternal_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_CircularInternal_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    instance = new ArrangementStrategy_CircularInternal(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularInternal());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    instance = new ArrangementStrategy_CircularInternal_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularInternal());
                                    break;
                            }
                            break;
                        case EEdgeType.Edge:
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    instance = new ArrangementStrategy_CircularEdge_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularEdge());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_CircularEdge_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularEdge());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    instance = new ArrangementStrategy_CircularEdge(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularEdge());
                                    break;
                                // Example: a circular column with EdgeType.Edge and 经济对角线 gives
                                // ArrangementStrategy_CircularEdge_EconomicalWithDiagonals with
                                // the circular edge corridor.
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    instance = new ArrangementStrategy_CircularEdge_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularEdge());
                                    break;
                            }
                            break;
                        // Circular corner columns pair the CircularCorner classes with
                        // MotionCorridorStrategy_CircularCorner, not with the rectangular corner
                        // corridor that internal corners use.
                        case EEdgeType.Corner:
                            switch (model.ArrangementType)
                            {
                                case SOLRITO.Contracts.EHdbZArrangement.简约:
                                    instance = new ArrangementStrategy_CircularCorner_Simple(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                                    instance = new ArrangementStrategy_CircularCorner_SimpleWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.满布:
                                    instance = new ArrangementStrategy_CircularCorner(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularCorner());
                                    break;
                                case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                                    instance = new ArrangementStrategy_CircularCorner_EconomicalWithDiagonals(
                                        motionCorridorStrategy: new MotionCorridorStrategy_CircularCorner());
                                    break;
                            }
                            break;
                    }
                    break;
                // Unlike the Rectangle and Circle branches, no EdgeType switch sits between
                // ColumnType and ArrangementType here. A style without a case is the only way this
                // branch leaves instance null.
                case EColumnType.Oval:
                    // Oval columns are treated as internal whatever their edge type, and only the
                    // four layout styles pick the strategy.
                    switch (model.ArrangementType)
                    {
                        case SOLRITO.Contracts.EHdbZArrangement.简约:
                            instance = new ArrangementStrategy_OvalInternal_Simple(
                                motionCorridorStrategy: new MotionCorridorStrategy_OvalInternal());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                            instance = new ArrangementStrategy_OvalInternal_SimpleWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_OvalInternal());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.满布:
                            // 满布 gives ArrangementStrategy_OvalInternal, built with the same
                            // corridor type as the other three oval cases.
                            instance = new ArrangementStrategy_OvalInternal(
                                    motionCorridorStrategy: new MotionCorridorStrategy_OvalInternal());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                            instance = new ArrangementStrategy_OvalInternal_EconomicalWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_OvalInternal());
                            break;
                    }
                    break;
                // Example: an internal corner with 简约对角线 yields
                // ArrangementStrategy_InternalCorner_SimpleWithDiagonals with a
                // MotionCorridorStrategy_RectangularCorner. The given-arrangement factory builds
                // ArrangementStrategy_WithGivenArrangement_Corner for the same column type.
                case EColumnType.InternalCorner:
                    // Internal corners use their own strategy classes but share the rectangular
                    // corner corridor.
                    switch (model.ArrangementType)
                    {
                        case SOLRITO.Contracts.EHdbZArrangement.简约:
                            instance = new ArrangementStrategy_InternalCorner_Simple(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                            instance = new ArrangementStrategy_InternalCorner_SimpleWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.满布:
                            instance = new ArrangementStrategy_InternalCorner(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                            instance = new ArrangementStrategy_InternalCorner_EconomicalWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularCorner());
                            break;
                    }
                    break;
                // EdgeType is not read for wall ends, so a wall end with EdgeType.Corner still
                // gets the edge corridor rather than the corner one.
                case EColumnType.Wallend:
                    // Wall ends are always arranged as an edge row with the rectangular edge
                    // corridor; the wall-end strategies add the reduced wall thickness and, for
                    // blade columns, removal of positions inside the wall limb.
                    switch (model.ArrangementType)
                    {
                        case SOLRITO.Contracts.EHdbZArrangement.简约:
                            instance = new ArrangementStrategy_Wallend_Simple(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.简约对角线:
                            instance = new ArrangementStrategy_Wallend_SimpleWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.满布:
                            // 满布 gives ArrangementStrategy_Wallend. The given-arrangement factory
                            // builds ArrangementStrategy_WithGivenArrangement_Edge for wall ends
                            // instead.
                            instance = new ArrangementStrategy_Wallend(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                            break;
                        case SOLRITO.Contracts.EHdbZArrangement.经济对角线:
                            instance = new ArrangementStrategy_Wallend_EconomicalWithDiagonals(
                                motionCorridorStrategy: new MotionCorridorStrategy_RectangularEdge());
                            break;
                    }
                    break;

            }
            // Any combination not listed above returns null, not an empty arrangement.
            if (instance == null)
                return null;

            // CreateArrangement runs only once a strategy has been chosen, with the model that
            // chose it, and its result is returned unchanged.
            return instance.CreateArrangement(model);
        }
    }
}
