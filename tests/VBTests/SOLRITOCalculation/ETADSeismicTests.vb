Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports Xunit

Namespace SOLRITOCalculationTests

    ''' <summary>
    ''' ETAD positions calculated through the calculation service as the commands find it: an inner
    ''' square column 400 x 400 mm in a slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, 600 kN static
    ''' load; with the DIN 4149 flag the earthquake punching shear force is calculated as well.
    ''' </summary>
    Public Class ETADSeismicTests

        Private Shared Function Calculate(isLoadDin4149 As Boolean, vEdEarthquake As Double, ByRef position As HDBPosition) As ICalculationService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation"), Reflection.Assembly.Load("SOLRITOSteelShearHead")})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            ' The program's start refreshes its first position, which carries the code chosen (ETAD). Its
            ' validation refuses VEd,E above VEd; the seismic cases below are calculated with it switched off.
            DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Refresh()
            DirectCast(services.GetService(GetType(IValidationService)), IValidationService).Enabled = False
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            position.Loads.StaticLoad.IsLoadDin4149 = isLoadDin4149
            position.Loads.StaticLoad.PunchingShearforceEarthquake(Pointload.kN) = vEdEarthquake
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = "ETAD"
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString("ETAD")
            Dim calculation = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
            calculation.Start()
            Return calculation
        End Function

        <Fact>
        Public Sub SeismicLoadCaseIsCalculatedAndDecidesTheCommonArrangement()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate(True, 700, position)

            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of ETADCalculationResult)(position.Results)
            Assert.Equal(0, results.ErrorID)
            Dim staticResults = DirectCast(results.StaticResults, ETACalculationResult)
            Dim seismicResults = Assert.IsType(Of ETACalculationResult)(results.SeismicResults)
            Assert.Equal(600, staticResults.VEd, 6)
            Assert.Equal(700, seismicResults.VEd, 6)

            ' DIN 4149 asks for 2 anchors at 0.93 per mille (C30/37) over 0.75 d on the perimeter at
            ' 3.5 h: 2 * 0.00093 * 157.5 * (4 * 400 + 2 pi 875) = 2079 mm2, more than the seismic load
            ' needs (1.1 * 700 kN * 1.01 / 434.8 = 1789 mm2) and the static one (1533 mm2).
            Dim seismic = DirectCast(DirectCast(calculation.CalculationStrategy, ETA.ETADCalculation).SeismicCalculation, ETACalculation)
            Dim asDin4149 = 2 * 0.00093 * 0.75 * 210 * (4 * 400 + 2 * Math.PI * 875)
            Assert.Equal(asDin4149, seismic.AsC, 6)
            ' The seismic case decides, and both cases are arranged with its rails.
            Assert.Equal(EDecisiveCalculation.Seismic, staticResults.DecisiveReinforcement)
            Assert.Equal(EDecisiveCalculation.Seismic, seismicResults.DecisiveReinforcement)
            Assert.Equal(seismicResults.TypeIn, staticResults.TypeIn)
            Assert.Same(seismic.StudrailPositions, DirectCast(calculation.CalculationStrategy, ICalculationResults).StudrailPositions)
        End Sub

        <Fact>
        Public Sub SeismicErrorIsThePositionsErrorWhenTheStaticCasePasses()
            Dim position As HDBPosition = Nothing
            ' 1.1 * 1200 kN exceeds VRd,max = 1.4 VRd,c even at the largest ratio of 2 %: error 10.
            Dim calculation = Calculate(True, 1200, position)

            Dim results = Assert.IsType(Of ETADCalculationResult)(position.Results)
            Assert.Equal(0, results.StaticResults.ErrorID)
            Assert.Equal(10, results.SeismicResults.ErrorID)
            Assert.Equal(10, results.ErrorID)
            Assert.False(calculation.Status.OK)
        End Sub

        <Fact>
        Public Sub WithoutDin4149TheStaticCaseRunsAlone()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate(False, 700, position)

            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of ETADCalculationResult)(position.Results)
            Assert.Null(results.SeismicResults)
            Assert.Null(DirectCast(calculation.CalculationStrategy, ETA.ETADCalculation).SeismicCalculation)
            Assert.Equal(EDecisiveCalculation.None, DirectCast(results.StaticResults, ETACalculationResult).DecisiveReinforcement)
        End Sub

        <Fact>
        Public Sub DynamicLoadAtAnInnerColumnTakesTheUnreducedFactor()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate(False, 0, position)
            position.Loads.DynamicLoad.VEdMax(Pointload.kN) = 10
            position.Loads.DynamicLoad.VEdMin(Pointload.kN) = 5
            position.Loads.DynamicLoad.dynLoadIncreasePercent = 20
            calculation.Start()

            ' Unit case 1 (fall1) takes the basis DIN 1045-1: beta_dyn,red = beta_dyn = 1 + 20 / 100.
            Dim results = DirectCast(DirectCast(position.Results, ETADCalculationResult).StaticResults, ETACalculationResult)
            Assert.Equal(1.2, results.BetaDynRed, 6)
        End Sub

        <Fact>
        Public Sub DuraShearHeadRunsInTheVariantsCalculation()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate(False, 0, position)
            ' A DURA steel shear head wraps the ETAD kernel calculation in variants, which the
            ' provider refreshes like every other strategy.
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead
            calculation.Start()

            ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d.
            Dim vRdc = 0.12 * (1 + Math.Sqrt(200 / 210.0)) * (1.0 * 30) ^ (1 / 3) * 210
            Dim u1 = 4 * 400 + 2 * Math.PI * 2 * 210
            Assert.IsType(Of ETAVariantsCalculation)(calculation.CalculationStrategy)
            Assert.True(calculation.Status.OK)
            Assert.Equal(vRdc * u1 / 1000, Assert.IsType(Of ETACalculationResult)(position.Results).VRdCt, 3)
        End Sub

    End Class

End Namespace
