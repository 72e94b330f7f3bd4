' Registers the HDB_S "ETAD" short printout, reusing its base class's printing without changes.
Imports HDB
Imports SOLRITO.Contracts

<HdbSpecificPrinting(0, "101", "ETAD", False, EPrintingCategory.HDB_S)>
Public Class SpecificShortPrintingETAD_HDBS
    Inherits SpecificShortPrintingEC2_HDBS
    Public Sub New()
        MyBase.New()
    End Sub
End Class
