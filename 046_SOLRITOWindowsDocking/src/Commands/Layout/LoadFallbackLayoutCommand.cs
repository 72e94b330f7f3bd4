/*
 * Loads the docking layout from an XML resource embedded in the assembly rather than from a file.
 * It then fills the host windows and sets the pane headers in the same order as the saved-layout
 * command.
 */
using SOLRITO.Windows.Docking.Controllers;
using SellaVia.Common;
using System;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    internal class LoadFallbackLayoutCommand : AbstractLayoutCommand
    {
        protected readonly AbstractCommand<RadDocking> m_setContentCommand;

        public LoadFallbackLayoutCommand(LayoutController layoutController) : base(layoutController)
        {
            m_setContentCommand = new SetContentForHostWindowsCommand(m_layoutController);
        }

        public override bool CanExecute(RadDocking parameter)
        {
            // The resource is looked up in the assembly of the runtime type. A null stream means
            // no resource of that name is embedded there, so the command reports that it cannot
            // run.
            return (parameter != null) && (GetType().Assembly.GetManifestResourceStream("HDB.Windows.Docking.Config.Docking.xml") != null) && (m_setContentCommand.CanExecute(parameter));
        }

        public override void Execute(RadDocking parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }

            using (var stream = GetType().Assembly.GetManifestResourceStream("HDB.Windows.Docking.Config.Docking.xml"))
            {
                // The using block disposes the resource stream once LoadLayout has read it.
                parameter.LoadLayout(stream);
            }

            m_setContentCommand.Execute(parameter);
            var command = new SetDockPanelHeaderCommand();
            if (command.CanExecute(parameter))
            {
                command.Execute(parameter);
            }
        }
    }
}
