/*
 * Keeps the content of the INPUT pane in step with the kind of structure element selected in
 * StructureData. On each SelectedElementTypeChanged event the handler first makes sure the INPUT
 * pane is shown. It then replaces the pane's content with one of the pages held by
 * LayoutController and re-applies the pane headers. Start and Stop add and remove that single
 * event subscription.
 */
using System;
using System.Linq;
using System.Windows.Controls;

using ASFrame.Extensions;
using SOLRITO.Contracts;
using SOLRITO.Project;
using SOLRITO.Windows.Docking.Commands;
using SOLRITO.Windows.Docking.Commands.Show;
using SellaVia.Data;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Controllers
{
    internal class InputContentController : IController
    {
        private readonly StructureData m_notifier;
        private readonly RadDocking m_RadDocking;
        private readonly LayoutController m_layoutController;

        public InputContentController(StructureData notifier, RadDocking RadDocking, LayoutController layoutController)
        {
            // All three dependencies are required. They are rejected here so that the event
            // handler can use them without checks.
            if (notifier == null)
                throw new ArgumentNullException("notifier");
            if (RadDocking == null)
                throw new ArgumentNullException("RadDocking");
            if (layoutController == null)
                throw new ArgumentNullException("layoutController");

            m_notifier = notifier;
            m_RadDocking = RadDocking;
            m_layoutController = layoutController;
        }

        #region IController Members

        public void Start()
        {
            m_notifier.SelectedElementTypeChanged += OnSelectedElementTypeChanged;
        }

        public void Stop()
        {
            m_notifier.SelectedElementTypeChanged -= OnSelectedElementTypeChanged;
        }

        #endregion

        private void OnSelectedElementTypeChanged(object sender, EventArgs e)
        {
            // The pane is found by its serialization tag. A layout with no INPUT pane is treated
            // as an invalid state, and the handler throws instead of doing nothing.
            RadPane pane = m_RadDocking.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals("INPUT"));
            if (pane == null)
            {
                throw new System.InvalidOperationException("INPUT_PANEL must not be null");
            }

            // show tab if not visible
            ShowDockingWindowByNameCommand cmd = new ShowDockingWindowByNameCommand(m_RadDocking);
            // This runs before the content is swapped, so the INPUT pane is brought into view on
            // every selection-type change, even when the content stays the same.
            if (cmd.CanExecute("INPUT"))
            {
                cmd.Execute("INPUT");
            }

            // Order matters. A null selection and StructurePosition both map to InputPage, then
            // StructureComponent is checked, then StructureProject. IsAssignableFrom also matches
            // subclasses, so a subclass of StructureComponent gets InputComponent. A selected
            // element of any other type keeps the previous content, but headers are still
            // refreshed.
            if (m_notifier.SelectedElement == null
                || (typeof(StructurePosition)).IsAssignableFrom(m_notifier.SelectedElement.GetType()))
            {
                pane.Content = m_layoutController.InputPage;
            }
            else if ((typeof(StructureComponent)).IsAssignableFrom(m_notifier.SelectedElement.GetType()))
            {
                pane.Content = m_layoutController.InputComponent;
            }
            else if ((typeof(StructureProject)).IsAssignableFrom(m_notifier.SelectedElement.GetType()))
            {
                pane.Content = m_layoutController.ProjectPage;
            }

            tryRefreshPanelHeaders(m_RadDocking);
        }

        /// <summary>
        /// Header within TabItems has to be set via behavior
        /// </summary>
        private void tryRefreshPanelHeaders(RadDocking RadDocking)
        {
            SetDockPanelHeaderCommand commandSetHeader = new SetDockPanelHeaderCommand();
            if (commandSetHeader.CanExecute(RadDocking))
            {
                commandSetHeader.Execute(RadDocking);
            }
        }
    }
}
