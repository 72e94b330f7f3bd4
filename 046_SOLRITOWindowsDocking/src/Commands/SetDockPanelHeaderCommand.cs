/*
 * Sets the header text of known panes. Each pane is found by its RadDocking serialization tag, and
 * its text comes from the project's resource strings.
 */
using SOLRITO.Windows.Docking.Properties;
using SellaVia.Common;
using System;
using System.Linq;
using Telerik.Windows.Controls;

namespace SOLRITO.Windows.Docking.Commands
{
    internal class SetDockPanelHeaderCommand : AbstractCommand<RadDocking>
    {
        public SetDockPanelHeaderCommand()
        { }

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

            // Each call is independent. A tag with no matching pane is skipped, so a layout that
            // lacks some panes still gets headers on the others.
            setHeader(parameter, "VIEW2D", Resources.VIEW_2D_HEADER);
            setHeader(parameter, "VIEW3D", Resources.VIEW_3D_HEADER);
            setHeader(parameter, "VIEWRESULTS", Resources.VIEW_PRINTING_HEADER);
            setHeader(parameter, "INFOAREARESULTS", Resources.VIEW_RESULTS_HEADER);
            setHeader(parameter, "VIEWRESULTS", Resources.VIEW_PRINTING_HEADER);
            setHeader(parameter, "INPUT", Resources.VIEW_INPUT_HEADER);
            setHeader(parameter, "PROJECTEXPLORER", Resources.VIEW_PROJECTEXPLORER_HEADER);

        }

        private void setHeader(RadDocking dock, string controlName, string header)
        {
            if (dock is null)
            {
                throw new ArgumentNullException(nameof(dock));
            }

            // Only the first pane carrying the tag is changed. For example, the pane tagged VIEW3D
            // receives VIEW_3D_HEADER, and any later pane with the same tag keeps its header.
            var pane = dock.Panes.FirstOrDefault(p => RadDocking.GetSerializationTag(p).Equals(controlName));
            if (pane != null)
            {
                pane.Header = header;
            }
        }
    }
}
