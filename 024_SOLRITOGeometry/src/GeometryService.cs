/*
 * Keeps a plan and a 3D scene description of the current position model in step with model edits,
 * calculation results and reinforcement-grid settings. Once application loading finishes, it
 * attaches itself as a view to the view controller and subscribes to calculation and
 * reinforcement-grid events. A model property change rebuilds the geometry model, then the plan,
 * then the 3D slab and column. A finished calculation rebuilds the plan and 3D shapes and then the
 * bar arrangement, while clearing the calculation rebuilds only the arrangement. Every rebuild
 * fills the single Geometry3D instance in place and raises PropertyChanged for Geometry3D so
 * listeners redraw.
 */
using System;
using System.ComponentModel;
using System.Linq;
using ASFrame.Extensions;
using SOLRITO.Contracts;
using EnumDictionary = SOLRITO.Contracts.EnumDictionary;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Contracts.Calculation;

using SOLRITO.Project;
using HdbZ.Results;
using HdbZ.Contracts;
using SellaVia.Measurement;

namespace SOLRITO.Geometry
{
    internal class GeometryService : IGeometryService, SellaVia.Common.IView
    {
        /// <summary>
        /// Built once per type from the property expressions, so each notification reuses the same
        /// args instance.
        /// </summary>
        private static readonly PropertyChangedEventArgs m_Geometry3DArgs = EventExtensions.CreatePropertyChangedArgs<GeometryService>((o => o.Geometry3D));
        private static readonly PropertyChangedEventArgs m_GeometryModelArgs = EventExtensions.CreatePropertyChangedArgs<GeometryService>((o => o.GeometryModel));


        private IApplicationService m_serviceProvider;
        private IViewController m_viewController;
        /// <summary>
        /// Starts as an empty Geometry3D; the rebuild methods cast it back to Geometry3D with as
        /// and write into the result, so they rely on it staying that concrete type.
        /// </summary>
        private IGeometry3D m_Geometry3D = new Geometry3D();

        private IGeometryModel m_GeometryModel;
        private IPlanGeometry m_Plan;

        /// <summary>
        /// Points at one of the two instances below, picked again on every CreateGeometryModel call
        /// from position.IsHDBS.
        /// </summary>
        private GeometryModelBaseStrategy m_GeometryModelStrategy;
        private GeometryModelStrategy_HDB m_GeometryModelStrategy_HDB = new GeometryModelStrategy_HDB();
        private GeometryModelStrategy_HDBS m_GeometryModelStrategy_HDBS = new GeometryModelStrategy_HDBS();

        private ICalculationService m_CalculationService;
        private IReinforcementGridService m_reinforcementGridService;

        public GeometryService()
        {
        }

        #region IService Members
        public string Name => GetType().FullName;
        #endregion

        #region IGeometryService Members
        public IGeometryModel GeometryModel
        {
            get => m_GeometryModel;
            set
            {
                // Compares references, so assigning the same instance raises no event.
                if (m_GeometryModel != value)
                {
                    m_GeometryModel = value;
                    firePropertyChangedEvent(m_GeometryModelArgs);
                }
            }
        }
        #endregion

        #region IGeometry3DService Members
        public IGeometry3D Geometry3D
        {
            get => m_Geometry3D;
            set
            {
                // Reference comparison; in-place changes made by the rebuild methods bypass this
                // setter and raise the event themselves.
                if (m_Geometry3D != value)
                {
                    m_Geometry3D = value;
                    firePropertyChangedEvent(m_Geometry3DArgs);
                }
            }
        }
        #endregion

        #region public
        /// <summary>
        /// Must run before any handler fires, since it supplies the provider, view controller and
        /// calculation service they read. The view controller may be absent, but the calculation
        /// and reinforcement-grid services are used right away to subscribe.
        /// </summary>
        public void OnApplicationServiceLoadFinished(IApplicationService sender)
        {
            m_serviceProvider = sender;
            m_viewController = m_serviceProvider.GetService<IViewController>();
            m_viewController?.Attach(this);

            m_CalculationService = m_serviceProvider.GetService<ICalculationService>();

            m_CalculationService.Cleared += CalculationService_Cleared;
            m_CalculationService.Calculated += CalculationService_Calculated;

            m_reinforcementGridService = m_serviceProvider.GetService<IReinforcementGridService>();

            m_reinforcementGridService.PropertyChanged += ReinforcementGridService_PropertyChanged;
            m_reinforcementGridService.TransparencyValueChanged += ReinforcementGridService_TransparencyValueChanged;
        }

