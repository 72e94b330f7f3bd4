/*
 * Builds and owns the 2D view of an Allplan model: one vp_Viewport3D, one vp_Picture drawn in it,
 * and eight AGraphic2D layers (slab, columns, FEM elements, openings, walls, agent point, line
 * loads, point loads) added to that picture. The ServiceContainer and Model setters forward the
 * new reference to every layer. Each layer builds its shapes once its Viewport, ServiceContainer
 * and Model are all present, after which the view is re-centred on the slab and zoomed to fit. The
 * viewport works in millimetres and calls back into this class through delegates to convert values
 * and name the unit chosen in MeasurementUnitControler.
 */
using SOLRITO.AllPlan.Contracts;
using SellaVia.ViewGraphic;
using System;
using System.ComponentModel;

namespace SOLRITO.AllPlan.UI
{
    /// <summary>
    /// The graphics handler / 2D view model.
    /// The wrapper class of the 2D measurement graphic and the 2D allplan model graphic.
    /// </summary>
    internal class AllPlanGraphic
    {
        /// <summary>
        /// Single viewport for the whole view; the constructor wires its converter and unit-symbol
        /// delegates back to this instance and hands it to the picture.
        /// </summary>
        private vp_Viewport3D m_viewPort = new vp_Viewport3D();

        /// <summary>
        /// Holds the display unit; it is replaced only through the property, so the PropertyChanged
        /// subscription moves with it.
        /// </summary>
        private MeasurementUnitControler m_measurementUnitControler;

        private vp_Picture m_picture;
        private SOLRITO.Contracts.IApplicationService m_serviceContainer;
        private SOLRITO.AllPlan.Contracts.IAllPlanModel m_model;

        private Slab2D m_slab;
        private Column2D m_column;
        private FEMElements m_femElements = null;
        private LineLoads m_lineLoads = null;
        private PointLoads m_pointLoads = null;
        private AgentPoint2D m_agentPoint = null;
        private Openings2D m_openings;
        private Walls m_walls = null;

        public AllPlanGraphic() : base()
        {
            // Logical test unit
            MeasurementUnitControler = new MeasurementUnitControler();
            // The controller is assigned first so its change handler is already subscribed when
            // the unit is set here. Millimetres match the e_MM measures below and the millimetre
            // source unit used in ConvertValue.
            MeasurementUnitControler.LinearUnit = SellaVia.Measurement.Linear.mm;

            m_viewPort.PrinterMeasure = vp_Viewport.eLongMeasure.e_MM;
            m_viewPort.SecondaryLMeasure = vp_Viewport.eLongMeasure.e_MM;

            // The viewport calls back through these delegates whenever it converts or labels a
            // length, so both read LinearUnit at call time rather than a value fixed now.
            m_viewPort.MeasurementConverter = new vp_Viewport.MeasurementConvertDelegate(ConvertValue);
            m_viewPort.UnitSymbol = new vp_Viewport.UnitSymbolDelegate(getUnitSymbol);

            // The picture must exist before any layer is assigned, because every layer setter
            // calls Picture.Add and would throw a NullReferenceException on a null picture.
            Picture = new vp_Picture(m_viewPort);

            // create 2D graphics
            Slab = new Slab2D();

            // Like the slab above, each layer is created while ServiceContainer and Model are
            // still null, so its tryinit does nothing yet; the layers fill in later, when both
            // references are set on this class.
            Column = new Column2D();

            FEMElements = new FEMElements();

            Openings = new Openings2D();

            Walls = new Walls();

            AgentPoint = new AgentPoint2D();

            LineLoads = new LineLoads();

            PointLoads = new PointLoads();

            #region createMainControl
            // Created last, so the form receives the picture with all layers already added.
            MainControl = createMainControl();
            #endregion
        }

        /// <summary> The accessor on the user interface to handle the graphics.
        /// </summary>
        public frmAllPlanViewEdit MainControl
        {
            get;
            set;
        }

