''' <summary>
''' Attaches six ETA design-code keys and the HDB category to the inherited SpecificPrintingETA
''' output, without changing any of it.
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETASWE, ETAFR, ETAIT, ETANL, ETAPL, ETAES", True, EPrintingCategory.HDB)>
Public Class SpecificPrintingETASWE
    Inherits SpecificPrintingETA

#Region "Class SpecificPrintingETASWE"

#Region "Constructor"

    '''<summary>
    ''' Constructor
    '''</summary>
    Public Sub New()
    End Sub

#End Region

#End Region

End Class
