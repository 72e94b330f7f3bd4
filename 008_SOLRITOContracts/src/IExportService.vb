' Export service that returns an exporter for a given object; the caller then writes that
' exporter's output to a file through ExportTo.
Imports SellaVia.Common

Public Interface IExportService
    Inherits IService

    Function GetExporter(ByVal obj As Object) As IExporter
End Interface

Public Interface IExporter
    Sub ExportTo(ByVal fileName As String)

End Interface
