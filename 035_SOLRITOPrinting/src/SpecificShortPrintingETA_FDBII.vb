Public Class SpecificShortPrintingETA_FDBII
    Inherits SpecificShortPrintingETA

End Class
