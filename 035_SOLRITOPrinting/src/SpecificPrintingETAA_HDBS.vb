''' <summary>
''' Attaches the ETAA key and HDB_S category to the inherited SpecificPrintingETA_EU_HDBS output,
''' with no overrides.
''' </summary>
<HdbSpecificPrinting(0, "101", "ETAA", True, EPrintingCategory.HDB_S)>
Public Class SpecificPrintingETAA_HDBS
    Inherits SpecificPrintingETA_EU_HDBS

#Region "Class SpecificPrintingETAA_HDBS"

#Region "Constructor"

    '''<summary>
    ''' Constructor
    '''</summary>
    Public Sub New()
    End Sub

#End Region

#End Region

End Class
