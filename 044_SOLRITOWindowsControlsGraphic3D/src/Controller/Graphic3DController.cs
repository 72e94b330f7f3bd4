/*
 * Rebuilds the 3D scene in a Graphic3DViewModel from the geometry service's current Geometry3D.
 * The constructor subscribes to the service's PropertyChanged and builds five graphic helpers:
 * slab, column, arrangement, SolritoZ arrangement and reinforcement grid. A rebuild is requested
 * when Enable goes from false to true, when Geometry3D changes, or when the main linear or
 * point-load unit changes, and it runs only while enabled, on the View3D's dispatcher. Each
 * rebuild suspends AutoInvalidate, removes the previous pass's meshes and block, clears and
 * updates the helpers, adds the new meshes, then requests a redraw and zoom-fit before turning
 * AutoInvalidate back on.
 */
using devDept.Eyeshot.Entities;
using SOLRITO.Contracts;
using SOLRITO.Contracts.Geometry;
using SOLRITO.Windows.Controls.Graphic3D.Controls;
using SOLRITO.Windows.Controls.Graphic3D.Graphic;
using System;
using System.Collections.Generic;
using ASFrame.Extensions; 

namespace SOLRITO.Windows.Controls.Graphic3D.Controller
{
    using devDept.Eyeshot;
    using SOLRITO.Windows.Controls.Graphic3D.ViewModel;
    using SellaVia.Measurement;
    using System.ComponentModel;
    using System.Windows;

    class Graphic3DController : SellaVia.Common.IView, IMeasurementServiceListener
    {
        /// <summary>
        /// Receives every mesh and the SolritoZ block; when null, rebuilds do nothing.
        /// </summary>
        private Graphic3DViewModel _view3DDataContext;
        private IGeometryService m_geometryService;
        private IServiceProvider m_serviceProvider;

        private List<Entity> _entities = new List<Entity>();

        /// <summary>
        /// The provider must supply an IGeometryService, because its PropertyChanged is
        /// dereferenced at once. The helpers are built once against the Geometry3D present now,
        /// while later rebuilds pass the current Geometry3D to their Update methods.
        /// </summary>
        public Graphic3DController(IServiceProvider serviceProvider)
        {
            m_serviceProvider = serviceProvider;
            m_geometryService = serviceProvider.GetService<IGeometryService>();// 실직적 도면에 대한 지오매트리
            // 지오매트리 서비스로 부터 PropertyChanged 이벤트에 대한 리스너 등록
            // 지오매트리 서비스가 변경될 때 마다 PropertyChanged 이벤트 발생시킴.
            m_geometryService.PropertyChanged += geometryService_PropertyChanged;

            //팝업창에 있는 그래픽에 대한 정보
            Slab3D = new Slab3D(m_geometryService.Geometry3D);
            Column3D = new Column3D(m_geometryService.Geometry3D, serviceProvider);
            Arrangement3D = new Arrangement3D(m_geometryService.Geometry3D);
            SolritoZArrangement3D = new HdbZArrangement3D(m_geometryService.Geometry3D);
            ReinforcementGrid3D = new ReinforcementGrid3D(m_geometryService.Geometry3D);

            //그래픽적으로 담을 수 있는 View3D 에 담고 있다.
            _view3DDataContext = serviceProvider.GetService<Graphic3DViewModel>();
        }

        public ViewportLayout Layout { get; set; }

        public IEnumerable<Entity> Entities { get { return _entities; } }

        public Graphic3DViewModel View3DDataContext
        {
            get { return _view3DDataContext; }
            set { _view3DDataContext = value; }
        }

        public Slab3D Slab3D { get; protected set; }
        public Column3D Column3D { get; protected set; }
        public Arrangement3D Arrangement3D { get; protected set; }

        public HdbZArrangement3D SolritoZArrangement3D { get; protected set; }

        public ReinforcementGrid3D ReinforcementGrid3D { get; protected set; }

        private bool _Enabled;
        /// <summary>
        /// Only a false-to-true transition triggers a rebuild. Switching to false leaves the drawn
        /// entities in place and makes every later update request a no-op. The field starts false,
        /// so nothing is drawn until the controller is enabled.
        /// </summary>
        public bool Enable {
            get
            {
                return _Enabled;
            }
            set
            {
                if (_Enabled != value)
                {

                    _Enabled = value;
                    if (_Enabled)
                    {
                        UpdateEntities(m_geometryService.Geometry3D);
                    }
                }
            }
        }

