/*
 * Builds the plan-view geometry for the current position from an IGeometryModel in three steps,
 * column, slab and rail arrangement, each picking a strategy object and storing what it returns.
 * The view controller's model, fetched from the application service, decides between the ordinary
 * column path and the HDBS support path, and the geometry model is then cast to
 * IColumnGeometryModel or ISlabSupportGeometryModel to match. Create must be called after
 * construction; until then Slab, Column and Arrangement are null.
 */
using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Project;

namespace SOLRITO.Geometry
{
    internal class PlanGeometry : IPlanGeometry
    {
        #region Fields

        private IGeometryModel m_model;

        private IApplicationService m_container;

        #endregion

        #region Constructors

        public PlanGeometry(IGeometryModel geometryModel, IApplicationService container)
        {
            // A null model leaves both fields null, and Create then does nothing, so all three
            // results stay null.
            if(geometryModel is null) { return; }
            
            m_model = geometryModel;
            m_container = container;
        }

        #endregion

        #region Properties

        public ISlabPlanGeometry Slab { get; private set; }

        public IColumnPlanGeometry Column { get; private set; }

        public IArrangementPlanGeometry Arrangement { get; private set; }

        #endregion

        #region Methods

        /// <summary>
        /// Runs column, then slab, then arrangement; each step reads the current model again
        /// through the container.
        /// </summary>
        public void Create()
        {
            if (m_model is null) { return; }

            CreateColumn();

            CreateSlab();

            CreateArrangement();
        }


        private void CreateColumn()
        {

            
            // The position comes from the view controller at call time, not from m_model, so it
            // reflects whatever the controller holds right now.
            var model = ((IViewController)m_container.GetService<IViewController>()).Model;
            var position = model as IPosition;

            if (!position.IsHDBS)
            {
                ColumnBaseStrategy strategy = null;
                var column = m_model as IColumnGeometryModel;
                // Internal, edge and corner columns choose by shape, while wall corners and wall
                // ends have their own strategy whatever the shape. Any unmatched location or shape
                // leaves strategy null, and Column becomes null through the null-conditional call.
                switch (column.EdgeType)
                {
                    case EColumnLocation.Internal:
                    case EColumnLocation.Edge:
                    case EColumnLocation.Corner:
                        switch (column.ColumnType)
                        {
                            case EColumnShape.Rectangular:
                                strategy = new ColumnRectangleStrategy(column);
                                break;
                            case EColumnShape.Circular:
                                strategy = new ColumnCircleStrategy(column);
                                break;
                            case EColumnShape.Oval:
                                strategy = new ColumnOvalStrategy(column);
                                break;
                        }
                        break;
                    case EColumnLocation.WallCorner:
                        strategy = new ColumnInternalCornerStrategy(column);
                        break;
                    case EColumnLocation.WallEnd:
                        strategy = new ColumnWallendStrategy(column);
                        break;
                }

                Column = strategy?.Create();
                return;
            }
            
            HDBSSupportBaseStrategy strategyHDBS = null;
            var hdbs = model as HDBPosition;
            var geometryModelHDBS = m_model as ISlabSupportGeometryModel;
            // Only the support type picks the HDBS strategy; if the model is not an HDBPosition or
            // the type is neither end nor intermediate support, Column ends up null.
            if(hdbs != null && hdbs.IsHDBS && hdbs.Common.SupportType == SOLRITO.Contracts.HDBS.ESupportType.EndSupport)
            {
                strategyHDBS = new EndSupportHDBSStrategy(geometryModelHDBS);
            }

            if (hdbs != null && hdbs.IsHDBS && hdbs.Common.SupportType == SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports)
            {
                strategyHDBS = new IntermediateSupportHDBSStrategy(geometryModelHDBS);
            }

            Column = strategyHDBS?.Create();
        }

        /// <summary>
        /// Chooses the slab outline from the edge type; for edge and corner columns it uses the strategy
        /// that handles oblique edges.
        /// </summary>
        private void CreateSlab()
        {
            // Like CreateColumn, this reads the current position first; on the HDBS path the slab
            // strategies also receive the application service.
            var model = ((IViewController)m_container.GetService<IViewController>()).Model;
            var position = model as IPosition;

            if (!position.IsHDBS)
            {
                SlabBaseStrategy strategy = null;
                var column = m_model as IColumnGeometryModel;
                switch (column.EdgeType)
                {
                    case EColumnLocation.Internal:
                        strategy = new SlabRectangleStrategy(column);
                        break;
                    case EColumnLocation.Edge:
                    case EColumnLocation.Corner:
                        strategy = new SlabRectangleWithObliqueEdgesStrategy(column);
                        break;
                    case EColumnLocation.WallCorner:
                        strategy = new SlabInternalCornerStrategy(column);
                        break;
                    case EColumnLocation.WallEnd:
                        strategy = new SlabWallendStrategy(column);
                        break;
                }

                Slab = strategy?.Create();
                return;
            }

            HDBSSlabBaseStrategy strategyHDBSSlab = null;
            var hdbs = model as HDBPosition;
            var geometryModelHDBSSlab = m_model as ISlabSupportGeometryModel;
            // End and intermediate supports are tested separately; a support type matching neither
            // leaves Slab null.
            if (hdbs != null && hdbs.IsHDBS && hdbs.Common.SupportType == SOLRITO.Contracts.HDBS.ESupportType.EndSupport)
            {
                strategyHDBSSlab = new SlabEndSupportHDBSStrategy(geometryModelHDBSSlab,m_container);  
            }

            if (hdbs != null && hdbs.IsHDBS && hdbs.Common.SupportType == SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports)
            {
                strategyHDBSSlab = new SlabIntermediateSupportHDBSStrategy(geometryModelHDBSSlab, m_container);
            }

            Slab = strategyHDBSSlab?.Create();
        }

        private void CreateArrangement()
        {
            var model = ((IViewController)m_container.GetService<IViewController>()).Model;
            var position = model as IPosition;

            // Without a rail list Arrangement is not reassigned, so on a repeated Create it keeps
            // the result of the earlier call, whereas Column and Slab are overwritten every time.
            if (position.RailList != null)
            {
                ArrangementPlanStrategy strategy = new ArrangementPlanStrategy();
                Arrangement = strategy?.Create(position.RailList);
            }
        }

        #endregion
    }
}
