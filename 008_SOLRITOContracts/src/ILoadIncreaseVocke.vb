' Vocke load-increase values. V is read as a point load, M as a point moment, and e, lcx, lcy and
' lc as lengths, each in a caller-chosen unit. The generic unit parameter makes a mismatched unit
' kind a compile error, and the default indexer is V.
Imports SellaVia.Measurement

Public Interface ILoadIncreaseVocke
    Inherits ILoadIncreaseProvider


    Default ReadOnly Property V(ByVal unit As MeasurementUnit(Of [Pointload])) As Double
    ReadOnly Property M(ByVal unit As MeasurementUnit(Of [PointMoment])) As Double
    ReadOnly Property e(ByVal unit As MeasurementUnit(Of [Linear])) As Double

    ReadOnly Property lcx(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property lcy(ByVal unit As MeasurementUnit(Of [Linear])) As Double
    ReadOnly Property lc(ByVal unit As MeasurementUnit(Of [Linear])) As Double

End Interface
