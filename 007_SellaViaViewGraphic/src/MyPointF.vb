''' <summary>
''' Stores a serializable two-dimensional point as two Single values. The parameterless constructor
''' places it at the origin.
''' </summary>
<Serializable()> _
Public Class MyPointF
    Private _X As Single
    Property X() As Single
        Get
            Return _X
        End Get
        Set(ByVal Value As Single)
            _X = Value
        End Set
    End Property

    Private _Y As Single
    Property Y() As Single
        Get
            Return _Y
        End Get
        Set(ByVal Value As Single)
            _Y = Value
        End Set
    End Property

    Public Sub New()
        _X = 0
        _Y = 0
    End Sub

    Public Sub New(ByVal X As Single, ByVal Y As Single)
        _X = X
        _Y = Y
    End Sub

    Public Overrides Function ToString() As String
        ' The format 0.00# shows two or three decimals, so X = 1.5 prints as 1.50 and 1.2345
        ' rounds to 1.235.
        Return String.Format("x = {0:0.00#}; y = {1:0.00#}", _X, _Y)
    End Function
End Class
