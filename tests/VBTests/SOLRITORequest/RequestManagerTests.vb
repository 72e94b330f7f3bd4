Imports HdbZ.Contracts.Request
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SOLRITO.Request
Imports Xunit

Namespace SOLRITORequestTests

    ''' <summary>
    ''' Kernel requests, answered as the dialogs answer them, applied to a position.
    ''' </summary>
    Public Class RequestManagerTests

        ''' <summary>
        ''' Each call builds a new manager over the position it is given, so state carried from one
        ''' request to the next lives only in the position.
        ''' </summary>
        Private Shared Function NewManager(position As HDBPosition) As RequestManagerBase
            Return New RequestManagerBase(position, New ApplicationServices(ApplicationRuntime.Production))
        End Function

        <Fact>
        Public Sub AnsweredYesNoRequestSwitchesTheArrangement()
            Dim position As New HDBPosition
            position.Arrangement.Art = HDBArt.HDB2er3er
            ' The request starts answered No, and the same object is later reused with its answer
            ' changed.
            Dim request As New ParameterRequest(Of YesNoRequest)("VEdGreaterVRdmaxSwitchToHDBZ", YesNoRequest.No)

            ' A No answer must leave the arrangement as it was, which is what the first assertion
            ' checks.
            NewManager(position).RequestHandling(request)
            Assert.Equal(HDBArt.HDB2er3er, position.Arrangement.Art)

            request.Answer = YesNoRequest.Yes
            NewManager(position).RequestHandling(request)
            ' Changing the answer to Yes on the same request name is the only difference from the
            ' call above, so the switch to HDBZ depends on the answer alone.
            Assert.Equal(HDBArt.HDBZ, position.Arrangement.Art)

            ' Back from HDB-Z the dialog offers HDB complete elements.
            NewManager(position).RequestHandling(New ParameterRequest(Of YesNoRequest)("SwitchHDBZToHDB", YesNoRequest.Yes))
            Assert.Equal(HDBArt.HDBcomplete, position.Arrangement.Art)

            ' Above VRd,max the kernel may offer the DURA steel shear head.
            NewManager(position).RequestHandling(New ParameterRequest(Of YesNoRequest)("VEdGreaterVRdmaxSwitchToSteelShearHead", YesNoRequest.Yes))
            Assert.Equal(HDBArt.DURASteelShearHead, position.Arrangement.Art)
        End Sub

        <Fact>
        Public Sub ParameterRequestSetsTheMinimumRatioAsRatioInput()
            Dim position As New HDBPosition
            ' The input option starts at Area, so the later assertion of Ratio shows the request
            ' itself changed how the slab's reinforcement is entered.
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Area
            Dim request As New ParameterRequest(Of YesNoRequest)("RohGreaterEqualMinRoh", YesNoRequest.Yes)
            ' The min_roh_M parameter carries the value that ends up in both Rho and RhoY.
            request.Params.Add("min_roh_M", 0.0085)

            NewManager(position).RequestHandling(request)

            Assert.Equal(EInputOptionsReinforcement.Ratio, position.Geometry.Slab.ReinforcementInputOptionIndex)
            ' The cast throws InvalidCastException if the provider did not become a rhoSimple
            ' after the switch to Ratio input.
            Dim rho = DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple)
            Assert.Equal(0.0085, rho.Rho, 9)
            Assert.Equal(0.0085, rho.RhoY, 9)
        End Sub

        <Fact>
        Public Sub ChosenOptionSetsBarCountsAndDiameters()
            Dim position As New HDBPosition
            ' The bar-count input option is set first, so the RhoProvider read afterwards is a
            ' BarCountAndDiameter.
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarCountAndDiameter
            Dim counts As New RequestOption("RhoNxNyOption", True)
            ' The counts 6.5 and 4.5 come back as 6 and 4, so the half bar is dropped in both
            ' directions.
            counts.Params.Add("nx", 6.5)
            counts.Params.Add("ny", 4.5)
            Dim diameters As New RequestOption("RhoDsxDsyOption", True)
            ' The diameters are taken as mm: 16 is read back as 1.6 cm, and 12 as 12 mm.
            diameters.Params.Add("dsx", 16)
            diameters.Params.Add("dsy", 12)

            NewManager(position).RequestHandling(New OptionsRequest("RhoNxNyOptionsRequestVEdGreaterVRdmax", counts))
            ' A second request with a different name and option is applied after the first, and
            ' the counts it did not carry stay as the first request set them.
            NewManager(position).RequestHandling(New OptionsRequest("RhoNxNyOptionsRequestMinRoh", diameters))

            Dim bars = DirectCast(position.Geometry.Slab.RhoProvider, BarCountAndDiameter)
            Assert.Equal(6, bars.BarCountX)
            Assert.Equal(4, bars.BarcountY)
            Assert.Equal(1.6, bars.DiameterX(Linear.cm), 9)
            Assert.Equal(12, bars.DiameterY(Linear.mm), 9)
        End Sub

        <Fact>
        Public Sub UnknownRequestIsRefused()
            Dim request As New ParameterRequest(Of YesNoRequest)("NoSuchRequest", YesNoRequest.Yes)
            ' A request name the manager does not know throws NotImplementedException rather than
            ' being ignored.
            Assert.Throws(Of NotImplementedException)(Sub() NewManager(New HDBPosition).RequestHandling(request))
        End Sub

    End Class

End Namespace
