/*
 * View controller for the all-positions run that replaces the overview with a single question
 * about recalculating every position.
 */
namespace SOLRITO.Project.Update
{
    using SellaVia.Data.Update;
    using SellaVia.Data.Update.Wpf.ViewModels.PositionDifference.FlowDocument;
    using System.Collections.Generic;
    using System.Windows;

    internal class WpfViewControllerAllPositions : WpfViewController
    {
        public WpfViewControllerAllPositions(IFlowDocumentReportFactory reportFactory) : base(reportFactory)
        {

        }

        public override bool ShowOverview(IEnumerable<IOutdatedPosition> outdatedPositions)
        {
            // Yes is the default button, and only Yes lets the run continue; the position list
            // itself is not shown.
            return MessageBoxResult.Yes == MessageBox.Show(Properties.Resources.WouldYouLikeToRecalculateAllPositions, "HDB", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes);
        }
    }
}
