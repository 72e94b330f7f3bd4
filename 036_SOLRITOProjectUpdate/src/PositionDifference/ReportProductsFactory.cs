/*
 * Appends the old and the new product counts of a position to the report. Each gets a headline
 * paragraph followed by a two-column table of element and count, or a no-results paragraph when
 * its summary is empty. The summaries come from ProductSummaryFactory, so the counts reflect the
 * CAD stud rail and HDB-Z elements. The old results always come before the new ones.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using SOLRITO.Project.Update.Properties;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Documents;

    internal sealed class ReportProductsFactory : IReportContentFactory
    {
        private readonly ProductSummaryFactory m_productSummaryFactory;

        public ReportProductsFactory()
        {
            m_productSummaryFactory = new ProductSummaryFactory();
        }

        public void AddContent(FlowDocument document, HDBPosition oldPosition, HDBPosition newPosition)
        {
            ProductSummary oldSummary = m_productSummaryFactory.Create(oldPosition);
            ProductSummary newSummary = m_productSummaryFactory.Create(newPosition);

            // Union drops only duplicates. Every block is a new instance compared by reference, so
            // all four blocks are kept, in order.
            IEnumerable<Block> blocks = this.CreateSummaryBlocks(Resources.TheResultsOfTheOldCalculationWere, oldSummary)
                .Union(this.CreateSummaryBlocks(Resources.TheResultsOfTheNewCalculationAre, newSummary));

            foreach (var block in blocks)
            {
                document.Blocks.Add(block);
            }
        }

        private Block[] CreateSummaryBlocks(string headline, ProductSummary summary)
        {
            Block summaryBlock = null;

            if (summary.Products.Any())
            {
                summaryBlock = this.CreateSummaryTable(summary);
            }
            else
            {
                summaryBlock = new Paragraph(new Run(Resources.NoResults));
            }

            // The headline comes first, then the table or the placeholder paragraph.
            return new Block[] 
            {
                new Paragraph(new Run(headline)),
                summaryBlock
            };
        }

        private Table CreateSummaryTable(ProductSummary summary)
        {
            Table table = new Table();
            table.Columns.Add(new TableColumn());
            table.Columns.Add(new TableColumn());
            // A single row group holds the header row and every product row.
            table.RowGroups.Add(new TableRowGroup());

            TableRow headerRow = new TableRow();
            headerRow.Cells.Add(new TableCell(new Paragraph(new Run(Resources.Element))));
            headerRow.Cells.Add(new TableCell(new Paragraph(new Run(Resources.Number))));
            table.RowGroups[0].Rows.Add(headerRow);

            // Rows follow the summary's key enumeration order, one per distinct product with its
            // count.
            foreach (var key in summary.Products)
            {
                TableRow row = new TableRow();

                string number = summary[key].ToString();
                row.Cells.Add(new TableCell(new Paragraph(new Run(key))));
                row.Cells.Add(new TableCell(new Paragraph(new Run(number))));

                table.RowGroups[0].Rows.Add(row);
            }

            return table;
        }
    }
}
