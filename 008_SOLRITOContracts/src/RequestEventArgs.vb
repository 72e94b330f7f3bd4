''' <summary>
''' Event data carrying one IRequest, set once by the constructor.
''' </summary>
Public Class RequestEventArgs
    Inherits EventArgs

    Public Sub New(request As IRequest)
        Me.Request = request
    End Sub

    Public ReadOnly Property Request As IRequest

End Class
