/*
 * Applies the dock pane headers by running a SetDockPanelHeaderCommand against the RadDocking
 * given at construction.
 */
using System.Linq;

using Telerik.Windows.Controls;

using SOLRITO.Windows.Docking.Commands;

using SellaVia.Common;

namespace SOLRITO.Windows.Docking.Controllers
{
    internal class DockHeaderController : IController
    {
        private readonly RadDocking m_RadDocking;
        private readonly AbstractCommand<RadDocking> m_setHeaderCommand;

        public DockHeaderController(RadDocking RadDocking)
        {
            if (RadDocking == null)
                throw new System.ArgumentNullException("RadDocking");

            m_RadDocking = RadDocking;
            m_setHeaderCommand = new SetDockPanelHeaderCommand();
        }

        #region IController Members

        public void Start()
        {
            // Start is the only place where headers are applied, and Stop is empty. A Stop/Start
            // pair therefore just reruns the command, which is how DockingService.UpdateLanguage
            // refreshes headers.
            if (m_setHeaderCommand.CanExecute(m_RadDocking))
            {
                m_setHeaderCommand.Execute(m_RadDocking);
            }
        }

        public void Stop()
        {
        }

        #endregion

        private void setHeader(string controlName, string header)
        {
            RadPane pane = m_RadDocking.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals(controlName));
            if (pane != null)
                pane.Header = header;
        }
    }
}
