using System.Collections.Generic;
using HdbZ.Contracts;
using SellaVia.Math;
using SellaVia.Measurement;

namespace HdbZ.Project
{
    /// <summary>
    /// Bent bar of an HDB-Z element: legs c, b (bent) and a, an anchor at each end, and named
    /// construction points in mm ("StartPointPlan", "EndPointPlan", "5", "6", "T", ...).
    /// </summary>
    public class BarGeometry : IBarGeometry
    {
        public Linear a { get; set; } = new Linear();

        public Linear b { get; set; } = new Linear();

        public Linear c { get; set; } = new Linear();

        public Linear Diameter { get; set; } = new Linear();

        public Linear BendingDiameter { get; set; } = new Linear();

        public Anchor Anchor { get; set; } = new Anchor();

        public Dictionary<string, Vector2D> ConstructionPoints { get; } = new Dictionary<string, Vector2D>();
    }

    /// <summary>
    /// Anchor head at a bar end: Diameter over EndHeight, tapering to the bar over Height.
    /// </summary>
    public class Anchor
    {
        public Linear Diameter { get; set; } = new Linear();

        public Linear Height { get; set; } = new Linear();

        public Linear EndHeight { get; set; } = new Linear();
    }
}
