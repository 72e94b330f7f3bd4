using SOLRITO.AllPlan.Contracts;
using SellaVia.Measurement;
using SellaVia.ViewGraphic;
using System.Drawing;

namespace SOLRITO.AllPlan.UI
{
    /// <summary>
    /// The graphic base for the 2D measurement graphics of the measuring tool.
    /// </summary>
    /// <remarks>
    /// The class initialize the model for the 2D graphic.
    /// The class determines charges for creating the 2D mode under which circumstances and define positive and negative colors.
    /// </remarks>
    internal abstract class AGraphic2D : vp_PartPicture
    {
        /// <summary>
        /// Fixed to centimetres for every 2D graphic; it is not linked to the unit controller used
        /// by the viewport.
        /// </summary>
        private static readonly MeasurementUnit<Linear> m_sMeasurementUnit = Linear.cm;

        private SOLRITO.Contracts.IApplicationService m_serviceContainer;
        private SOLRITO.AllPlan.Contracts.IAllPlanModel m_model;
        /// <summary>
        /// Blue for positive and red for negative values; only getters are exposed, so subclasses
        /// cannot change them.
        /// </summary>
        private Color m_positivColor = Color.Blue;
        private Color m_negativColor = Color.Red;

        /// <summary> Function reserved for the initilization which must always be called and must assure all additional conditions are set.
        /// </summary>
        protected abstract void init();

        public AGraphic2D() : base()
        {

        }

        /// <summary> Provides the actual linear unit.
        /// </summary>
        /// <remarks> The measurement unit is given by the static m_sMeasurementUnit since the testunit has no measurement control. </remarks>
        protected MeasurementUnit<Linear> LinearUnit
        {
            get
            {
                return m_sMeasurementUnit;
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
                m_serviceContainer = value;
                // Each assignment retries the build, so setting the service container and the
                // model in either order ends with one full build once both are present.
                tryinit();
            }
        }
        public SOLRITO.AllPlan.Contracts.IAllPlanModel Model
        {
            get
            {
                return m_model;
            }
            set
            {
                m_model = value;
                // Setting null does not clear the drawn children; it only stops init from running
                // until a model is assigned again.
                tryinit();
            }
        }

        protected Color PositivColor
        {
            get
            {
                return m_positivColor;
            }
        }
        protected Color NegativColor
        {
            get
            {
                return m_negativColor;
            }
        }

        /// <summary> Called to clear the picture, remove the vp_Viewport member and clear the vp_Viewport specific member values.
        /// </summary>
        /// <remarks> Should not be called manually for clearing the picture. Ever change the object will remove all childs.</remarks>
        public override void FreeObject()
        {
            // The viewport is cleared first so that the tryinit calls from the next two setters
            // fail canInit and do not rebuild the picture during teardown.
            Viewport = null;

            Model = null;
            ServiceContainer = null;
        }

        /// <summary> Provides the information whether the 2D graphic is allowed to be created.
        /// </summary>
        /// <returns> Whether the 2D graphic is allowed to be created.</returns>
        protected virtual bool canInit()
        {
            // All three must be set, because init implementations read Model directly and would
            // throw on a missing model.
            return (Viewport != null)
                    && (ServiceContainer != null)
                    && (Model != null);
        }

        /// <summary> Provides a function which calls init only if canInit returns true.
        /// </summary>
        /// <returns> Whether the 2D graphic was created or not.</returns>
        protected bool tryinit()
        {
            // Returns false without drawing when a dependency is missing; callers may ignore it
            // because a later setter retries.
            bool bInit = canInit();

            if (bInit == true)
            {
                init();
                // Bounds are recomputed only after init has filled the children, so the owner can
                // read up-to-date Bounds for centring.
                SetBounds();
            }

            return bInit;
        }
    }
}
