Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationKernelTests

    ''' <summary>
    ''' A ground slab position made HDB-Z, switched back to HDB and calculated to ETA by the
    ''' program's calculation service, whose container has no PLUS service: an inner column
    ''' 400 x 400 mm, h = 250 mm, d = 200 mm, C30/37, rho = 1.0 %, load increase 10 %, no soil pressure.
    ''' </summary>
    Public Class ETAGroundSlabTests

        <Fact>
        Public Sub VEdAboveVRdmaxIsAnsweredWithTheRequiredRatio()
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                              GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400 : position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 1400
            position.Common.DesignCode = "ETA"
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)
            Dim offered As IOptionsRequest = Nothing
            AddHandler calculation.Requesting, Sub(sender, e)
                                                   If TypeOf e.Request Is IOptionsRequest Then offered = DirectCast(e.Request, IOptionsRequest)
                                                   ' The user accepts the wider outer anchor spacing.
                                                   If e.Request.ID = "AnchorDistanceOuterPerimeterTooLarge" Then DirectCast(e.Request, IParameterRequest(Of YesNoRequest)).Answer = YesNoRequest.No
                                               End Sub

            calculation.Start()

            ' Bottom plate: VRd,max = 1.5 vRd,c (2d / a) u1 d with a = d, u1 = 4a + 2 pi d and
            ' vRd,c = 0.18/1.5 k (rho fck)^(1/3), k = 2. It grows with rho^(1/3): 1.1 VEd needs
            ' rho (1.1 VEd / VRd,max)^3 = 1.749 %, rounded up. The relay takes that first option
            ' and the run is repeated.
            Dim vRdmax = 1.5 * 2 * 0.12 * 2 * 30 ^ (1 / 3) * (4 * 400 + 2 * Math.PI * 200) * 200
            Assert.Equal("RhoXYOptionsRequestVEdGreaterVRdmax", offered.ID)
            Assert.Equal({"RhoXYOption", "Cancel", "SwitchToHDBZ"}, offered.Options.Select(Function(o) o.ID))
            Assert.Equal(1.75, Math.Ceiling(100 * (1540000 / vRdmax) ^ 3) / 100)
            Assert.Equal(1.75, position.Geometry.Slab.RhoProvider.GetRoh(), 6)
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of SOLRITO.Results.ETACalculationResult)(position.Results)
            Assert.Equal(vRdmax * 1.75 ^ (1 / 3) / 1000, results.InnerPerimeter.VRdmax, 3)
        End Sub

        <Fact>
        Public Sub HdbZSwitchedOnToTheSteelShearHeadIsCalculatedAsHdbAgain()
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                              GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim position = DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
            position.Common.DesignCode = "ETANOR"
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400 : position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.Concrete = "B30"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 50
            position.Loads.StaticLoad.VEd(Pointload.kN) = 2500
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)
            Dim asked As New List(Of String)
            AddHandler calculation.Requesting, Sub(sender, e)
                                                   asked.Add(e.Request.ID)
                                                   If TypeOf e.Request Is IParameterRequest(Of YesNoRequest) Then DirectCast(e.Request, IParameterRequest(Of YesNoRequest)).Answer = YesNoRequest.Yes
                                               End Sub

            calculation.Start()

            ' Far above VRd,max the HDB run offers HDB-Z, the HDB-Z run the steel shear head; the
            ' provider is switched back to HDB, whose new run ends in the error and gives the results.
            Assert.Equal({"VEdGreaterVRdmaxSwitchToHDBZ", "VEdGreaterVRdmaxSwitchToSteelShearHead", "VEdGreaterVRdmaxError"}, asked)
            Assert.Equal(EnumDictionary.HDBArt.DURASteelShearHead, position.Arrangement.Art)
            Assert.IsType(Of SOLRITO.Results.ETACalculationResult)(position.Results)
        End Sub

    End Class

End Namespace
