Imports SOLRITO.Contracts
Imports SOLRITO.Results

Public Class SpecificPrintingETA
    Inherits SpecificPrintingEC2

    Protected Overridable Function printInnerPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult) As Boolean
    End Function

    Protected Overridable Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As ETACalculationResult)
    End Sub
End Class
