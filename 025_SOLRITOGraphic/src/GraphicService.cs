/*
 * A factory hands out a GraphicService, which holds nothing until OnApplicationServiceLoadFinished
 * receives the application service and builds the 2D and 3D shear-head factories, the 2D view area
 * and its controller from it. The create methods pass result objects on to those factories and
 * return null while the factories are unset. ZoomAll and DXFExport reach through the 2D view to
 * its picture. Callers therefore need the load-finished callback to have run before anything else
 * is used.
 */
using SOLRITO.Contracts;
using SellaVia.Common;
using SellaVia.ViewGraphic;
using HDGraphic2D = SOLRITO.Graphic2D;
using HDGraphic3D = SOLRITO.Graphic3D;

namespace SOLRITO.Graphic
{
    class GraphicServiceFactory : IServiceFactory
    {
        public GraphicServiceFactory()
        {

        }

        public SellaVia.Common.IService CreateService()
        {
            return new GraphicService();
        }
    }

    class GraphicService:IGraphicService
    {
        public GraphicService()
        {

        }

        public string Name
        {
            get
            {
                return GetType().FullName;
            }
        }

        public IViewArea Graphic2D { get; private set; }

        public IHDB2DGraphicController HDB2DGraphicController { get; private set; }

        private ISteelShearHead2DFactory Factory2D { get; set; }

        private ISteelShearHead3DFactory Factory3D { get; set; }

        public void Dispose()
        {
            
        }

        /// <summary>
        /// This is the only place the factories, Graphic2D and the controller are set. As an
        /// explicit interface member, it is reachable only through a SOLRITO.Contracts.IService
        /// reference.
        /// </summary>
        void SOLRITO.Contracts.IService.OnApplicationServiceLoadFinished(SOLRITO.Contracts.IApplicationService sender)
        {
            Factory2D = new HDGraphic2D.SteelShearHead2DFactory(sender, false);
            var provider = new HDGraphic2D.GraphicProviderFactory().GetGraphicProvider(sender);
            var graphic2D = new HDGraphic2D.Graphic2D(provider);

            // The controller comes from the same Graphic2D instance that is stored below, so both
            // refer to one view.
            HDB2DGraphicController = graphic2D.HDB2DGraphicController;
            Graphic2D = graphic2D;

            Factory3D = new HDGraphic3D.SteelShearHead3DFactory(sender);
        }

        public vp_PartPicture createSteelShearHeadCut(vp_Viewport viewPort,Contracts.Calculation.ISteelShearHeadResults results)
        {
            // Factory2D is null until the load-finished callback has run, so callers get null
            // instead of a drawing.
            if (Factory2D == null) return null;

            return Factory2D.createSteelShearHeadCut(viewPort, results);
        }

        public vp_PartPicture createSteelShearHeadPlan(vp_Viewport viewPort, Contracts.Calculation.ISteelShearHeadResults results)
        {
            if (Factory2D == null) return null;
            return Factory2D.createSteelShearHeadPlan(viewPort, results);

        }
        public System.Windows.Media.Media3D.ModelVisual3D createSteelShearHead(Contracts.Calculation.ISteelShearHeadResults results)
        {
            if (Factory3D == null) return null;
            return Factory3D.createSteelShearHead(results);
        }
        /// <summary>
        /// The casts expect Graphic2D to be the concrete HDGraphic2D.Graphic2D built at load, with
        /// a Picture that is a vp_ViewBase.
        /// </summary>
        public void ZoomAll()
        {
            ((vp_ViewBase)(Graphic2D as HDGraphic2D.Graphic2D).Picture).Viewport.ZoomAll();
        }

        /// <summary>
        /// The picture of the 2D view writes itself to fileName as DXF.
        /// </summary>
        public void DXFExport(string fileName)
        {
            (Graphic2D as HDGraphic2D.Graphic2D).Picture.DXF(fileName);
        }
    }
}
