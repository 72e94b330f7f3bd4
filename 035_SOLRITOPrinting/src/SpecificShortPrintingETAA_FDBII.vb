' Reuses the short FDB printout of SpecificShortPrintingETA_FDBII but switches off its
' minimum-reinforcement-ratio section.
Imports SOLRITO.Project
Imports SOLRITO.Contracts

''' <summary>
''' Specific printing for ETAA
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAA", False, EPrintingCategory.FDB)>
Public Class SpecificShortPrintingETAA_FDBII
    Inherits SpecificShortPrintingETA_FDBII

    ''' <inheritdoc/>
    Protected Overrides Function PrintRoh_LT_MinRoh(
                   ByVal g As Graphics,
                   ByVal results As IReinforcementRatioResult) As Boolean
        ' Assigning to the function name returns False without drawing anything on g.
        PrintRoh_LT_MinRoh = False
    End Function

End Class
