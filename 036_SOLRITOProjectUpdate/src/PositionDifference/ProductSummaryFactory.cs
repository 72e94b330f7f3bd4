/*
 * Builds a ProductSummary for an HDB position from its CAD data, counting each stud rail element
 * marking and each HDB-Z element name. A position without CAD yields an empty summary, and missing
 * stud rail or HDB-Z lists are skipped.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using ASFrame.Extensions;
    using SOLRITO.Contracts;
    using HdbZ.Contracts;

    internal sealed class ProductSummaryFactory
    {
        public ProductSummaryFactory()
        {
        }

        public ProductSummary Create(HDBPosition position)
        {
            ProductSummary summary = new ProductSummary();

            // A null position throws here, while the CAD data itself is optional.
            CAD cad = position.ThrowIfNull(() => position).CAD;
            if (cad != null)
            {
                this.Insert(summary, cad);
            }

            return summary;
        }

        private void Insert(ProductSummary summary, CAD cad)
        {
            summary.ThrowIfNull(() => summary);
            cad.ThrowIfNull(() => cad);

            if (cad.StudRailList != null)
            {
                foreach (IStudRail studRail in cad.StudRailList)
                {
                    // Each element counts once under its marking, so a rail with three elements of
                    // the same marking adds 3 to that marking.
                    foreach (IStudRailElement element in studRail.Elements)
                    {
                        summary.Add(element.Marking);
                    }
                }
            }

            if (cad.HdbZPositions != null)
            {
                foreach (ISimpleHDBZPosition item in cad.HdbZPositions)
                {
                    summary.Add(item.ElementName);
                }
            }
        }
    }
}
