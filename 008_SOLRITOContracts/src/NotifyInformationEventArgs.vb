''' <summary>
''' Event data carrying one information text, fixed at construction.
''' </summary>
Public Class NotifyInformationEventArgs
    Inherits EventArgs

    Public Sub New(info As String)
        Me.Info = info
    End Sub

    Public ReadOnly Property Info As String

End Class
