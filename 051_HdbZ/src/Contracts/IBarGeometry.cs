/*
 * Bar geometry: a diameter as a Linear measure and named 2D construction points.
 */
using SellaVia.Measurement;
using SellaVia.Math;
using System.Collections.Generic;

namespace HdbZ.Contracts
{
    public interface IBarGeometry
    {
        Linear Diameter { get; }
        Dictionary<string, Vector2D> ConstructionPoints { get; }

    }
}
