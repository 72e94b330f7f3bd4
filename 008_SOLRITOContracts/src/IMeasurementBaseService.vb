''' <summary>Base of IMeasurementService.</summary>
Public Interface IMeasurementBaseService
End Interface
