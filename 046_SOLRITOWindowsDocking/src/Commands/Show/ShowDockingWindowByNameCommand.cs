/*
 * Un-hides the first pane of the stored RadDocking whose serialization tag equals the given name.
 * CanExecute reports whether such a pane exists, and Execute expects that check to have passed.
 */
using SellaVia.Common;
using System;
using System.Linq;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Show
{
    internal sealed class ShowDockingWindowByNameCommand : AbstractCommand<string>
    {
        private readonly RadDocking m_radDocking;

        public ShowDockingWindowByNameCommand(RadDocking RadDocking)
        {
            if (RadDocking == null)
            {
                throw new ArgumentNullException(nameof(RadDocking));
            }

            m_radDocking = RadDocking;
        }

        public override bool CanExecute(string parameter)
        {
            var pane = m_radDocking.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals(parameter));
            return (pane != null );
        }

        public override void Execute(string parameter)
        {
            // The lookup is repeated rather than cached, so it runs against the pane list as it is
            // when the command executes.
            var pane = m_radDocking.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals(parameter));

            show(pane);
        }

        private void show(RadPane pane)
        {
            pane.IsHidden = false;
        }
    }
}
