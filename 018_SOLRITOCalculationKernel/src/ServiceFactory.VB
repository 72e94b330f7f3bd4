Imports SOLRITO.Contracts
Imports System.ComponentModel.Design

Public Class ServiceFactory
    Implements IServiceProvider

    Private _ServiceContainer As ServiceContainer

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return _ServiceContainer.GetService(serviceType)
    End Function

    Public Sub New(parentProvider As CalculationKernelServices, serviceContainer As IApplicationService)
        _ServiceContainer = New ServiceContainer(parentProvider)
        _ServiceContainer.AddService(GetType(clsSOLRITO_Stütze), New clsSOLRITO_Stütze(), True)
        _ServiceContainer.AddService(GetType(clsSOLRITO_St0), New clsSOLRITO_St0(), True)
        _ServiceContainer.AddService(GetType(clsSOLRITO_Platte), New clsSOLRITO_Platte(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsHDB_DATA_Öffnungen), New clsHDB_DATA_Öffnungen(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsSOLRITO_u), New clsSOLRITO_u(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(OpeningFunctions), New OpeningFunctions(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsHDB_Availability), New clsHDB_Availability(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsBemess), New clsBemess(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsHDB_Anordnung), New clsHDB_Anordnung(), True)
        _ServiceContainer.AddService(GetType(clsHDB_PLUS), New clsHDB_PLUS(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(IOutText), New DebugOutText(), True)
        _ServiceContainer.AddService(GetType(clsHDB_QdynData), New clsHDB_QdynData(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(clsHDB_LEF), New clsHDB_LEF(serviceContainer, parentProvider), True)
        _ServiceContainer.AddService(GetType(UIMock), New UIMock(serviceContainer, parentProvider), True)
    End Sub
End Class
