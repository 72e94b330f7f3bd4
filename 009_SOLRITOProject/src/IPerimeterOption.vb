''' <summary>
''' Calculation option listing allowed inner and outer perimeter choices, with InnerOptions and
''' OuterOptions held as integers.
''' </summary>
Public Interface IPerimeterOption
    Inherits ICalcOption

    ReadOnly Property AllowInnerPerimeterOptions As IList
    ReadOnly Property AllowOuterPerimeterOptions As IList

    Property InnerOptions As Integer
    Property OuterOptions As Integer

End Interface
