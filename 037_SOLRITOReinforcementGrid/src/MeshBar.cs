using System;

namespace SOLRITO.ReinforcementGrid
{
    /// <summary>
    /// One bar of a standard mesh: its diameter, its distance from the bar before it (0 for the
    /// first bar of a list) and its direction (0 or 90).
    /// </summary>
    [Serializable]
    internal class MeshBar : SOLRITO.Contracts.IReinforcementGridMeshBar
    {
        public double Diameter { get; set; }

        public double Distance { get; set; }

        public double Direction { get; set; }
    }
}
