''' <summary>
''' The running service container of the application; CreateNewRuntime gives a separate one for a
''' batch (printing, update), disposed after it.
''' </summary>
Public Interface IApplicationService
    Inherits IServiceProvider
    Inherits IDisposable

    ReadOnly Property CurrentRuntime As ApplicationRuntime

    Function CreateNewRuntime() As IApplicationService

End Interface

Public Enum ApplicationRuntime
    Production
    DesignTime
End Enum
