Imports SOLRITO.Results

Public Class SpecificPrintingSIA262_2013
    Inherits SpecificPrintingDefault

    Protected Overridable Overloads Sub PrintCalculation(g As Graphics, result As SIA2622013CalculationResult)
    End Sub

    Protected Overridable Sub PrintLoadIncrease(g As Graphics)
    End Sub

    Protected Overridable Sub PrintColumnPenetrationDepth(ByRef g As Graphics)
    End Sub
End Class
