''' <summary>
''' Base of the short ETA reports of slabs with lattice girders (FDB); the national variants
''' override the minimum reinforcement check and the material.
''' </summary>
Public Class SpecificShortPrintingETA_FDBII
    Inherits SpecificShortPrintingETA

End Class
