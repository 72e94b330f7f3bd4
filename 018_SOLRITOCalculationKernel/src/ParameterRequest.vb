' Describes a typed request whose answer of type T starts at a default, along with a dictionary of
' named numeric parameters filled from key/value pairs at construction.
Imports SOLRITO.Contracts

Public Class ParameterRequest(Of T)
    Implements IParameterRequest(Of T)

    ''' <summary>
    ''' When defaultAnswer is omitted, Answer starts as Nothing, which is zero or False for value
    ''' types and a null reference for reference types.
    ''' </summary>
    Public Sub New(id As String, Optional defaultAnswer As T = Nothing)
        _ID = id
        _Answer = defaultAnswer
    End Sub

    ''' <summary>
    ''' Each pair becomes a Params entry in order, and Dictionary.Add throws ArgumentException on a
    ''' repeated key, so duplicate names in param abort construction.
    ''' </summary>
    Public Sub New(id As String, defaultAnswer As T, ParamArray param As KeyValuePair(Of String, Double)())
        Me.New(id, defaultAnswer)
        For i As Integer = 0 To param.GetUpperBound(0)
            _Params.Add(param(i).Key, param(i).Value)
        Next
    End Sub


    Private _Params As New Dictionary(Of String, Double)

    Public ReadOnly Property Params As Dictionary(Of String, Double) Implements IParameterRequest(Of T).Params
        Get
            Return _Params
        End Get
    End Property

    Private _ID As String
    Public ReadOnly Property ID As String Implements IParameterRequest(Of T).ID
        Get
            Return _ID
        End Get
    End Property

    ''' <summary>
    ''' This auto-property is first set by the constructor and is freely writable after that.
    ''' </summary>
    Public Property Answer As T Implements IParameterRequest(Of T).Answer

End Class
