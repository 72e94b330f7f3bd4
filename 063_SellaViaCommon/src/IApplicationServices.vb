''' <summary>
''' The application's service registry: services are added once and looked up by any type they
''' implement through IServiceProvider.GetService.
''' </summary>
Public Interface IApplicationServices
    Inherits IServiceProvider

    Sub AddService(ByVal service As IService)
End Interface
