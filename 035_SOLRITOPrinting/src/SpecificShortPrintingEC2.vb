''' <summary>
''' Base of the short EC2-family reports; the short ETA report builds on it.
''' </summary>
Public Class SpecificShortPrintingEC2
    Inherits SpecificShortPrintingDefault

End Class
