Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Results

''' <summary>
''' Spezifischer Nachweisdruck für eine kurze Zusammenfassung des Nachweises, ohne Nachweisschema 'ETAa'
''' </summary>
<HdbSpecificPrinting(0 ,"1,2,3,4,5,6,7,8,9","ETAA",False,EPrintingCategory.HDB)>
Public Class SpecificShortPrintingETAA
    Inherits SpecificShortPrintingETA

    ''' <summary>
    ''' Only the ETAA variant overrides this check and delegates to PrintRoh_LT_MinRoh_NA9_3_1_1.
    ''' Its result is returned unchanged, so True and False mean exactly what that method returns.
    ''' </summary>
    Protected Overrides Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean
        If (PrintRoh_LT_MinRoh_NA9_3_1_1(g, results)) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
''' <summary>
''' Spezifischer Nachweisdruck für eine kurze Zusammenfassung des Nachweises, ohne Nachweisschema 'ETAa'
''' </summary>
<HdbSpecificPrinting(0, "101", "ETAA", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingETAA_HDBS
    Inherits SpecificShortPrintingETA_HDBS

End Class
