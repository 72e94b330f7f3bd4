/*
 * Makes hidden docking panes visible again for a given content control. CanExecute is true when at
 * least one pane of the stored RadDocking holds that control as its content. Execute un-hides
 * every such pane, except that an InputPage control is located by the INPUT serialization tag
 * instead.
 */
using SellaVia.Common;
using System;
using System.Linq;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Show
{
    internal sealed class ShowDockingWindowByContentCommand : AbstractCommand<Control>
    {
        private readonly RadDocking m_RadDocking;

        public ShowDockingWindowByContentCommand(RadDocking RadDocking)
        {
            if (RadDocking == null)
            {
                throw new ArgumentNullException("RadDocking");
            }

            m_RadDocking = RadDocking;
        }

        public override bool CanExecute(Control parameter)
        {
            var panes = m_RadDocking.Panes.Where(w => Equals(w.Content, parameter));
            // Counts the panes whose Content equals the parameter. One or more matches makes the
            // command executable.
            return (panes != null) && (panes.Count() > 0);
        }

        public override void Execute(Control parameter)
        {
            // The match is on the exact runtime type, so a subclass of InputPage takes the
            // content-matching branch.
            if (parameter.GetType() == typeof(InputPage))
            {
                var input= m_RadDocking.Panes.Where(p => RadDocking.GetSerializationTag(p).Equals("INPUT")).FirstOrDefault();

                show(input);
            }
            else
            {
                // Every matching pane is shown, not just the first, since the same control could
                // be content of more than one pane.
                m_RadDocking.Panes.Where(w => Equals(w.Content, parameter)).ToList().ForEach(show);

            }

        }

        private void show(RadPane pane)
        {
            pane.IsHidden = false;
        }
    }
}
