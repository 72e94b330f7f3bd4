' Slab contract adding h, dm and DmY as Linear measurement properties.
Imports SOLRITO.Contracts.Geometry
Imports SellaVia.Common
Imports SellaVia.Measurement


Public Interface ISlab
    Inherits IBaseSlab

    ReadOnly Property h As IMeasurementProperty(Of Linear)

    ReadOnly Property dm As IMeasurementProperty(Of Linear)

    ReadOnly Property DmY As IMeasurementProperty(Of Linear)

End Interface
