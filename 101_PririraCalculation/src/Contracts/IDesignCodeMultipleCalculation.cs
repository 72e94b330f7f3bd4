// Declared with only the member that the test writer (039) reads. The lattice-girder calculations
// are not in this repository: nothing implements this but CalculationDE, which nothing creates
// while the provider (CalculationStrategyProvider) offers no calculation.
namespace Pririra.Calculation.Contracts
{
    /// <summary>
    /// A lattice-girder calculation made of several calculations; BaseCalculation is the one of
    /// the static load case.
    /// </summary>
    public interface IDesignCodeMultipleCalculation
    {
        object BaseCalculation { get; }
    }
}
