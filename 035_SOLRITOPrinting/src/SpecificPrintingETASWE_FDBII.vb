' Registers the inherited FDB printing unchanged under the ETASWE code.
Imports SOLRITO.Contracts
Imports SOLRITO.Results
Imports SellaVia


<HdbSpecificPrinting(0, "1,2,3,4,5,6,7,8,9,10", "ETASWE", True, EPrintingCategory.FDB)>
Public Class SpecificPrintingETASWE_FDBII : Inherits SpecificPrintingETA_FDBII

End Class
