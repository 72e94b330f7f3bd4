''' <summary>
''' Strategy that starts, refreshes and reports a Status, also resolving services.
''' </summary>
Public Interface ICalculationStrategy
    Inherits IServiceProvider

    ReadOnly Property Status As IStatus

    Sub Start()

    Sub Refresh()

End Interface
