using System;
using System.Collections.Generic;
using SOLRITO.Contracts;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// A standard mesh of the catalogue in ReinforcementGridValues, found by its name.
    /// </summary>
    [Serializable]
    internal class MeshType : IReinforcementGridMeshType
    {
        public string MeshName { get; set; }

        public List<IReinforcementGridMeshBar> MeshBarsHorizontal { get; set; }

        public List<IReinforcementGridMeshBar> MeshBarsVertical { get; set; }

        public List<IReinforcementGridMeshBar> MeshEdgeBarsHorizontal { get; set; }

        public List<IReinforcementGridMeshBar> MeshEdgeBarsVertical { get; set; }
    }
}
