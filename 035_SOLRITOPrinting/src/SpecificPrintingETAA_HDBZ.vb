' Replaces the inherited minimum-reinforcement-ratio output: PrintRoh_LT_MinRoh consults only the
' NA 9.3.1 1) step, and that step is overridden here to print nothing and return False.
Imports SOLRITO.Contracts

''' <summary>
''' Specific printing for ETAA
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAA", True, EPrintingCategory.HDB_Z)>
Public Class SpecificPrintingETAA_HDBZ
    Inherits SpecificPrintingETA_HDBZ

    Protected Overrides Function PrintRoh_LT_MinRoh(
                   ByVal g As Graphics,
                   ByVal results As IReinforcementRatioResult) As Boolean

        ' Print NA 9.3.1 1) 
        If PrintRoh_LT_MinRoh_NA9_3_1_1(g, results) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returning False makes PrintRoh_LT_MinRoh also return False, which reports that no text was
    ''' printed.
    ''' </summary>
    Protected Overrides Function PrintRoh_LT_MinRoh_NA9_3_1_1(ByVal g As Graphics,
                   ByVal results As IReinforcementRatioResult) As Boolean

        ' no specific requirements for AT-Approvals
        Return False

    End Function

End Class
