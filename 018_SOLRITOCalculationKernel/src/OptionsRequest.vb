' Describes a request that offers a list of IRequestOption choices and holds the currently chosen
' option, which is given a default at construction and can be replaced through Answer.
Imports SOLRITO.Contracts

Public Class OptionsRequest
    Implements IOptionsRequest


    ''' <summary>
    ''' The default answer is not checked against Options, which is still empty here, so it need not
    ''' be one of the listed choices.
    ''' </summary>
    Sub New(id As String, defaultAnswer As IRequestOption)
        _ID = id
        _Answer = defaultAnswer
    End Sub

    Private _Options As New List(Of IRequestOption)

    ''' <summary>
    ''' Callers add choices to this returned list directly, because the class has no setter or add
    ''' method.
    ''' </summary>
    Public ReadOnly Property Options As List(Of IRequestOption) Implements IOptionsRequest.Options
        Get
            Return _Options
        End Get
    End Property

    Private _ID As String
    Public ReadOnly Property ID As String Implements IOptionsRequest.ID
        Get
            Return _ID
        End Get
    End Property

    Private _Answer As IRequestOption
    Public Property Answer As IRequestOption Implements IOptionsRequest.Answer
        Get
            Return _Answer
        End Get
        Set(value As IRequestOption)
            _Answer = value
        End Set
    End Property
End Class
