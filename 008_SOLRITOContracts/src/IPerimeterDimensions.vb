''' <summary>
''' Three Double dimensions: a0, b0 and roundAngle.
''' </summary>
Public Interface IPerimeterDimensions

    ReadOnly Property a0 As Double
    ReadOnly Property b0 As Double
    ReadOnly Property roundAngle As Double

End Interface
