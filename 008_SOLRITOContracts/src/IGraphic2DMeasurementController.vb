Imports SellaVia.Measurement

''' <summary>
''' The generic type restricts this to Linear units.
''' </summary>
Public Interface IGraphic2DMeasurementController

    ''' <summary>
    ''' Gets or sets the linear unit.
    ''' </summary>
    Property LinearUnit As MeasurementUnit(Of Linear)

End Interface
