''' <summary>Marks the results of a calculation (position.Results).</summary>
Public Interface ICalculationResult
End Interface
