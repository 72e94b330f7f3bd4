using System.Collections.Generic;
using SOLRITO.Contracts;

namespace SOLRITO.PARTcommunity
{
    /// <summary>
    /// The parts list of the ticked positions, made as the parts list part makes it.
    /// </summary>
    class PartsList : global::SOLRITO.PartsList.PartsList.PartsList
    {
        public PartsList(List<IPosition> positions) : base(positions)
        {
        }
    }
}
