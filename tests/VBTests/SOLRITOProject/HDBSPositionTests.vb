Imports System.ComponentModel
Imports System.IO
Imports SellaVia.Data
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>
    ''' These tests check that an HDB-S position survives a save and a reload, and that its property
    ''' changes are raised under the names the input listens for.
    ''' </summary>
    Public Class HDBSPositionTests

        <Fact>
        Public Sub HDBSPositionIsSavedAndReopenedWithTheLoadsOnBothSides()
            Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".HDB")
            Try
                Dim position As New HDBPosition With {.Text = "S1"}
                ' Unit case 101 turns the position into an HDB-S position, which IsHDBS reports.
                position.Common.UnitCase = 101
                position.Common.SupportType = ESupportType.IntermediatesSupports
                Dim hdbs As IPositionHDBS = position
                hdbs.Geometry.Slab.H(Linear.mm) = 280
                ' The support thickness is entered as 30 cm and read back as 300 mm, so the saved
                ' value does not depend on the unit used to enter it.
                hdbs.Geometry.Support.T(Linear.cm) = 30
                hdbs.Material.Concrete = "C30/37"
                hdbs.AnchorConfig.Sa(Linear.mm) = 120
                hdbs.Loads.Left.VEd(Lineload.kN_m) = 180
                hdbs.Loads.Right.VEd(Lineload.kN_m) = 240
                hdbs.Loads.Right.LoadOption = ELoadOption.PointLoad
                hdbs.Loads.Right.PointGdQd(Pointload.kN) = 55

                ' Saving and reopening go through two separate controllers, so the file is the
                ' only thing the two share.
                Dim data As StructureData = New ViewController().Root
                data.AddElement(position)
                data.Save(fileName)
                Dim reopened As StructureData = New ViewController().Root
                reopened.Load(fileName)

                ' Exactly one HDBPosition must come back from the reopened file.
                Dim back As IPositionHDBS = reopened.RootComponent.List.OfType(Of HDBPosition)().Single()
                Assert.True(back.IsHDBS)
                Assert.Equal(ESupportType.IntermediatesSupports, back.Common.SupportType)
                Assert.Equal(280, back.Geometry.Slab.H(Linear.mm), 6)
                Assert.Equal(300, back.Geometry.Support.T(Linear.mm), 6)
                Assert.Equal("C30/37", back.Material.Concrete)
                Assert.Equal(120, back.AnchorConfig.Sa(Linear.mm), 6)
                ' Da was never set, and it reads back as NaN.
                Assert.True(Double.IsNaN(back.AnchorConfig.Da(Linear.mm)))
                Assert.Equal(180, back.Loads.Left.VEd(Lineload.kN_m), 6)
                ' The left side keeps the line load option, because only the right side was
                ' switched to a point load.
                Assert.Equal(ELoadOption.LineLoad, back.Loads.Left.LoadOption)
                Assert.Equal(240, back.Loads.Right.VEd(Lineload.kN_m), 6)
                Assert.Equal(ELoadOption.PointLoad, back.Loads.Right.LoadOption)
                Assert.Equal(55, back.Loads.Right.PointGdQd(Pointload.kN), 6)
            Finally
                ' The temp file is deleted even when an assert fails.
                File.Delete(fileName)
            End Try
        End Sub

        <Fact>
        Public Sub UnitCaseOfHDBSSwitchesIsHDBSAndRaisesItsChange()
            Dim position As New HDBPosition
            Dim names As New List(Of String)
            AddHandler position.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) names.Add(e.PropertyName)

            position.Common.UnitCase = 101
            Assert.True(position.IsHDBS)
            ' Each switch of IsHDBS raises one change, so the running count is 1 after the first
            ' switch and 2 after the second.
            Assert.Equal(1, names.FindAll(Function(n) n = "IsHDBS").Count)

            position.Common.UnitCase = 2
            Assert.False(position.IsHDBS)
            Assert.Equal(2, names.FindAll(Function(n) n = "IsHDBS").Count)
        End Sub

        <Fact>
        Public Sub HDBSPartsRaiseTheNamesTheInputListensFor()
            Dim position As New HDBPosition
            Dim names As New List(Of String)
            AddHandler position.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) names.Add(e.PropertyName)

            position.GeometryS.Slab.H(Linear.mm) = 300
            position.GeometryS.Support.T(Linear.mm) = 200
            position.LoadsS.Left.VEd(Lineload.kN_m) = 10
            position.AnchorConfigS.Da(Linear.mm) = 16
            ' Setting Da to NaN raises its change again, as the second "AnchorConfig.Da" in the
            ' expected list shows.
            position.AnchorConfigS.Da(Linear.mm) = Double.NaN

            ' The names carry the part's prefix, and a load side is reported as "Loads.VEd" with
            ' no side. The order is checked too.
            Assert.Equal({"Slab.H", "Support.T", "Loads.VEd", "AnchorConfig.Da", "AnchorConfig.Da"}, names)
            Assert.True(Double.IsNaN(position.AnchorConfigS.Da(Linear.mm)))
        End Sub

    End Class

End Namespace
