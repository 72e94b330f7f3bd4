' Represents one selectable choice with a fixed id, a fixed enabled flag and a dictionary of named
' numeric parameters, all set at construction.
Imports SOLRITO.Contracts

Public Class RequestOption
    Implements IRequestOption

    Private _Params As New Dictionary(Of String, Double)
    Private _Enabled As Boolean
    Private _ID As String

    Sub New(id As String, enabled As Boolean)
        _ID = id
        _Enabled = enabled
    End Sub

    ''' <summary>
    ''' Pairs are copied into Params in order, and a repeated key makes Dictionary.Add throw
    ''' ArgumentException, so construction fails.
    ''' </summary>
    Sub New(id As String, enabled As Boolean, ParamArray param As KeyValuePair(Of String, Double)())
        Me.New(id, enabled)
        For i As Integer = 0 To param.GetUpperBound(0)
            _Params.Add(param(i).Key, param(i).Value)
        Next
    End Sub


    Public ReadOnly Property Enabled As Boolean Implements IRequestOption.Enabled
        Get
            Return _Enabled
        End Get
    End Property

    Public ReadOnly Property ID As String Implements IRequestOption.ID
        Get
            Return _ID
        End Get
    End Property


    ''' <summary>
    ''' The property is read-only, but it returns the live dictionary, so callers can still add,
    ''' change or remove parameters after construction.
    ''' </summary>
    Public ReadOnly Property Params As Dictionary(Of String, Double) Implements IRequestOption.Params
        Get
            Return _Params
        End Get
    End Property
End Class
