''' <summary>
''' Specific printing for SWE
''' </summary>
<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETASWE", False, EPrintingCategory.FDB)>
Public Class SpecificShortPrintingETASWE_FDBII
    Inherits SpecificShortPrintingETA_FDBII

End Class
