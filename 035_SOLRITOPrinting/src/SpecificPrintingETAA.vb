Imports SOLRITO.Contracts

<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAA", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingETAA
    Inherits SpecificPrintingETA

#Region "Class SpecificPrintingETAA"

#Region "Constructor"

    '''<summary>
    ''' Constructor
    '''</summary>
    Public Sub New()
    End Sub

#End Region

#Region "Methoden"

    '''<summary>
    ''' Ausgabe Rho >= Rho min
    '''</summary>
    Protected Overrides Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean

        ' The result of PrintRoh_LT_MinRoh_NA9_3_1_1 is passed through unchanged, so True and
        ' False mean the same here as there.
        If PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#End Region

End Class
