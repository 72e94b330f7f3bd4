' Represents a straight segment between two points and derives its direction and length from them.
' Either point may be Nothing, in which case the derived values fall back to defaults instead of
' failing.
Imports SellaVia.Math
Friend Class LineSection
    Implements ILineSection


    ''' <summary>
    ''' Defaults to the unit segment from the origin along the x axis, so length is 1.
    ''' </summary>
    Public Sub New()
        StartVector = New Vector2D()
        EndVector = New Vector2D(1.0, 0.0)
    End Sub

    Public Sub New(x1 As[Double], y1 As[Double], x2 As[Double], y2 As[Double])
        StartVector = New Vector2D(x1, y1)
        EndVector = New Vector2D(x2, y2)
    End Sub

    Public Sub New(startVector As Vector2D, endVector As Vector2D)
        Me.StartVector = startVector
        Me.EndVector = endVector
    End Sub

    Public Property StartVector As Vector2D Implements ILineSection.StartVector
    Public Property EndVector As Vector2D Implements ILineSection.EndVector

    Public ReadOnly Property DirectionVector As UnitVector2D Implements ILineSection.DirectionVector
        Get
            ' The direction is derived only when both points exist; otherwise Nothing is returned.
            If Me.StartVector IsNot Nothing AndAlso Me.EndVector IsNot Nothing Then
                Return New UnitVector2D(EndVector - StartVector)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property length() As[Double] Implements ISection.length
        Get
            ' A missing point yields length 0 rather than an error.
            If StartVector Is Nothing OrElse EndVector Is Nothing Then
                Return 0.0
            End If
            Return (EndVector - StartVector).Length
        End Get
    End Property
End Class
