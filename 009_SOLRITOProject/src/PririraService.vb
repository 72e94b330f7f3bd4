Imports System.IO
Imports SOLRITO.Contracts
Imports ASFrame.Extensions

''' <summary>
''' The CAD export of the position in the view controller: writes its CAD element (the stud rails,
''' lattice girders and HDB-Z elements as arranged, see <see cref="CAD"/>) into the file.
''' </summary>
<Service>
Public Class PririraService
    Implements IPririraService

    Private m_services As IApplicationService

    Public Sub CADExport(fileName As String) Implements IPririraService.CADExport
        Dim position As HDBPosition = DirectCast(m_services.GetService(Of IViewController)().Model, HDBPosition)
        File.WriteAllText(fileName, position.CAD.GetXMLValues())
    End Sub

    Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
        m_services = sender
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
