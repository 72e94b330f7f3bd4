' IServiceFactory implementations that create a new MapService or HDBDesignCode on each
' CreateService call, plus a shared accessor that resolves the reporting service once and caches
' it.
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.TestWriter.Contracts

Public Class MapServiceFactory : Implements IServiceFactory

    Public Function CreateService() As SellaVia.Common.IService Implements SellaVia.Common.IServiceFactory.CreateService
        Return New MapService
    End Function


End Class

Public Class DesignCodeServiceFactory : Implements IServiceFactory

    Public Function CreateService() As SellaVia.Common.IService Implements SellaVia.Common.IServiceFactory.CreateService
        Return New HDBDesignCode
    End Function


End Class

Public Class ReportingServiceFactory

    Private Shared m_ReportingService As IReportingService = Nothing

    Public Shared Function GetReportingService() As IReportingService
        ' Resolved on the first call only. If none is registered, a DebugReportingService is used,
        ' and the cached instance is returned from then on even if a service is registered later.
        If m_ReportingService Is Nothing Then
            m_ReportingService = CType(ApplicationServices.GetInstance().GetService(GetType(IReportingService)), IReportingService)
            If m_ReportingService Is Nothing Then m_ReportingService = New DebugReportingService
        End If
        Return m_ReportingService
    End Function
End Class
