Public Class SpecificShortPrintingEC2
    Inherits SpecificShortPrintingDefault

End Class
