/*
 * Treats two structure positions as equal when both are HDB positions whose CAD product counts
 * match, using ProductSummary equality. Anything else compares unequal, including a null or a
 * non-HDB position on either side.
 */
namespace SOLRITO.Project.Update.PositionDifference
{
    using SellaVia.Data;
    using System.Collections.Generic;

    internal sealed class HdbPositionProductComparer : IEqualityComparer<StructurePosition>
    {
        private readonly ProductSummaryFactory m_productSummaryFactory;

        public HdbPositionProductComparer()
        {
            m_productSummaryFactory = new ProductSummaryFactory();
        }

        bool IEqualityComparer<StructurePosition>.Equals(StructurePosition x, StructurePosition y)
        {
            return this.Equals(x as HDBPosition, y as HDBPosition);
        }

        int IEqualityComparer<StructurePosition>.GetHashCode(StructurePosition obj)
        {
            if (obj == null)
            {
                return 0;
            }

            return obj.GetHashCode();
        }

        public bool Equals(HDBPosition lhs, HDBPosition rhs)
        {
            // A null here also covers a non-HDB input that was cast with as in the interface
            // method, so two non-HDB positions compare unequal.
            if (lhs == null || rhs == null)
            {
                return false;
            }

            var leftSummary = m_productSummaryFactory.Create(lhs);
            var rightSummary = m_productSummaryFactory.Create(rhs);
            return leftSummary.Equals(rightSummary);
        }
    }
}
