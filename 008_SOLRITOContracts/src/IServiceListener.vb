''' <summary>A client that a service calls back (see IAttachableService).</summary>
Public Interface IServiceListener
End Interface

Public Interface IAttachableService(Of T As IServiceListener)
    Sub Attach(client As T)
    Sub Detach(client As T)
End Interface
