' SIA 262 load-increase values, each read as a length in a caller-chosen unit. The default indexer
' is eux, so provider(unit) and provider.eux(unit) return the same value.
Imports System.ComponentModel
Imports SellaVia.Measurement

Public Interface ILoadIncreaseSIA2622013
    Inherits ILoadIncreaseProvider


    Default ReadOnly Property eux(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property euy(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property eu(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property x0(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property y0(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ''' <summary>
    ''' e_ux, e_uy and e_u are members separate from eux, euy and eu despite the similar names.
    ''' </summary>
    ReadOnly Property e_ux(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property e_uy(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property e_u(ByVal unit As MeasurementUnit(Of [Linear])) As Double
End Interface
