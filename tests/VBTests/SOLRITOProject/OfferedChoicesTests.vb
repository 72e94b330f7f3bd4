Imports System.ComponentModel
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    ''' <summary>The arrangements and anchor diameters a position is offered.</summary>
    Public Class OfferedChoicesTests

        <Fact>
        Public Sub APositionIsOfferedTheArrangementsOfItsGeometryCase()
            Dim position As New HDBPosition
            ' Geometry case 5 must offer exactly these six C arrangements; Assert.Equal compares
            ' the sequences item by item, so their order is checked as well.
            position.Common.UnitCase = 5
            Assert.Equal({"C 6", "C 8", "C 10", "C 12", "C 14", "C 16"}, position.Arrangement.Combinations.ListOfArrangementOptions)

            ' A blade column turns the inner column into geometry case 2: the D arrangements replace
            ' the C ones, and the change is announced.
            Dim names As New List(Of String)
            ' The handler is attached before the change so that the announcement raised by
            ' SetIsBladeColumn is recorded. names collects every property name raised, and the
            ' test only asks that the dotted name be among them.
            AddHandler DirectCast(position.Arrangement, INotifyPropertyChanged).PropertyChanged, Sub(s, e) names.Add(e.PropertyName)
            position.Arrangement.SetIsBladeColumn(True, False)

            Assert.Equal({"D 5", "D 6", "D 7", "D 8"}, position.Arrangement.Combinations.ListOfArrangementOptions)
            Assert.Contains("Arrangement.Combinations.ListOfArrangementOptions", names)
        End Sub

        ''' <summary>
        ''' Builds a new design code service for each query, selects ETA and returns the anchor
        ''' diameters in mm. The list is filled as a side effect of GetListOfAnchorDiameters and
        ''' then read from ListOfAnchorDiameters, so these two calls must stay in this order.
        ''' </summary>
        Private Shared Function AnchorDiameters(art As HDBArt, slabType As SlabTyp) As Double()
            Dim service As IDesignCodeService = New HDBDesignCode
            service.SetCodeAsString("ETA")
            Dim code = DirectCast(service.Code, DesignCode)
            code.GetListOfAnchorDiameters(art, slabType)
            Return code.ListOfAnchorDiameters.Select(Function(d) d.Value(Linear.mm)).ToArray()
        End Function

        <Fact>
        Public Sub AnchorDiametersFollowTheProductAndTheSlab()
            ' The leading 12.0 makes each array literal a Double() that matches the helper's
            ' result. Prefabricated slabs lose the 25 mm anchor, and HDB-Z adds 10 mm.
            Assert.Equal({12.0, 14, 16, 20, 25}, AnchorDiameters(HDBArt.HDB2er3er, SlabTyp.CastInSituSlab))
            Assert.Equal({12.0, 14, 16, 20}, AnchorDiameters(HDBArt.HDB2er3er, SlabTyp.PrefabricatedSlab))
            Assert.Equal({10.0, 12, 14, 16, 20, 25}, AnchorDiameters(HDBArt.HDBZ, SlabTyp.PrefabricatedSlab))

            ' StartProgramMode is shared static state, so it is saved here and restored in
            ' Finally; otherwise a failed assertion would leave the dBase3_HDB mode, with its
            ' extra 10 and 18 mm anchors, for the tests that run after this one.
            Dim mode = HdbData.StartProgramMode
            HdbData.StartProgramMode = ProgramMode.dBase3_HDB
            Try
                Assert.Equal({10.0, 12, 14, 16, 18, 20, 25}, AnchorDiameters(HDBArt.HDB2er3er, SlabTyp.CastInSituSlab))
            Finally
                HdbData.StartProgramMode = mode
            End Try
        End Sub

    End Class

End Namespace
