Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary

Public Class SpecificPrintingEC2
    Inherits SpecificPrintingDefault

    Protected Overridable Sub PrintUReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of PerimeterType))
    End Sub

    Protected Overridable Sub PrintLsReq(ByRef g As Graphics, ByRef perimeter As IOuterPerimeterResultEC2(Of PerimeterType))
    End Sub

    Protected Overridable Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean
    End Function

    Protected Overridable Function PrintRoh_LT_MinRoh_NA9_3_1_1(g As Graphics, results As IReinforcementRatioResult) As Boolean
    End Function
End Class
