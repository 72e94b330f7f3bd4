' Registers an ETAA variant of the inherited FDB printing whose PrintRoh_LT_MinRoh override draws
' nothing and returns False.
Imports SOLRITO.Contracts
Imports SOLRITO.Results
Imports SellaVia

Imports System.Drawing

<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETAA", True, EPrintingCategory.FDB)>
Public Class SpecificPrintingETAA_FDBII : Inherits SpecificPrintingETA_FDBII

    Protected Overrides Function PrintRoh_LT_MinRoh(g As Graphics, results As IReinforcementRatioResult) As Boolean

        Return False

    End Function

End Class
