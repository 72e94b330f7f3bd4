/*
 * Replaces the dock's controllers: the controllers from the previous call are stopped and dropped,
 * five new ones are built against the current panes of m_dock and m_layoutController, and then all
 * five are started.
 */
using System.Linq;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Docking.Controllers;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking
{
    public partial class DockingService
    {
        /// <summary>
        /// Makes and starts the controllers for the panes of the loaded layout; the controllers of
        /// an earlier layout are stopped first.
        /// </summary>
        private void InitControllers()
        {
            m_controllers.ForEach(c => c.Stop());
            m_controllers.Clear();

            // The validation pane is looked up in the current layout before the controllers are
            // built. It is null when no pane carries that tag.
            RadPane validationPane = m_dock.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals("INFOAREAVALIDATION"));

            m_controllers.Add(new DockHeaderController(m_dock));
            m_controllers.Add(new ViewMenuItemController(m_dock, m_layoutController));
            m_controllers.Add(new ValidationImageController(ApplicationServices.getSingletonService<IValidationService>(), validationPane));
            m_controllers.Add(new ActivePaneController(m_dock, m_layoutController));
            m_controllers.Add(new InputContentController(ApplicationServices.getSingletonService<IDataElementService>().Root, m_dock, m_layoutController));

            // Start runs only after all five controllers are in the list, and in the order they
            // were added.
            m_controllers.ForEach(c => c.Start());
        }
    }
}
