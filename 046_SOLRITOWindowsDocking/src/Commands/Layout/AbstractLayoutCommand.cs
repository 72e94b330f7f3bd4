/*
 * Base for the layout commands that act on a RadDocking control. It needs a LayoutController at
 * construction, throws ArgumentNullException when none is given, and keeps the controller for
 * subclasses.
 */
using SOLRITO.Windows.Docking.Controllers;
using SellaVia.Common;
using System;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands.Layout
{
    internal abstract class AbstractLayoutCommand : AbstractCommand<RadDocking>
    {
        protected readonly LayoutController m_layoutController;

        public AbstractLayoutCommand(LayoutController layoutController)
        {
            if (layoutController == null)
            {
                throw new ArgumentNullException("layoutController");
            }

            m_layoutController = layoutController;
        }
    }
}
