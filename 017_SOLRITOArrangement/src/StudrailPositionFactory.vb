' Creates a new studrail position service, handing it a fresh strategy factory on each
' CreateService call.
Imports SOLRITO.Contracts
Imports SellaVia.Math
Imports SellaVia.Common
Imports ASFrame.Extensions

Public Class StudrailPositionFactory
    Implements IServiceFactory
    Public Function CreateService() As SellaVia.Common.IService Implements IServiceFactory.CreateService
        Return New StudrailPositionService(New StudrailPositionsStrategieFactory)
    End Function
End Class
