' A serializable ETA load-increase result whose whole state and behaviour come from
' LoadIncreaseResultEC2.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts

<Serializable()>
Public Class LoadIncreaseResultETA
    Inherits LoadIncreaseResultEC2
    Implements IETALoadIncreaseResults

    ''' <summary>
    ''' ctor
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)

    End Sub


End Class
