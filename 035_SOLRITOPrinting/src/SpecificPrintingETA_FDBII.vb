Imports Pririra.Contracts

Public Class SpecificPrintingETA_FDBII
    Inherits SpecificPrintingETA

    Protected Overridable Overloads Function printInnerPerimeterCalculation(ByRef g As Graphics, results As IETAResults) As Boolean
    End Function

    Protected Overridable Overloads Sub printOuterPerimeterCalculation(ByRef g As Graphics, results As IETAResults)
    End Sub
End Class
