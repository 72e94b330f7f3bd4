' Hands the service framework a new ArrangementService each time it asks this factory for its
' service.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Common

Public Class ArrangementFactory
    Implements IServiceFactory
    Public Function CreateService() As SellaVia.Common.IService Implements IServiceFactory.CreateService
        Return New ArrangementService
    End Function
End Class
