/*
 * Describes one front of the generator: its point indices, index, area, jump count and opening
 * flag.
 */
using System.Collections.Generic;

namespace SellaVia.NetGen
{
    public interface INetGenFront
    {
        int Index { get; set; }
        List<int> PointIndices { get; }

        double Area { get; set; }

        int LineJumpCount { get; set; }

        bool IsOpening { get; set; }

    }
}
