Imports SellaVia.Measurement

Namespace HDBS
''' <summary>
''' The slab of an HDB-S position: effective width Beff, height H, static heights D and Dy, lever
''' arm Z, and how the lever arm and the slab width are given.
''' </summary>
Public Interface ISlab
    Inherits IBaseSlab

    Property InputOptions As ESlabInputOption
    Property SlabWidthOption As ESlabWidthOption

    ReadOnly Property Beff As IMeasurementProperty(Of Linear)
    ReadOnly Property H As IMeasurementProperty(Of Linear)
    ReadOnly Property D As IMeasurementProperty(Of Linear)
    ReadOnly Property Dy As IMeasurementProperty(Of Linear)
    ReadOnly Property Z As IMeasurementProperty(Of Linear)
End Interface
End Namespace
