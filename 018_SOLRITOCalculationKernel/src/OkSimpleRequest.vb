' Pairs a request identifier, fixed at construction, with an OkRequest answer that callers read
' and replace through Answer, exposing both through the IRequest(Of OkRequest) contract.
Imports SOLRITO.Contracts

Public Class OkSimpleRequest
    Implements IRequest(Of OkRequest)

    Private _OkRequest As OkRequest
    Private _ID As String

    Public ReadOnly Property ID As String Implements IRequest(Of OkRequest).id
        Get
            Return _ID
        End Get
    End Property

    Public Property Answer() As OkRequest Implements IRequest(Of OkRequest).Answer
        Get
            Return _OkRequest
        End Get
        Set(value As OkRequest)
            _OkRequest = value
        End Set
    End Property

    ''' <summary>
    ''' Answer stays Nothing until a caller assigns it, and the id cannot change afterwards.
    ''' </summary>
    Public Sub New(id As String)
        _ID = id
    End Sub
End Class
