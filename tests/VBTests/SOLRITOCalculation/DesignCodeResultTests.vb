Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Results
Imports Xunit

Namespace SOLRITOCalculationTests

    ''' <summary>
    ''' Results of the calculation service as the commands find it, on an inner column 350 x 450 mm
    ''' in a slab h = 280 mm, d = 235 mm, C35/45, rho = 0.8 %, stud rails HDB 2er/3er.
    ''' </summary>
    Public Class DesignCodeResultTests

        Private Shared Function Calculate(designCode As String, vEd As Double, ByRef position As HDBPosition) As ICalculationService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation"), Reflection.Assembly.Load("SOLRITOSteelShearHead")})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 350
            position.Geometry.Column.b(Linear.mm) = 450
            position.Geometry.Slab.h(Linear.mm) = 280
            position.Geometry.Slab.dm(Linear.mm) = 235
            position.Geometry.Slab.Concrete = "C35/45"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 0.8
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = designCode
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString(designCode)
            Return DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
        End Function

        <Fact>
        Public Sub EtaStudResistanceCoversTheLoadItsDiameterWasChosenFor()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate("ETA", 1000, position)
            calculation.Start()

            ' The diameter is chosen so that two bars per rail carry beta VEd nue / fyd; VRd,sy counts
            ' those two: 2 pi 16^2 / 4 * 500 / 1.15 * rails / nue, nue = 1 + 0.6 (235 - 200) / 600.
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of ETACalculationResult)(position.Results)
            Dim kernel = DirectCast(calculation.CalculationStrategy, ETACalculation)
            Assert.Equal("SOLRITO-16/225-2/320", results.TypeIn)
            Assert.Equal(2 * Math.PI * 16 ^ 2 / 4 * 500 / 1.15 * kernel.Elementanzahl / 1.035 / 1000, results.VRdSy, 6)
            Assert.True(results.VRdSy >= results.VEdBetaFactor)
        End Sub

        <Fact>
        Public Sub Sia2622013OkRunGivesItsRotationAndResistanceAsNumbers()
            Dim position As HDBPosition = Nothing
            Dim calculation = Calculate("SIA 262:2013", 500, position)
            ' Approximation level 2 takes rs = 0.22 l from the spans, entered on the slab page in
            ' the main length unit (cm); ke = 0.9.
            ApplicationServices.getSingletonService(Of IViewController)().Model = position
            Dim slab As New SOLRITO.ViewModel.GeometrySlabViewModel()
            slab.LX_Value = "600"
            slab.LY_Value = "600"
            position.Loads.StaticLoad.LoadIncreasePercent = 0.9
            calculation.Start()

            ' kr = 1 / (0.45 + 0.18 psi d kg), kg = 48 / (16 + 16); VRd,c = kr tau_cd dv u ke.
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of SIA2622013CalculationResult)(position.Results)
            Dim kernel = DirectCast(DirectCast(calculation.CalculationStrategy, IDesignCodeVariantsCalculation).SelectedVariant, SIA2622013Calculation)
            Assert.False(Double.IsNaN(results.kr_VRdc) OrElse Double.IsNaN(results.Psi_x))
            Assert.Equal(0.22 * 6000, kernel.rs_x, 9)
            Assert.Equal(1 / (0.45 + 0.18 * results.Psi_x * 235 * 1.5), results.kr_VRdc, 9)
            Assert.Equal(results.kr_VRdc * results.TauCd * kernel.Dv * kernel.UCrit * 0.9 / 1000, results.VRdc(0), 3)
        End Sub

    End Class

End Namespace