        private void CalculationService_Cleared(object sender, EventArgs e)
        {
            // This requires the model to be an HDBPosition. HDB-Z element positions take the HDBZ
            // arrangement path; without a model the arrangement layer is cleared.
            if (((HDBPosition)(m_viewController?.Model as IPosition))?.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBZ) == true)
            {
                Create3DArrangementHDBZ();
            }
            else
            {
                Create3DArrangement();
            }
        }
        /// <summary>
        /// CreatePlan must come before Create3D, which copies contours from m_Plan. The geometry
        /// model is not rebuilt here, so the one from the last ModelPropertyChanged is used.
        /// </summary>
        private void CalculationService_Calculated(object sender, EventArgs e)
        {
            CreatePlan();
            Create3D();

            if (((HDBPosition)(m_viewController?.Model as IPosition))?.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBZ) == true)
            {
                Create3DArrangementHDBZ();
            }
            else
            {
                Create3DArrangement();
            }

        }

        /// <summary>
        /// The alpha argument is not read; the grid is rebuilt from the service's own state.
        /// </summary>
        private void ReinforcementGridService_TransparencyValueChanged(object sender, int alpha)
        {
            Create3DReinforcementGrid();
        }

        private void ReinforcementGridService_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            Create3DReinforcementGrid();
        }

        protected void firePropertyChangedEvent(PropertyChangedEventArgs args)
        {
            PropertyChanged?.Invoke(this, args);
        }
        #endregion

        #region IView

        /// <summary>
        /// The property name is not used as a filter: any change rebuilds all three steps in this
        /// order, each reading the previous step's result.
        /// </summary>
        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            String propertyName = e.PropertyName;

            CreateGeometryModel();
            CreatePlan();
            Create3D();
        }

        public void Dispose()
        {
        }
        #endregion IView

        #region private

        private void CreateGeometryModel()
        {
            var position = m_viewController?.Model as IPosition;

            // IsHDBS picks the strategy; its result, possibly null, is published through the
            // GeometryModel setter.
            if (position.IsHDBS)
            {
                m_GeometryModelStrategy = m_GeometryModelStrategy_HDBS;
            }
            else
            {
                m_GeometryModelStrategy = m_GeometryModelStrategy_HDB;
            }

            GeometryModel = m_GeometryModelStrategy?.CreateGeometryModel(position);
            
        }

        private void CreatePlan()
        {
            // Stored only after Create so Create3D can read the finished slab, opening and column
            // contours.
            var strategy = new PlanGeometry(GeometryModel, m_serviceProvider);
            strategy.Create();
            this.m_Plan = strategy;
        }

        private void Create3D()
        {
            var position = m_viewController?.Model as IPosition;
            // Leaves the scene unchanged and raises no event when there is no position or geometry
            // model.
            if (position == null || GeometryModel == null) return;

            Geometry3D strategy = this.m_Geometry3D as Geometry3D;
          
            strategy.SlabContour = m_Plan?.Slab?.Contour;
            // Slab height in millimetres comes from GeometryS.Slab.H for HDBS positions and from
            // Geometry.Slab.h otherwise.
            strategy.SlabHeight = position.IsHDBS ? 
                (position as HDBPosition).GeometryS.Slab.H.Value(Linear.mm) :
                (position.Geometry.Slab as ISlab).h.Value(Linear.mm);
                
            strategy.OpeningContours = m_Plan?.Slab?.Openings?.Select(n => n.Contour).ToList();
            strategy.ColumnContour = m_Plan?.Column?.Contour;
            // Fixed column height, not taken from the model.
            strategy.ColumnHeight = 500d;
            // A plain geometry rebuild shows no bars until one of the arrangement methods runs
            // again.
            strategy.Arrangement = null;

            firePropertyChangedEvent(m_Geometry3DArgs);

        }

        private void Create3DArrangementHDBZ() 
        {
            Geometry3D strategy = this.m_Geometry3D as Geometry3D;
            if (m_CalculationService != null)
            {
                var position = m_viewController?.Model as IPosition;
                IHDBZArrangement arrangement = null;

                // ETADResults supply the arrangement through their static results, ETAResults
                // directly; any other result type leaves it null, which clears the layer below.
                if ((position as HDBPosition).Results is ETADResults)
                {
                    arrangement = ((position as HDBPosition).Results as ETADResults).StaticResults.Arrangement;
                }
                else if ((position as HDBPosition).Results is ETAResults)
                {
                    arrangement = ((position as HDBPosition).Results as ETAResults).Arrangement;
                }
   

                if (position == null || GeometryModel == null || arrangement == null)
                {
                    strategy.Arrangement = null;
                }
                else
                {
                    HdbZArrangement3DStrategy strategy_hdbz = new HdbZArrangement3DStrategy();
                    // First element's bar diameter in millimetres, or 0 when the arrangement has
                    // no elements.
                    var d = arrangement.Elements.Count>0? arrangement.Elements[0].Element.Bar.Diameter.Value(Linear.mm): 0;
                    // Height passed on is slab h minus two bar diameters minus Co, all in
                    // millimetres; for example h 250, d 10 and Co 30 give 250 - 20 - 30 = 200.
                    strategy.Arrangement = strategy_hdbz.Create(arrangement, (position.Geometry.Slab as ISlab).h.Value(Linear.mm)- 2 * d - position.Geometry.Slab.Co.Value(Linear.mm));
                }
            }
            else
            {
                strategy.Arrangement = null;
            }
            firePropertyChangedEvent(m_Geometry3DArgs);
        }
        private void Create3DArrangement()
        {
            Geometry3D strategy = this.m_Geometry3D as Geometry3D;
            if (m_CalculationService != null)
            {
                var position = m_viewController?.Model as IPosition;

                if (position == null || GeometryModel == null)
                {
                    strategy.Arrangement = null;
                }
                else
                {
                    IArrangementService service = m_serviceProvider.GetService<IArrangementService>();
                    ISteelShearHeadService service1 = m_serviceProvider.GetService<ISteelShearHeadService>();
                    // Proceeds when either service is registered; the stud rail list is then read
                    // from the arrangement service.
                    if (service != null || service1 != null)
                    {

                        Arrangement3DStrategy arrangement3DStrategy = new Arrangement3DStrategy();

                        var sshResults = (position as HDBPosition)?.Results as ISteelShearHeadResults;
                        var steelShearHead = sshResults?.SteelShearHead;

                        var sshUProfileDict = new SteelShearHeadUProfileDictionary();
                        SteelShearHeadUProfileModel sshUProfile = null;
                        // Profile tables are keyed by shear head height truncated to whole
                        // millimetres; a height with no entry leaves the profile null.
                        if (steelShearHead != null && sshUProfileDict.ContainsKey((int)steelShearHead.h.Value(Linear.mm)))
                        {
                            sshUProfile = sshUProfileDict[(int)steelShearHead.h.Value(Linear.mm)];
                        }

                        var sshResultsHSP = sshResults?.SteelShearHead as ISSHProperties_HSP;

                        var hebDictionary = new SteelShearHeadHEBProfileDictionary();
                        SteelShearHeadHEBProfileModel sshHEBProfile = null;
                        // The HEB table is consulted only for HSP shear heads whose profile type
                        // is HEB.
                        if (sshResultsHSP!= null 
                            && sshResultsHSP.ProfilType == EnumDictionary.ESteelShearHeadProfileType.HEB 
                            && steelShearHead != null && hebDictionary.ContainsKey((int)steelShearHead.h.Value(Linear.mm)))
                        {
                            sshHEBProfile = hebDictionary[(int)steelShearHead.h.Value(Linear.mm)];
                        }
                        // A found HEB profile takes precedence; otherwise the U profile is passed,
                        // which may be null.
                        var profile = sshHEBProfile == null? (ISteelShearHeadProfileModel)sshUProfile : sshHEBProfile;
                        strategy.Arrangement = arrangement3DStrategy.Create(service.StudRailList, steelShearHead, profile, position);
                    }
                }
            }
            else
            {
                strategy.Arrangement = null;
            }
            firePropertyChangedEvent(m_Geometry3DArgs);
        }
        private void Create3DReinforcementGrid()
        {
            Geometry3D strategy = this.m_Geometry3D as Geometry3D;
            if (m_CalculationService != null)
            {
         
                // Without a position or geometry model the bar arrangement is cleared, while the
                // grid keeps its last value.
                if (!(m_viewController?.Model is IPosition) || GeometryModel == null)
                {
                    strategy.Arrangement = null;
                }
                else if (m_reinforcementGridService != null && m_reinforcementGridService.Reinforcement3DVisble)
                {
                    ReinforcementGrid3DStrategy reinforcementGrid3DStrategy = new ReinforcementGrid3DStrategy();
                    
                    strategy.ReinforcementGrid = reinforcementGrid3DStrategy.Create(m_reinforcementGridService);
                }
                else
                {
                    strategy.ReinforcementGrid = null;
                }
            }
            // Raised on every call, including when no calculation service is present and nothing
            // changed.
            firePropertyChangedEvent(m_Geometry3DArgs);
        }
        #endregion private

        #region IView Members

        /// <summary>
        /// Keeps subscribers out of any binary serialization of this service.
        /// </summary>
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
    }
}
