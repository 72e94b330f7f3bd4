// Declared with only the members that the test writer (039) reads. The lattice-girder calculation
// that places the girders is not in this repository: this computes nothing, and nothing creates it
// while the provider (CalculationStrategyProvider) offers no calculation.
using System.Collections.Generic;
using Pririra.Contracts;
using SellaVia.Measurement;

namespace Pririra.Calculation.ETA
{
    /// <summary>
    /// The lattice girders a CalculationEU places, the reinforcement they provide and the checks of
    /// their distances.
    /// </summary>
    public class LatticeGirderArrangement
    {
        public IList<ILatticeGirder> LatticeGirders { get; }
        public IList<double> AsProv { get; }
        public bool IsAllowableDistanceMaintained { get; }
        public bool IsSuccess { get; }
        public bool IsSufficientReinforcement { get; }
        public Linear ls_prov { get; }
        public Linear MaxDistanceZoneC { get; }
        public Linear MaxDistanceZoneD { get; }
    }
}
