' EC2 load-increase values: W1 along x and y read in a caller-chosen surface unit, plus unitless
' kx and ky. The default indexer makes provider(unit) return W1x.
Imports System.ComponentModel
Imports SellaVia.Measurement

Public Interface ILoadIncreaseEC2
    Inherits ILoadIncreaseProvider

    Default ReadOnly Property W1x(ByVal unit As MeasurementUnit(Of [Surface])) As Double
    ReadOnly Property W1y(ByVal unit As MeasurementUnit(Of [Surface])) As Double
    ReadOnly Property kx As Double
    ReadOnly Property ky As Double


End Interface
