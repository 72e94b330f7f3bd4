''' <summary>
''' Marks a class as a service that an IApplicationServices registry holds and hands out.
''' </summary>
Public Interface IService
End Interface
