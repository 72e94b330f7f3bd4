/*
 * Switches the docking control's active pane whenever the view controller reports a new workplace.
 * The constructor resolves IViewController once from ApplicationServices, Start attaches the
 * handler and Stop detaches it. Each Start adds one more subscription, so Start and Stop are meant
 * to be called in pairs.
 */
using System.Linq;
using System;

using SOLRITO.Contracts;
using ASFrame.Extensions;
using Telerik.Windows.Controls;
using SOLRITO.Project;

namespace SOLRITO.Windows.Docking.Controllers
{
    internal class ActivePaneController : IController
    {
        private readonly IViewController m_viewController;
        private readonly LayoutController m_layoutController;
        private RadDocking m_dock;

        public ActivePaneController(RadDocking radDocking, LayoutController layoutController)
        {
            m_layoutController = layoutController;
            m_dock = radDocking;

            // Resolved once here, so Start and Stop both work on the same instance and the handler
            // is detached from the object it was attached to.
            m_viewController = ApplicationServices.GetInstance().GetService(typeof(IViewController)) as IViewController;
        }

        private void m_viewController_WorkPlaceChanged(object sender, EventArgs e)
        {
            // The exact match on "Calculated" is tested first. Any other workplace whose name
            // contains "Input", such as "InputPosition", selects the validation pane. All other
            // workplaces leave the active pane unchanged.
            if (m_viewController.WorkPlace == @"Calculated")
            {
                RadPane resultinfoPane = m_dock.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals("INFOAREARESULTS")).FirstOrDefault();
                m_dock.ActivePane = resultinfoPane;
            }
            else if (m_viewController.WorkPlace.Contains("Input"))
            {
                RadPane commentInfoPane = m_dock.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals("INFOAREAVALIDATION")).FirstOrDefault();
                m_dock.ActivePane = commentInfoPane;
            }
        }

        public void Start()
        {
            m_viewController.WorkPlaceChanged += m_viewController_WorkPlaceChanged;
        }

        public void Stop()
        {
            m_viewController.WorkPlaceChanged -= m_viewController_WorkPlaceChanged;
        }
    }
}
