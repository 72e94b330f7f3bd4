// Declared with only what the test writer (039) names. The lattice-girder calculation to the
// German ETA is not in this repository: this computes nothing, and nothing creates it while the
// provider (CalculationStrategyProvider) offers no calculation.
using Pririra.Calculation.Contracts;

namespace Pririra.Calculation.ETA
{
    /// <summary>
    /// The lattice-girder calculation to the German ETA, which holds a CalculationEU as its base
    /// calculation.
    /// </summary>
    public class CalculationDE : IDesignCodeMultipleCalculation
    {
        public object BaseCalculation { get; }
    }
}
