''' <summary>
''' The 2D graphic window: the length unit in which its dimension lines are shown.
''' </summary>
Public Interface IGraphic2D
    Property LinearUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear)
End Interface