        /// <summary> Provides the topmost 2D graphics element (picture).
        /// </summary>
        public vp_Picture Picture
        {
            get
            {
                return m_picture;
            }
            private set
            {
                // Assigning the same instance is ignored; the setter is private, so only the
                // constructor replaces the picture.
                if (value != Picture)
                {
                    m_picture = value;
                }
            }
        }

        /// <summary> Provides the measurement unit controler which contains the displayed measurement unit.
        /// </summary>
        public MeasurementUnitControler MeasurementUnitControler
        {
            get
            {
                return m_measurementUnitControler;
            }
            set
            {
                // The same instance is ignored, so the handler is never subscribed twice. The old
                // controller is detached first, so it can no longer overwrite the viewport's unit
                // label.
                if (value != MeasurementUnitControler)
                {
                    if (MeasurementUnitControler != null)
                    {
                        MeasurementUnitControler.PropertyChanged -= OnMeasurementUnitControlerChanged;
                    }

                    m_measurementUnitControler = value;

                    if (MeasurementUnitControler != null)
                    {
                        MeasurementUnitControler.PropertyChanged += OnMeasurementUnitControlerChanged;
                    }
                }
            }
        }
        /// <summary> Provides the linear measurement unit.
        /// </summary>
        protected SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Linear> LinearUnit
        {
            get
            {
                // Null when no controller is set; getUnitSymbol checks for this and falls back to
                // an empty string.
                if (MeasurementUnitControler != null)
                {
                    return MeasurementUnitControler.LinearUnit;
                }
                return null;
            }
        }

        /// <summary> Provides the connection to external functionality of the environment, f.e. the Allplan application.
        /// </summary>
        public SOLRITO.Contracts.IApplicationService ServiceContainer
        {
            get
            {
                return m_serviceContainer;
            }
            set
            {
                // Unchanged references are ignored, so reassigning the same service neither
                // rebuilds the layers nor resets the view.
                if (value != ServiceContainer)
                {
                    m_serviceContainer = value;
                    setServiceContainer(value);
                }
            }
        }
        /// <summary> The model out of allplan
        /// </summary>
        public SOLRITO.AllPlan.Contracts.IAllPlanModel Model
        {
            get
            {
                return m_model;
            }
            set
            {
                // A new model makes every layer rebuild its shapes through tryinit and re-centres
                // the view; setting the same instance does neither.
                if (value != Model)
                {
                    m_model = value;
                    setModel(value);
                }
            }
        }

        /// <summary> The 2D Graphic for the slab.
        /// </summary>
        protected Slab2D Slab
        {
            get
            {
                return m_slab;
            }
            set
            {
                // The old layer leaves the picture before the new one is added, so at most one
                // slab is drawn. The new layer then gets the current references. Because each
                // AGraphic2D setter calls tryinit, the layer builds its shapes at once only if
                // both references are already non-null and it has a viewport.
                if (value != Slab)
                {
                    if (Slab != null)
                    {
                        Picture.Remove(Slab);
                    }

                    m_slab = value;
                    if (Slab != null)
                    {
                        Picture.Add(Slab);

                        Slab.ServiceContainer = ServiceContainer;
                        Slab.Model = Model;
                    }
                }
            }
        }
        protected Column2D Column
        {
            get
            {
                return m_column;
            }
            set
            {
                // Same pattern as Slab: swap the layer in the picture, then hand over
                // ServiceContainer and Model so it can build itself.
                if (value != Column)
                {
                    if (Column != null)
                    {
                        Picture.Remove(Column);
                    }


                    m_column = value;
                    if (Column != null)
                    {
                        Picture.Add(Column);
                        Column.ServiceContainer = ServiceContainer;
                        Column.Model = Model;
                    }
                }
            }
        }
        protected FEMElements FEMElements
        {
            get
            {
                return m_femElements;
            }
            set
            {
                if (value != FEMElements)
                {
                    if (FEMElements != null)
                    {
                        Picture.Remove(FEMElements);
                    }

                    m_femElements = value;
                    if (FEMElements != null)
                    {
                        Picture.Add(FEMElements);
                        FEMElements.ServiceContainer = ServiceContainer;
                        FEMElements.Model = Model;
                    }
                }
            }
        }
        protected LineLoads LineLoads
        {
            get
            {
                return m_lineLoads;
            }
            set
            {
                if (value != LineLoads)
                {
                    if (LineLoads != null)
                    {
                        Picture.Remove(LineLoads);
                    }

                    m_lineLoads = value;
                    if (LineLoads != null)
                    {
                        Picture.Add(LineLoads);
                        LineLoads.ServiceContainer = ServiceContainer;
                        LineLoads.Model = Model;
                    }
                }
            }
        }
        protected PointLoads PointLoads
        {
            get
            {
                return m_pointLoads;
            }
            set
            {
                if (value != PointLoads)
                {
                    if (PointLoads != null)
                    {
                        Picture.Remove(PointLoads);
                    }

                    m_pointLoads = value;
                    if (PointLoads != null)
                    {
                        Picture.Add(PointLoads);
                        PointLoads.ServiceContainer = ServiceContainer;
                        PointLoads.Model = Model;
                    }
                }
            }
        }

