Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationTests

    ''' <summary>
    ''' An inner column 400 x 400 mm in a DIN 1045-1 slab h = 250 mm, d = 200 mm, C30/37, rho = 1 %,
    ''' VEd = 600 kN with 10 % load increase: unreinforced it fails, so the calculation asks for the
    ''' DIN 1045-1 options. The answer applied to the position ends the repeated run.
    ''' </summary>
    Public Class DIN1045_1OptionsTests

        Private Shared Function Calculate(ByRef position As HDBPosition) As List(Of String)
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = "DIN 1045-1"
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString("DIN 1045-1")
            Dim calculation = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
            Dim asked As New List(Of String)
            ' No dialog answers: the request keeps its default answer. A repeat without end stops here.
            AddHandler calculation.Requesting, Sub(sender, e)
                                                   Dim options = TryCast(e.Request, IOptionsRequest)
                                                   asked.Add(e.Request.ID & If(options Is Nothing, "", ":" & options.Answer.ID))
                                                   If asked.Count > 3 Then Throw New InvalidOperationException(String.Join(" | ", asked))
                                               End Sub
            calculation.Start()
            Return asked
        End Function

        <Fact>
        Public Sub DefaultAnswerRaisesRhoToTheRequiredRatioAndTheRunEnds()
            Dim position As HDBPosition = Nothing
            Dim asked = Calculate(position)

            ' erf rho = (vEd,crit / (0.14 kappa d))^3 / fck rounded up to 0.01, with kappa = 2,
            ' ucrit = 4 a + 2 pi 1.5 d and vEd,crit = 1.1 * 600 kN / ucrit.
            Dim uCrit = 4 * 400 + 2 * Math.PI * 1.5 * 200
            Dim erfRho = Math.Ceiling((660000 / uCrit / (0.14 * 2 * 200)) ^ 3 / 30 * 100) / 100
            Assert.Equal({"CalculationOptionsDIN1045_1:max_rohDIN"}, asked)
            Assert.Equal(1.29, erfRho, 6)
            Dim results = Assert.IsType(Of SOLRITO.Results.DIN10451CalculationResult)(position.Results)
            Assert.Equal(erfRho, results.Rho, 6)
            Assert.Equal(0.14 * 2 * (erfRho * 30) ^ (1 / 3) * 200 * uCrit / 1000, results.VRdCt, 3)
            Assert.Equal(0, results.ErrorID)
        End Sub

    End Class

End Namespace
