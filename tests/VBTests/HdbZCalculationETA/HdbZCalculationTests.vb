Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace HdbZCalculationETATests

    ''' <summary>
    ''' HDB-Z positions as the program calculates them: the calculation service (005) takes 049's
    ''' provider for the element type HDB-Z, which copies the position into 050's calculation for
    ''' its design code. An inner square column 600 x 600 mm in a ground slab
    ''' (BottomPlate, soil pressure 0, not iterated), d = h - 50 mm, C30/37, rho = 1.0 %.
    ''' </summary>
    Public Class HdbZCalculationTests

        Private Shared Function NewCalculation(designCode As String, h As Double, vEd As Double, ByRef position As HDBPosition) As ICalculationService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            ' HDB-Z before the slab is entered: under the first position's code (ETAD) the kernel for
            ' HDB elements would otherwise take these inputs and put its questions.
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 600
            position.Geometry.Column.b(Linear.mm) = 600
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            position.Geometry.Slab.h(Linear.mm) = h
            position.Geometry.Slab.dm(Linear.mm) = h - 50
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            position.Common.DesignCode = designCode
            Return DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
        End Function

        ' vRd,c u = CRdc k (rho fck)^(1/3) d u with k = 1 + sqrt(200/d), d = 250 mm. The ground
        ' slab takes twice that on u1 = 4a + 2 pi d.
        Private Shared ReadOnly u1 As Double = 4 * 600 + 2 * Math.PI * 250
        Private Shared Function VRdc(cRdc As Double, u As Double) As Double
            Return cRdc * (1 + Math.Sqrt(200 / 250.0)) * 30 ^ (1 / 3) * 250 * u
        End Function

        <Fact>
        Public Sub EtaPositionIsCalculatedAndItsElementsArranged()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETA", 300, 2300, position)

            calculation.Start()

            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results)
            ' Shown in cm and kN. CRdc = 0.18 / 1.5; u0 = 4a. 2300 kN lies above VRd,c and the level
            ' below which HDB is offered instead, and below VRd,max,u0 = 0.4 * 0.6 (1 - fck / 250) fcd u0 d
            ' with fcd = fck / 1.5.
            Assert.Equal(240, results.InnerPerimeter.u0, 6)
            Assert.Equal(u1 / 10, results.InnerPerimeter.u1, 6)
            Assert.Equal(2 * VRdc(0.12, u1) / 1000, results.InnerPerimeter.VRdc, 3)
            ' No soil pressure: the ground slab's VRd,c + delta VEd is VRd,c itself.
            Assert.Equal(results.InnerPerimeter.VRdc, results.InnerPerimeter.VRdcAddDeltaVEd, 3)
            Assert.Equal(0.4 * 0.6 * (1 - 30 / 250.0) * 20 * 2400 * 250 / 1000, results.VRdmax_u0, 3)
            ' h = 300 mm takes dA = 10 mm. Rings are added 0.5 d apart until the perimeter 1.5 d beyond
            ' the required length carries VEd (no load increase entered): ls = (0.3 + 0.5 * 9) d, 10 rings.
            Dim strategy = DirectCast(calculation.CalculationStrategy, HdbZ.Calculation.ETA.CalculationEU)
            Assert.Equal(4.8 * 250, strategy.LsReq, 6)
            Assert.True(results.OuterPerimeter.VRdc_a >= 2300)
            Assert.Equal(10, position.CAD.HdbZPositions.Max(Function(p) p.RingNumber))
            Assert.Equal("HDB-Z 10/300/30/30", position.CAD.HdbZPositions(0).ElementName)
        End Sub

        <Fact>
        Public Sub AustrianVariantTakesItsCoefficientAndMaximumRatio()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETAA", 300, 2300, position)

            calculation.Start()

            ' CRdc = 0.15 / 1.5; max rho = 0.4 fcd / (550 / 1.15) = 1.67 % with fcd = 30 / 1.5.
            Assert.IsType(Of HdbZ.Calculation.ETA.CalculationA)(calculation.CalculationStrategy)
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results)
            Assert.Equal(2 * VRdc(0.1, u1) / 1000, results.InnerPerimeter.VRdc, 3)
            Assert.Equal(1.67, results.MaxRho, 6)
        End Sub

        <Fact>
        Public Sub RaftLoadIsCheckedAgainstVRdmax()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETA", 300, 1500, position)
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab

            calculation.Start()

            ' A cast-in-situ slab: VRd,max = 2.35 VRd,c (d below 1000 mm), VRd,c on u1 = 4a + 2 pi 1.5 d.
            Dim vRdmax = 2.35 * VRdc(0.12, 4 * 600 + 2 * Math.PI * 375)
            Assert.True(calculation.Status.OK)
            Assert.Equal(vRdmax / 1000, DirectCast(position.Results, HdbZ.Results.ETAResults).InnerPerimeter.VRdmax, 3)
            ' No soil pressure relieves a slab: rings are added until the outer perimeter carries VEd.
            Assert.True(DirectCast(position.Results, HdbZ.Results.ETAResults).OuterPerimeter.VRdc_a >= 1500)

            ' Above it the ratio that suffices, rho (VEd / VRd,max)^3 = 1.04 %, rounded up, is offered;
            ' the request's first option (its default) takes it and the run is repeated.
            position.Loads.StaticLoad.VEd(Pointload.kN) = 2000
            calculation.Start()

            Assert.True(calculation.Status.OK)
            Assert.Equal(1.05, position.Geometry.Slab.RhoProvider.GetRoh(), 6)
        End Sub

        <Fact>
        Public Sub LoadThatHdbElementsCarryOffersHdbAndANoKeepsHdbZ()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETA", 300, 1600, position)
            Dim asked = False
            AddHandler calculation.Requesting, Sub(sender, e)
                                                   If e.Request.ID <> "SwitchHDBZToHDB" Then Return
                                                   asked = True
                                                   DirectCast(e.Request, IParameterRequest(Of YesNoRequest)).Answer = YesNoRequest.No
                                               End Sub

            calculation.Start()

            ' 1.1 * 1600 kN lies above VRd,c but below 1.5 VRd,c, where HDB elements are offered; the
            ' user keeps HDB-Z, which is designed and arranged.
            Assert.True(asked)
            Assert.Equal(EnumDictionary.HDBArt.HDBZ, position.Arrangement.Art)
            Assert.True(calculation.Status.OK)
            Assert.NotEmpty(position.CAD.HdbZPositions)
        End Sub

        <Fact>
        Public Sub LoadAboveVRdmaxUnderEtadOffersTheSteelShearHead()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETAD", 400, 4500, position)
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.5
            Dim asked As New List(Of String)
            AddHandler calculation.Requesting, Sub(sender, e) asked.Add(e.Request.ID)

            calculation.Start()

            ' ETAD lists the DURA steel shear head; 4500 kN lies above VRd,max and no ratio up to max rho
            ' cures it, so the switch is offered instead of the error.
            Assert.Contains("VEdGreaterVRdmaxSwitchToSteelShearHead", asked)
            Assert.DoesNotContain("VEdGreaterVRdmaxError", asked)
        End Sub

        <Fact>
        Public Sub BarSpacingsBelowTheMinimumRatioTakeTheSpacingsOfferedForEachDirection()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETAD", 400, 2300, position)
            position.Geometry.Slab.dmY(Linear.mm) = 350
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.BarDistanceAndDiameter
            Dim bars = DirectCast(position.Geometry.Slab.RhoProvider, BarDistanceAndDiameter)
            bars.DiameterX(Linear.mm) = 20
            bars.BarDistanceX(Linear.mm) = 200
            bars.DiameterY(Linear.mm) = 16
            bars.BarDistanceY(Linear.mm) = 200
            Dim asked As New List(Of String)
            AddHandler calculation.Requesting, Sub(sender, e) asked.Add(e.Request.ID)

            calculation.Start()

            ' min rho = 1/8 VEd 1.15 / (450 d^2) = 0.60 % in each direction, as = 2100 mm2/m: the x bars
            ' Ø20 at 1000 / (2100 / 314.2) = 149.6, the y bars Ø16 at 95.7 mm, rounded down to 10 mm.
            Assert.Equal("RhoDxDyOptionsRequestMinRoh", asked.Single(Function(id) id.StartsWith("Rho")))
            Assert.Equal(140, bars.BarDistanceX(Linear.mm), 6)
            Assert.Equal(90, bars.BarDistanceY(Linear.mm), 6)
            Assert.Equal(0.641, bars.GetRohX(), 6)
            Assert.Equal(0.638, bars.GetRohY(), 6)
        End Sub

        <Fact>
        Public Sub SlabBelowTheElementHeightsEndsInError40()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETA", 200, 1400, position)

            calculation.Start()

            ' The smallest element (dA = 10 mm) needs h from 250 mm: no element is left to arrange.
            Assert.False(calculation.Status.OK)
            Assert.Equal(40, Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results).ErrorID)
            Assert.Null(position.CAD.HdbZPositions)
        End Sub

        <Fact>
        Public Sub HdbZOnANewPositionIsCalculatedWithTheConcreteOfItsDesignCode()
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            ' The new position has the default concrete of the first code offered (ETAD); ETA is chosen.
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.DesignCode = "ETA"
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Loads.StaticLoad.VEd(Pointload.kN) = 800
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            Dim calculation = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)

            calculation.Start()

            ' The slab of a new position: h = 300 mm, d = 250 mm, rho = 1.0 %, cast in situ (u1 at 1.5 d).
            Assert.Equal("C25/30", position.Geometry.Slab.Concrete)
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results)
            Assert.Equal(0.12 * (1 + Math.Sqrt(200 / 250.0)) * 25 ^ (1 / 3) * 250 * (4 * 400 + 2 * Math.PI * 375) / 1000, results.InnerPerimeter.VRdc, 3)
            Assert.Equal("HDB-Z 10/300/30/30", position.CAD.HdbZPositions(0).ElementName)
        End Sub

        <Fact>
        Public Sub HdbZOnTheFirstPositionOfTheStartTakesNoLoadIncreaseAndNeedsElements()
            ' The services as the program finds them in its folder; the first position, refreshed at
            ' start without a load (its beta is no number then), made HDB-Z under ETA.
            Dim app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            Dim controller = DirectCast(app.GetService(GetType(IViewController)), SellaVia.Common.IController)
            controller.Refresh()
            Dim position = DirectCast(controller.Model, HDBPosition)
            position.Common.DesignCode = "ETA"
            position.Geometry.Column.a(Linear.mm) = 350
            position.Geometry.Column.b(Linear.mm) = 450
            position.Geometry.Slab.dm(Linear.mm) = 235
            position.Geometry.Slab.Concrete = "C35/45"
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Loads.StaticLoad.VEd(Pointload.kN) = 900
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)

            calculation.Start()

            ' No load increase (beta = 1): 900 kN lies above VRd,c on u1 = 2 (a + b) + 2 pi 1.5 d
            ' (rho = 1.0 %), so elements are arranged.
            Assert.Equal(0.0, position.Loads.StaticLoad.LoadIncreasePercent)
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results)
            Assert.Equal(0.12 * (1 + Math.Sqrt(200 / 235.0)) * 35 ^ (1 / 3) * 235 * (1600 + 2 * Math.PI * 1.5 * 235) / 1000, results.InnerPerimeter.VRdc, 3)
            Assert.NotEmpty(position.CAD.HdbZPositions)
        End Sub

        <Fact>
        Public Sub HdbZOnAPositionAddedAfterACalculatedOneTakesItsLoadIncrease()
            Dim app As ApplicationServices = Nothing
            Dim position = SOLRITOLoadIncreaseTests.LoadIncreaseTests.PositionAddedAfterAnEdgeColumn(app)
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Geometry.Column.a(Linear.mm) = 350 : position.Geometry.Column.b(Linear.mm) = 450
            position.Geometry.Slab.h(Linear.mm) = 280 : position.Geometry.Slab.dm(Linear.mm) = 235
            position.Geometry.Slab.Concrete = "C35/45"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 0.8
            position.Loads.StaticLoad.VEd(Pointload.kN) = 900
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)

            calculation.Start()

            ' ETAD's static check takes the position's 0 %, beta 1, not the edge column's 1.8589:
            ' 900 kN needs 4 rings, ls = (0.3 + 0.5 * 3) d.
            Assert.True(calculation.Status.OK)
            Dim staticCheck = DirectCast(DirectCast(calculation.CalculationStrategy, HdbZ.Calculation.Contracts.IDesignCodeMultipleCalculation).BaseCalculation, HdbZ.Calculation.ETA.CalculationEU)
            Assert.Equal(900000, staticCheck.VEd_x_BetaFactor, 6)
            Assert.Equal(1.8 * 235, staticCheck.LsReq, 6)
            Assert.Equal(4, position.CAD.HdbZPositions.Max(Function(p) p.RingNumber))
        End Sub

        <Fact>
        Public Sub MinimumOutsideTheCriticalSectionInterpolatesOnDWhenTheColumnPenetratesTheSlab()
            For Each designCode In {"ETA", "ETAA"}
                Dim position As HDBPosition = Nothing
                Dim calculation = NewCalculation(designCode, 750, 9000, position)
                position.Geometry.Column.PenetrationDepth(Linear.mm) = 50

                calculation.Start()

                ' d = 700 mm lies between 600 and 800 mm, so vmin = f / 1.5 k^(3/2) fck^(1/2), k = 1 +
                ' sqrt(200 / d), takes f = 0.0525 - 0.015 (d - 600) / 200 = 0.045, whatever the 50 mm
                ' that the column reaches into the slab take off d_crit. Shown in kN/m2.
                Assert.True(calculation.Status.OK)
                Dim results = Assert.IsType(Of HdbZ.Results.ETAResults)(position.Results)
                Assert.Equal(0.045 / 1.5 * (1 + Math.Sqrt(200 / 700.0)) ^ 1.5 * Math.Sqrt(30) * 1000, results.OuterPerimeter.vmin_a_m2, 6)
            Next
        End Sub

    End Class

End Namespace
