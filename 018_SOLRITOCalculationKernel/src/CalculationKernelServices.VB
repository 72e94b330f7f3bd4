Imports SOLRITO.Contracts
Imports System.ComponentModel.Design

Public Class CalculationKernelServices
    Implements IServiceProvider

    Private _ServiceContainer As New ServiceContainer
    Private _ServiceFactory As ServiceFactory

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return _ServiceContainer.GetService(serviceType)
    End Function

    Public Function GetService(Of T)(serviceType As Type) As T
        Return _ServiceContainer.GetService(serviceType)
    End Function

    Public Sub New(serviceContainer As IApplicationService)
        _ServiceFactory = New ServiceFactory(Me, serviceContainer)
    End Sub
End Class
