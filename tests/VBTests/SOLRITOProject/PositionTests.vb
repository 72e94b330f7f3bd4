Imports System.ComponentModel
Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    Public Class PositionTests

        ''' <summary>
        ''' Values are entered in mixed units: the column width 45 cm is read back as 450 mm in the
        ''' round-trip test.
        ''' </summary>
        Private Shared Function NewPosition(text As String) As HDBPosition
            Dim position As New HDBPosition With {.Text = text}
            position.Common.DesignCode = "ETAD"
            position.Common.UnitCase = 2
            position.Geometry.Column.a(Linear.cm) = 45
            position.Geometry.Slab.dm(Linear.mm) = 212
            position.Geometry.Slab.Concrete = "C30/37"
            ' An opening has to be added before OpeningsList(0) can be indexed on the next line.
            position.Geometry.OpeningsList.Add(New Opening())
            position.Geometry.OpeningsList(0).dx(Linear.mm) = 300
            position.Loads.StaticLoad.VEd(Pointload.kN) = 815
            position.Loads.StaticLoad.M_Y(PointMoment.kNm) = 12.5
            Return position
        End Function

        <Fact>
        Public Sub PositionSavedToXmlAndLoadedBackIsEqual()
            Dim position As HDBPosition = NewPosition("A1")
            Dim doc As New Xml.XmlDocument
            doc.LoadXml(position.GetXML())

            Dim back As New HDBPosition
            back.ReadXML(doc.DocumentElement)

            ' The cast to IPosition selects the Equals overload that compares content; the
            ' position read from XML counts as equal to the one written.
            Assert.True(back.Equals(CType(position, SOLRITO.Contracts.IPosition)))
            Assert.Equal("A1", back.Name)
            Assert.Equal(2, back.Common.UnitCase)
            Assert.Equal(450, back.Geometry.Column.a(Linear.mm), 6)
            Assert.Equal(212, back.Geometry.Slab.dm(Linear.mm), 6)
            Assert.Equal(300, back.Geometry.OpeningsList(0).dx(Linear.mm), 6)
            Assert.Equal(12.5, back.Loads.StaticLoad.M_Y(PointMoment.kNm), 6)
        End Sub

        <Fact>
        Public Sub ChangedValueMakesPositionsDiffer()
            Dim position As HDBPosition = NewPosition("A1")
            Dim copy = DirectCast(position.Clone(), HDBPosition)
            ' A 1 kN change (815 to 816) is enough for Equals on a clone to report a difference.
            copy.Loads.StaticLoad.VEd(Pointload.kN) = 816

            Assert.False(copy.Equals(CType(position, SOLRITO.Contracts.IPosition)))
        End Sub

        <Fact>
        Public Sub PartsRaiseDottedNames()
            Dim position As New HDBPosition
            Dim names As New List(Of String)
            AddHandler position.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) names.Add(e.PropertyName)

            position.Common.DesignCode = "ETAD"
            position.Geometry.Column.a(Linear.cm) = 60
            position.Geometry.Slab.dm(Linear.mm) = 190
            position.Geometry.Slab.Co(Linear.mm) = 25
            position.Loads.StaticLoad.M_Y(PointMoment.kNm) = 3
            position.Geometry.OpeningsList.Add(New Opening())

            ' The order and spelling are both checked exactly: the design code change is followed
            ' by Options.Current, and the part-prefixed names use "Slab.co", "StaticLoad.My" and
            ' "OpeningList.Add" rather than the property names Co, M_Y and OpeningsList.
            Assert.Equal({"Common.DesignCode", "Options.Current", "Column.a", "Slab.dm", "Slab.co", "StaticLoad.My", "OpeningList.Add"}, names)
        End Sub

        <Fact>
        Public Sub UnitCaseChangeIsFramedByBeforeAndAfter()
            Dim position As New HDBPosition
            Dim names As New List(Of String)
            AddHandler position.PropertyChanged, Sub(sender As Object, e As PropertyChangedEventArgs) names.Add(e.PropertyName)

            position.Common.UnitCase = 3
            ' Setting the same geometry case again raises nothing, so only one
            ' Before/UnitCase/After triple is expected.
            position.Common.UnitCase = 3

            Assert.Equal({"Common.BeforeUnitCaseChanging", "Common.UnitCase", "Common.AfterUnitCaseChanging"}, names)
        End Sub

        <Fact>
        Public Sub NewGeometryCaseAppliesTheEdgeRules()
            Dim position As New HDBPosition
            position.Geometry.Column.IsEdgeLeft = True

            ' Switching to geometry case 2 clears the left edge flag and sets the upper one.
            position.Common.UnitCase = 2

            Assert.False(position.Geometry.Column.IsEdgeLeft)
            Assert.True(position.Geometry.Column.IsEdgeUp)
        End Sub

        <Fact>
        Public Sub DesignCodeBringsItsMaterialOptionsWhichAreSaved()
            Dim position As New HDBPosition
            position.Common.DesignCode = "ETANOR"
            position.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)().IsSoftRockAsCoarseAggregate = True

            ' The clone carries the NOR material option along with its edited flag. Switching the
            ' original to ETAD then removes that option, so the lookup returns Nothing.
            Dim copy = DirectCast(position.Clone(), HDBPosition)

            Assert.True(copy.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)().IsSoftRockAsCoarseAggregate)
            position.Common.DesignCode = "ETAD"
            Assert.Null(position.Geometry.Slab.MaterialOptions.GetMaterialOption(Of NORMaterialOptions)())
        End Sub

        <Fact>
        Public Sub ReinforcementInputChoosesItsProvider()
            Dim slab As New Slab
            slab.dm(Linear.mm) = 200
            slab.DmY(Linear.mm) = 180

            slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area
            Dim area = DirectCast(slab.RhoProvider, reinfArea)
            area.asX(Surface.mm2) = 1000
            area.asY(Surface.mm2) = 900

            ' Both expected values fit as / (1000 mm · d) in percent: 1000 / (1000 · 200) · 100 =
            ' 0.5 in x, and 900 / (1000 · 180) · 100 = 0.5 in y, which uses DmY rather than dm.
            Assert.Equal(0.5, area.GetRohX(), 6)
            Assert.Equal(0.5, area.GetRohY(), 6)

            slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter
            Dim bars = DirectCast(slab.RhoProvider, BarDistanceAndDiameter)
            bars.DiameterX(Linear.mm) = 10
            bars.BarDistanceX(Linear.mm) = 100

            ' A 10 mm bar has π · 5² ≈ 78.54 mm². At 100 mm spacing that is 785.4 mm² per metre,
            ' and over d = 200 mm this gives 0.3927 %, which the provider is expected to round to
            ' 0.393.
            Assert.Equal(Math.Round(Math.PI * 25 * 10 / 200 / 10, 3), bars.GetRohX(), 6)
        End Sub

    End Class

End Namespace