        protected AgentPoint2D AgentPoint
        {
            get
            {
                return m_agentPoint;
            }
            set
            {
                if (value != AgentPoint)
                {
                    if (AgentPoint != null)
                    {
                        Picture.Remove(AgentPoint);
                    }

                    m_agentPoint = value;
                    if (AgentPoint != null)
                    {
                        Picture.Add(AgentPoint);
                        AgentPoint.ServiceContainer = ServiceContainer;
                        AgentPoint.Model = Model;
                    }
                }
            }
        }
        protected Openings2D Openings
        {
            get
            {
                return m_openings;
            }
            set
            {
                if (value != Openings)
                {
                    if (Openings != null)
                    {
                        Picture.Remove(Openings);
                    }

                    m_openings = value;
                    if (Openings != null)
                    {
                        Picture.Add(Openings);
                        Openings.ServiceContainer = ServiceContainer;
                        Openings.Model = Model;
                    }
                }
            }
        }
        protected Walls Walls
        {
            get
            {
                return m_walls;
            }
            set
            {
                if (value != Walls)
                {
                    if (Walls != null)
                    {
                        Picture.Remove(Walls);
                    }

                    m_walls = value;
                    if (Walls != null)
                    {
                        Picture.Add(Walls);
                        Walls.ServiceContainer = ServiceContainer;
                        Walls.Model = Model;
                    }
                }
            }
        }

