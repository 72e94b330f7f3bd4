''' <summary>
''' Declares a distance measurement between StartPoint and EndPoint: Start begins it, AbortMeasure
''' cancels it, and Distance, IsMeasuring and the Started and Stoped events report its state.
''' </summary>
Public Interface IMeasureDistance

    ReadOnly Property StartPoint() As vp_Point
    ReadOnly Property EndPoint() As vp_Point
    ReadOnly Property Distance() As Double
    ReadOnly Property IsMeasuring() As Boolean
    Overloads Sub Start()
    Overloads Sub AbortMeasure()

    Event Started(ByVal sender As Object, ByVal e As EventArgs)
    Event Stoped(ByVal sender As Object, ByVal e As EventArgs)

End Interface
