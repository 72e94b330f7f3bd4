' Builds a fresh service container for 2D graphics. The container holds the application service,
' the options and arrangement services taken from it, and a new ColorProxyController.
Imports System.ComponentModel.Design
Imports ASFrame.Extensions
Imports Pririra.Graphic2D
Imports SOLRITO.Contracts

Public NotInheritable Class GraphicProviderFactory
   Public Function GetGraphicProvider(ByVal seviceContainer As IApplicationService) As IServiceProvider
      ' Fails before any cast is made if the container is Nothing.
      seviceContainer.ThrowIfNull("serviceContainer")

      Dim container = New ServiceContainer()

      container.AddService(Of IApplicationService)(seviceContainer)
      container.AddService(Of IOptionsService)(CType(seviceContainer, IServiceProvider).GetService(Of IOptionsService)())
      container.AddService(Of IArrangementService)(CType(seviceContainer, IServiceProvider).GetService(Of IArrangementService)())

      ' The controller receives the container after the three services are already registered in
      ' it.
      Dim colorProxyController As ColorProxyController = New ColorProxyController(container)
      ' The controller is registered under its concrete type and under IColorProxyController, so
      ' both lookups return the same instance.
      container.AddService(colorProxyController)
      container.AddService(Of IColorProxyController)(colorProxyController)

      Return container
   End Function

End Class