        private void OnMeasurementUnitControlerChanged(object sender, PropertyChangedEventArgs e)
        {
            // Keeps the viewport's secondary unit label in step with the controller; any property
            // change, not only LinearUnit, rewrites it.
            m_viewPort.SecondaryLMeasure_Str = LinearUnit.Symbol;
        }
        private double ConvertValue(double value)
        {
            // Converts from millimetres, the unit of the viewport's measures, into LinearUnit;
            // with cm selected, 1500 would become 150.
            return SellaVia.Measurement.MeasurementBase<SellaVia.Measurement.Linear, SellaVia.Measurement.MeasurementUnit<SellaVia.Measurement.Linear>>.Convert(value, SellaVia.Measurement.Linear.mm, LinearUnit);
        }
        private string getUnitSymbol()
        {
            if (LinearUnit != null)
            {
                return LinearUnit.Symbol;
            }
            // Empty symbol when no controller is set, so the viewport still receives a string.
            return string.Empty;
        }
        private frmAllPlanViewEdit createMainControl()
        {
            // The form receives this handler and the picture built in the constructor.
            return new frmAllPlanViewEdit(this)
            {
                // link child to parent
                Picture = Picture,
            };
        }
        /// <summary>
        /// Hands the service to each existing layer. Each assignment runs that layer's tryinit, so
        /// layers that already have a model and a viewport rebuild here; afterwards the view is
        /// re-centred as in setModel.
        /// </summary>
        private void setServiceContainer(SOLRITO.Contracts.IApplicationService serviceContainer)
        {
            // chain servicecontainer
            if (Slab != null)
            {
                Slab.ServiceContainer = serviceContainer;
            }

            if (Column != null)
            {
                Column.ServiceContainer = serviceContainer;
            }

            if (FEMElements != null)
            {
                FEMElements.ServiceContainer = serviceContainer;
            }

            if (LineLoads != null)
            {
                LineLoads.ServiceContainer = serviceContainer;
            }

            if (PointLoads != null)
            {
                PointLoads.ServiceContainer = serviceContainer;
            }

            if (AgentPoint != null)
            {
                AgentPoint.ServiceContainer = serviceContainer;
            }

            if (Openings != null)
            {
                Openings.ServiceContainer = serviceContainer;
            }

            if (Walls != null)
            {
                Walls.ServiceContainer = serviceContainer;
            }
            double tempval = 0;
            // tempval2 is twice the larger viewport extent: with Max minus Min of 4000 by 3000 it
            // is 8000. It is the third argument to prstc_pt, and every other argument refers to
            // the single variable tempval, which starts at zero.
            double tempval2 = 2 * Math.Max(m_viewPort.Max.X - m_viewPort.Min.X, m_viewPort.Max.Y - m_viewPort.Min.Y);
            // The rotation centre is the middle of the slab's bounds: X 0, Y 0, width 10000 and
            // height 6000 give (5000, 3000). This relies on Slab being set, as the constructor
            // does.
            m_viewPort.Rot3D.Center = new vp_Point((Slab.Bounds.X + (Slab.Bounds.Width / 2f)), (Slab.Bounds.Y + (Slab.Bounds.Height / 2f)));
            m_viewPort.Projection.prstc_pt(ref tempval, ref tempval, ref tempval2, ref tempval, ref tempval, ref tempval);
            // Fits the whole picture into the view after the layers have rebuilt.
            m_viewPort.ZoomAll();
        }
        /// <summary>
        /// Mirrors setServiceContainer for the model: each non-null layer receives it and rebuilds
        /// through tryinit, then the view is re-centred on the slab and zoomed to fit.
        /// </summary>
        private void setModel(IAllPlanModel model)
        {
            // set referencems to the model
            if (Slab != null)
            {
                Slab.Model = model;
            }

            if (Column != null)
            {
                Column.Model = model;

            }

            if (FEMElements != null)
            {
                FEMElements.Model = model;
            }

            if (LineLoads != null)
            {
                LineLoads.Model = model;
            }

            if (PointLoads != null)
            {
                PointLoads.Model = model;
            }

            if (AgentPoint != null)
            {
                AgentPoint.Model = model;
            }

            if (Openings != null)
            {
                Openings.Model = model;
            }

            if (Walls != null)
            {
                Walls.Model = model;
            }
            double tempval = 0;
            double tempval2 = 2 * Math.Max(m_viewPort.Max.X - m_viewPort.Min.X, m_viewPort.Max.Y - m_viewPort.Min.Y);
            // The slab's bounds are read after its tryinit has run SetBounds, so the centre
            // follows the newly loaded model.
            m_viewPort.Rot3D.Center = new vp_Point((Slab.Bounds.X + (Slab.Bounds.Width / 2f)), (Slab.Bounds.Y + (Slab.Bounds.Height / 2f)));
            m_viewPort.Projection.prstc_pt(ref tempval, ref tempval, ref tempval2, ref tempval, ref tempval, ref tempval);
            m_viewPort.ZoomAll();
        }
    }
}
