/*
 * Fills the panes of a RadDocking with the pages that a LayoutController holds. Execute looks up
 * each of seven fixed serialization tags among the dock's panes and assigns the matching page as
 * the pane's content. A tag that no pane carries is skipped, and a pane that already holds its
 * page is left as it is.
 */
using System;
using System.Linq;
using System.Windows.Controls;
using SellaVia.Common;
using SOLRITO.Windows.Docking.Controllers;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands
{
    /// <summary>
    /// A loaded layout holds the panes without their content: this puts the pages of the layout
    /// controller into the panes by their serialization tags.
    /// </summary>
    internal class SetContentForHostWindowsCommand : AbstractCommand<RadDocking>
    {
        private readonly LayoutController m_layoutController;

        /// <summary>
        /// A null controller is rejected here so that Execute can read its pages without checking.
        /// </summary>
        public SetContentForHostWindowsCommand(LayoutController layoutController)
        {
            if (layoutController == null)
            {
                throw new ArgumentNullException("layoutController");
            }

            m_layoutController = layoutController;
        }

        public override bool CanExecute(RadDocking parameter)
        {
            return parameter != null;
        }

        public override void Execute(RadDocking parameter)
        {
            if (parameter == null)
            {
                throw new ArgumentNullException("parameter");
            }

            // These tags must match the serialization tags saved with the layout. A pane whose tag
            // differs from all seven keeps whatever content it had.
            setContent(parameter, "INPUT", m_layoutController.InputPage);
            setContent(parameter, "PROJECTEXPLORER", m_layoutController.ProjectExplorer);
            setContent(parameter, "VIEW2D", m_layoutController.View2DPage);
            setContent(parameter, "VIEW3D", m_layoutController.View3DPage);
            setContent(parameter, "VIEWRESULTS", m_layoutController.PrintingPage);
            setContent(parameter, "INFOAREAVALIDATION", m_layoutController.InfoAreaValidation);
            setContent(parameter, "INFOAREARESULTS", m_layoutController.InfoAreaResults);
        }

        private void setContent(RadDocking dock, string controlName, UserControl content)
        {
            // Only the first pane with the tag is filled; a later pane with the same tag keeps its
            // content.
            var pane = dock.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals(controlName));
            // The comparison is by reference, so assigning happens only when the pane holds a
            // different control or none.
            if (pane != null && pane.Content != content)
            {
                pane.Content = content;
            }
        }
    }
}
