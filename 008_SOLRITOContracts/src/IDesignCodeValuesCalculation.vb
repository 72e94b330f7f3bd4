''' <summary>Marks a kernel calculation of one design code.</summary>
Public Interface IDesignCodeValuesCalculation
End Interface