        /// <summary>
        /// Resolves the View3D from the service provider on every call to reach its dispatcher.
        /// Dispatcher.Invoke is synchronous, so a background caller blocks until the rebuild
        /// finishes.
        /// </summary>
        private void UpdateEntities(IGeometry3D geometry)
        {
            if (_Enabled == false) return;

            System.Action<IGeometry3D> update = UpdateEntitiesCore;
            var dispatcher = m_serviceProvider.GetService<View3D>().Dispatcher;

            if (dispatcher.CheckAccess())
                update(geometry);
            else
                dispatcher.Invoke(update, geometry);
        }

        /// <summary>
        /// The order is remove, clear, update, add. The removal loops read each helper's meshes
        /// before Clear and Update run, so the entities taken out are exactly those added on the
        /// previous pass.
        /// </summary>
        private void UpdateEntitiesCore(IGeometry3D geometry3D)
        {
            if (_view3DDataContext == null) return;

            //화면 자동 업데이트를 막음. 따라서, 한번 아래 작업을 할 때 마다 한번만 업데이트됨
            _view3DDataContext.AutoInvalidate = false;

            //도면 그래픽들을 그래픽창에서 Remove 하는 작업.
            _view3DDataContext.Entities.Remove(Slab3D.Mesh);

            //화면 창에 보이던 바닥 판이 삭제됨
            Slab3D.Clear();

            _view3DDataContext.Entities.Remove(Column3D.Mesh);
            
            Column3D.Clear();

            // Stud rails nest three levels deep: each rail's elements contribute a sheet mesh plus
            // every part of every anchor. The add loop below walks the same shape.
            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.Rail3D rail3D in Arrangement3D.Rails)
            {
                foreach (StudRailElement3D studRailElement3D in rail3D.StudRailElements)
                {
                    _view3DDataContext.Entities.Remove(studRailElement3D.SheetMesh);
                    foreach (var anchor3D in studRailElement3D.Anchors)
                    {
                        foreach (var anchorPart in anchor3D.AnchorParts)
                        {
                            _view3DDataContext.Entities.Remove(anchorPart);

                        }
                    }
                }
            }

