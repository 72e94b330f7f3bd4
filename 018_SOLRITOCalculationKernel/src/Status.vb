' Holds one serializable OK flag, readable through the IStatus contract and settable only through
' the write-only setOK property; a new instance starts as False.
Imports SOLRITO.Contracts

<Serializable()> _
Public Class Status
    Implements IStatus

    Private _OK As Boolean

    Public Sub New()

        Me._OK = False
    End Sub

    ''' <summary>
    ''' Gets the last OK-Status since the last load.
    ''' </summary>
    Public ReadOnly Property OK() As Boolean Implements IStatus.OK
        Get
            Return Me._OK
        End Get
    End Property

    Public WriteOnly Property setOK() As Boolean
        Set(ByVal Value As Boolean)
            Me._OK = Value
        End Set
    End Property


End Class
