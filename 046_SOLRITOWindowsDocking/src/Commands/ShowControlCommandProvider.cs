/*
 * Supplies a fixed set of ShowControlCommand objects, one per page exposed by the
 * LayoutController, all bound to the same RadDocking. Both arguments are checked at construction.
 * The commands are built on the first read of Commands, and that same list is returned on every
 * later read.
 */
using SOLRITO.Windows.Docking.Commands.Show;
using System;
using System.Collections.Generic;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands {

    public sealed class ShowControlCommandProvider
    {
        private readonly Lazy<IEnumerable<ShowControlCommand>> m_commands;

        public ShowControlCommandProvider(RadDocking RadDocking, Controllers.LayoutController layoutController)
        {
            if (RadDocking == null)
            {
                throw new ArgumentNullException("RadDocking");
            }

            if (layoutController == null)
            {
                throw new ArgumentNullException("layoutController");
            }

            // The closure keeps the controller itself, not its pages, so the page properties are
            // read when Commands is first accessed rather than now. Lazy's default mode runs
            // createCommands at most once, even with concurrent readers.
            m_commands = new Lazy<IEnumerable<ShowControlCommand>>(() => createCommands(RadDocking, layoutController));
        }

        public IEnumerable<ShowControlCommand> Commands => m_commands.Value;

        private IEnumerable<ShowControlCommand> createCommands(RadDocking RadDocking, Controllers.LayoutController layoutControllers)
        {
            // Eight commands in this order: input, project, 2D view, 3D view, project explorer,
            // printing, validation info area and results info area.
            return new List<ShowControlCommand>
                       {
                           new ShowControlCommand(RadDocking, layoutControllers.InputPage),
                           new ShowControlCommand(RadDocking, layoutControllers.ProjectPage),
                           new ShowControlCommand(RadDocking, layoutControllers.View2DPage),
                           new ShowControlCommand(RadDocking, layoutControllers.View3DPage),
                           new ShowControlCommand(RadDocking, layoutControllers.ProjectExplorer),
                           new ShowControlCommand(RadDocking, layoutControllers.PrintingPage),
                           new ShowControlCommand(RadDocking, layoutControllers.InfoAreaValidation),
                           new ShowControlCommand(RadDocking, layoutControllers.InfoAreaResults),
                       };
        }
    }
}
