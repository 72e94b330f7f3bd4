/// <summary>
/// Pairs one grid options object with one grid results object.
/// </summary>
internal class CalculationParameter
{
    public SOLRITO.Contracts.IReinforcementGridOptions Options { get; set; }
    public SOLRITO.Contracts.IReinforcementGridResults Results { get; set; }
}
