''' <summary>
''' Attaches the same six ETA keys with category HDB_S to the inherited SpecificPrintingETA_EU_HDBS
''' output, without overrides.
''' </summary>
<HdbSpecificPrinting(0, "101", "ETASWE, ETAFR, ETAIT, ETANL, ETAPL, ETAES", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingETASWE_HDBS
    Inherits SpecificPrintingETA_EU_HDBS

#Region "Class SpecificPrintingETASWE_HDBS"

#Region "Constructor"

    '''<summary>
    ''' Constructor
    '''</summary>
    Public Sub New()
    End Sub

#End Region

#End Region

End Class