            //철골 돌출부 삭제
            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.UProfile3D uProfile3D in Arrangement3D.SteelShearhead.UProfiles)
            {
                _view3DDataContext.Entities.Remove(uProfile3D.ProfileMesh);
            }

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.HEBProfile3D hEBProfile3D in Arrangement3D.SteelShearhead.HEBProfiles)
            {
                _view3DDataContext.Entities.Remove(hEBProfile3D.ProfileMesh);
            }

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.CrossProfile3D crossProfile3D in Arrangement3D.SteelShearhead.CrossProfiles)
            {
                _view3DDataContext.Entities.Remove(crossProfile3D.ProfileMesh);
            }

            //철골 장착물 초기화
            Arrangement3D.Clear();

            //SolritoZ 장착물의 화면 그래픽 직접 삭제 부분
            foreach (BlockReference blockReference in SolritoZArrangement3D.References)
            {
                _view3DDataContext.Entities.Remove(blockReference);
            }


            //A.Block B는 그대로, A.BlockReferences 가 변경될 때의 경우를 핸들링할 필요는 없음
            //BlockReference을 Remove하면 내부 Block는 메모리에 유지되기 때문에,
            //매번 메모리에 새로 만들거나 로드 등을 반복하지 않는다.
            _view3DDataContext.Blocks.Remove(SolritoZArrangement3D.hdbzBlock);


            //SolritoZ 장착물 초기화임.
            SolritoZArrangement3D.Clear();


            //철근 그래픽
            foreach (ReinforcementBar3D bar in ReinforcementGrid3D.Bars)
            {
                _view3DDataContext.Entities.Remove(bar.BarMesh);
            }

            ReinforcementGrid3D.Clear();



            //App 팝업창 안에 있는 그래픽들을 업데이트함 
            Slab3D.Update(geometry3D);

            // All five helpers are refreshed from the same geometry3D before any mesh is added
            // back, so the view model never mixes meshes from two geometries.
            Column3D.Update(geometry3D);

            Arrangement3D.Update(geometry3D);

            SolritoZArrangement3D.Update(geometry3D);

            ReinforcementGrid3D.Update(geometry3D);


            //바닥 판, 기둥 다시 그래픽 창 이전 화면에 Add하는 부분
            _view3DDataContext.Entities.Add(Slab3D.Mesh);

            _view3DDataContext.Entities.Add(Column3D.Mesh);

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.Rail3D rail3D in Arrangement3D.Rails)
            {
                foreach (StudRailElement3D studRailElement3D in rail3D.StudRailElements)
                {
                    _view3DDataContext.Entities.Add(studRailElement3D.SheetMesh);
                    foreach (var anchor3D in studRailElement3D.Anchors)
                    {
                        foreach (var anchorPart in anchor3D.AnchorParts)
                        {
                            _view3DDataContext.Entities.Add(anchorPart);
                        }
                    }
                }
            }

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.UProfile3D uProfile3D in Arrangement3D.SteelShearhead.UProfiles)
            {
                _view3DDataContext.Entities.Add(uProfile3D.ProfileMesh);
            }

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.HEBProfile3D hEBProfile3D in Arrangement3D.SteelShearhead.HEBProfiles)
            {
                _view3DDataContext.Entities.Add(hEBProfile3D.ProfileMesh);
            }

            foreach (SOLRITO.Windows.Controls.Graphic3D.Graphic.CrossProfile3D crossProfile3D in Arrangement3D.SteelShearhead.CrossProfiles)
            {
                _view3DDataContext.Entities.Add(crossProfile3D.ProfileMesh);
            }

            // The block definition goes into Blocks before its references go into Entities. When
            // hdbzBlock is null, neither the block nor any reference is added.
            if (SolritoZArrangement3D.hdbzBlock != null)
            {
                _view3DDataContext.Blocks.Add(SolritoZArrangement3D.hdbzBlock);
                SolritoZArrangement3D.References.ForEach(_view3DDataContext.Entities.Add);
            }

            //철근 그래픽
            foreach (ReinforcementBar3D bar in ReinforcementGrid3D.Bars)
            {
                _view3DDataContext.Entities.Add(bar.BarMesh);
            }

            //도면 화면 다시 그림
            _view3DDataContext.RequestInvalidate();
            // Both requests come after every add, so the redraw and zoom-to-fit cover the complete
            // new model. AutoInvalidate is switched back on only afterwards.
            _view3DDataContext.RequestZoomFit();

            //다시 화면 도면 업데이트 신경을 켜라
            _view3DDataContext.AutoInvalidate = true;
        }

        #region Events
        private void OnWorkCompleted(WorkCompletedEventArgs e)
        {
        }

        private void OnWorkFailed(WorkFailedEventArgs e)
        {
            string msg;
            msg = string.Format("Asynchronous read failed. Error details:{0}{1}",
                                Environment.NewLine, e.Error);
        }

        private void OnWorkCanceled(EventArgs e)
        {
        }
        #endregion

        public void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
        }

       
        /// <summary>
        /// Only two unit properties trigger a rebuild: "MainLinearUnit" rebuilds, while a name such
        /// as "MainAreaUnit" is ignored. string.Equals compares ordinally and case-sensitively, and
        /// the rebuild still depends on Enable.
        /// </summary>
        public void OnMeasurementUnitChanged(object sender, string propertyName, MeasurementUnit unit)
        {
            if (string.Equals(propertyName, "MainLinearUnit") || 
                string.Equals(propertyName, "MainPointloadUnit"))
            {
                UpdateEntities(m_geometryService.Geometry3D);
            }
        }

        private void FocusService_LostFocus(object sender, PropertyChangedEventArgs e)
        {
            View3DDataContext.RequestInvalidate();
        }

        private void FocusService_GotFocus(object sender, PropertyChangedEventArgs e)
        {
            View3DDataContext.RequestInvalidate();
        }

        /// <summary>
        /// Rebuilds only when the changed property is Geometry3D. It reads the service's current
        /// value rather than anything in the event args.
        /// </summary>
        private void geometryService_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(IGeometryService.Geometry3D))
            {
                UpdateEntities(this.m_geometryService.Geometry3D);
            }
        }
    }
}
