/*
 * Builds the entries of the View menu that make docking panes visible again. Start creates a lazy
 * factory, so the items are built on the first read of Items after Start, and Stop drops that
 * factory. Items must not be read before Start or after Stop, because the field is then null. Each
 * entry pairs a resource header with a command that un-hides the panes holding one
 * LayoutController page.
 */
using SOLRITO.Windows.Docking.Commands;
using SOLRITO.Windows.Docking.Commands.Show;
using SOLRITO.Windows.Docking.Controls;
using SellaVia.Data;
using System;
using System.Collections.Generic;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Controllers
{
    /// <summary>
    ///     This provides the <see cref="IMenuItem" /> in the "View" menu which make the
    ///     corresponding panes visible again.
    /// </summary>
    internal class ViewMenuItemController : IController
    {
        /// <summary>
        /// Not readonly because Start replaces it and Stop clears it. A new Lazy on each Start
        /// means the items are rebuilt after a restart.
        /// </summary>
        private Lazy<IEnumerable<SimpleMenuItem>> m_menuItems;

        private readonly StructureData m_notifier;

        private readonly RadDocking m_radDocking;

        private readonly LayoutController m_layoutController;

        public ViewMenuItemController(RadDocking RadDocking, LayoutController layoutController)
        {
            if (RadDocking == null)
            {
                throw new ArgumentNullException("RadDocking");
            }
            if (layoutController == null)
            {
                throw new ArgumentNullException("layoutController");
            }
            m_radDocking = RadDocking;
            m_layoutController = layoutController;
        }

        /// <summary>
        ///     Gets the menu items of this controller.
        /// </summary>
        public IEnumerable<IMenuItem> Items => m_menuItems.Value;

        public void Start()
        {
            // Pages are read from the LayoutController only when Items is first read after this
            // call, not here.
            m_menuItems = new Lazy<IEnumerable<SimpleMenuItem>>(() => createMenuItems(m_radDocking, m_layoutController));
        }

        public void Stop()
        {
            m_menuItems = null;
        }

        private IEnumerable<SimpleMenuItem> createMenuItems(RadDocking RadDocking, LayoutController layoutControllers)
        {
            // Seven entries in menu order: input, project explorer, 2D view, 3D view, printing,
            // validation and results.
            return new List<SimpleMenuItem>
                       {
                           new SimpleMenuItem(Properties.Resources.VIEW_INPUT_HEADER, createShowControlCommand(RadDocking, layoutControllers.InputPage)),
                           new SimpleMenuItem(Properties.Resources.VIEW_PROJECTEXPLORER_HEADER, createShowControlCommand(RadDocking, layoutControllers.ProjectExplorer)),
                           new SimpleMenuItem(Properties.Resources.VIEW_2D_HEADER, createShowControlCommand(RadDocking, layoutControllers.View2DPage)),
                           new SimpleMenuItem(Properties.Resources.VIEW_3D_HEADER, createShowControlCommand(RadDocking, layoutControllers.View3DPage)),
                           new SimpleMenuItem(Properties.Resources.VIEW_PRINTING_HEADER, createShowControlCommand(RadDocking, layoutControllers.PrintingPage)),
                           new SimpleMenuItem(Properties.Resources.VIEW_VALIDATION_HEADER, createShowControlCommand(RadDocking, layoutControllers.InfoAreaValidation)),
                           new SimpleMenuItem(Properties.Resources.VIEW_RESULTS_HEADER, createShowControlCommand(RadDocking, layoutControllers.InfoAreaResults))
                       };
        }

        private SellaVia.Common.ICommand createShowControlCommand(RadDocking RadDocking, System.Windows.Controls.Control control)
        {
            // The page control is fixed as the Parameter of a ParameterCommand that wraps a
            // ShowDockingWindowByContentCommand bound to this docking control.
            return new ParameterCommand<System.Windows.Controls.Control>(new ShowDockingWindowByContentCommand(RadDocking)) { Parameter = control };
        }
        private SellaVia.Common.ICommand createShowControlCommand(RadDocking RadDocking, string name)
        {
            // Targets a pane by serialization tag instead of by content, through
            // ShowDockingWindowByNameCommand.
            return new ParameterCommand<string>(new ShowDockingWindowByNameCommand(RadDocking)) { Parameter = name };
        }
    }
}
