''' <summary>
''' Creates one service, returned only as the IService marker interface.
''' </summary>
Public Interface IServiceFactory
    Function CreateService() As IService
End Interface
