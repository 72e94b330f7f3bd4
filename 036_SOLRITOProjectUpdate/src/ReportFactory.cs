/*
 * Builds the difference report for one updated position by letting each section factory append its
 * blocks to a new flow document, the status section first and the products section second. Both
 * positions must be HDBPosition, since the direct casts throw otherwise.
 */
namespace SOLRITO.Project.Update
{
    using SOLRITO.Project.Update.PositionDifference;
    using SellaVia.Data.Update;
    using SellaVia.Data.Update.Wpf.ViewModels.PositionDifference.FlowDocument;
    using System.Collections.Generic;
    using System.Windows.Documents;

    internal sealed class ReportFactory : IFlowDocumentReportFactory
    {
        private readonly List<IReportContentFactory> m_contentFactories;

        public ReportFactory()
        {
            m_contentFactories = new List<IReportContentFactory>()
            {
                new ReportPositionStatusFactory(),
                new ReportProductsFactory()
            };
        }

        public FlowDocument CreateDocument(IUpdatedPosition position)
        {
            FlowDocument document = new FlowDocument();
            var oldPosition = (HDBPosition)position.Original;
            var newPosition = (HDBPosition)position.Updated;

            foreach (var factory in m_contentFactories)
            {
                factory.AddContent(document, oldPosition, newPosition);
            }

            // If no factory added a block, the caller gets null instead of a blank document.
            if (document.Blocks.Count == 0)
            {
                document = null;
            }

            return document;
        }
    }
}
