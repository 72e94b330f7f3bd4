Imports SellaVia.Measurement

Public Interface ILoadIncreaseETA
    Inherits ILoadIncreaseProvider

    ReadOnly Property W1x(unit As MeasurementUnit(Of Surface)) As Double
    ReadOnly Property W1y(unit As MeasurementUnit(Of Surface)) As Double
    ReadOnly Property kx As Double
    ReadOnly Property ky As Double
    ReadOnly Property xs(unit As MeasurementUnit(Of Linear)) As Double
    ReadOnly Property ys(unit As MeasurementUnit(Of Linear)) As Double

End Interface

''' <summary>Marks a load increase provider that follows Book 525.</summary>
Public Interface ILoadIncreaseBook525
    Inherits ILoadIncreaseProvider
End Interface

''' <summary>Marks the load increase provider of the Austrian code (span ratios and column sides).</summary>
Public Interface ILoadIncreaseONorm
    Inherits ILoadIncreaseProvider
End Interface
