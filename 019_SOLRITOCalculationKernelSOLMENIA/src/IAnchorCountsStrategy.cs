/*
 * Contract that turns req_nA, min_nL and max_nL into a list of anchor counts.
 */
using System.Collections.Generic;
namespace SOLRITO.Calculation.Kernel.SOLMENIA
{
    public interface IAnchorCountsStrategy
    {
        List<int> GetAnchorCounts(int req_nA, int min_nL, int max_nL);
    }
}
