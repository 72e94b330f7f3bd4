Imports System.IO
Imports System.Xml.Linq
Imports SellaVia.Math
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' The CAD export of the ribbon host (047 MainViewModel) for a position that is not HCC: the
    ''' service found as the program finds it writes the CAD element of the position in the view
    ''' controller, here one HDB-Z element at (120, 80) turned by 90 degrees.
    ''' </summary>
    Public Class PririraServiceTests

        <Fact>
        Public Sub CadExportWritesTheCadDataOfTheCurrentPosition()
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly})
            Dim position As New HDBPosition With {.Text = "P1"}
            position.CAD.HdbZPositions = New List(Of HdbZ.Contracts.ISimpleHDBZPosition) From {HdbZ.Project.ProductFactory.CreateHdbZPosition(New Vector2D(120, 80), 90, "HDB-Z A")}
            DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model = position
            Dim fileName = Path.GetTempFileName()
            Try
                DirectCast(services.GetService(GetType(IPririraService)), IPririraService).CADExport(fileName)

                Dim cad = XElement.Load(fileName)
                Assert.Equal("CAD", cad.Name.LocalName)
                Assert.Empty(cad.Element("StudRailList").Elements())
                Dim element = cad.Element("HdbZPositions").Element("Position")
                Assert.Equal("HDB-Z A", element.Attribute("ElementName").Value)
                Assert.Equal(120, CDbl(element.Element("InsertPointX").Attribute("value").Value), 6)
                Assert.Equal(80, CDbl(element.Element("InsertPointY").Attribute("value").Value), 6)
                Assert.Equal(90, CDbl(element.Element("Angle").Attribute("value").Value), 6)
            Finally
                File.Delete(fileName)
            End Try
        End Sub

    End Class

End Namespace
