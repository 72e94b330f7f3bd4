Imports System.Globalization
Imports SellaVia.Measurement
Imports SellaVia.TestWriter.Contracts
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOTestWriterTests

    ''' <summary>
    ''' The test writer (039) with the calculation services, loaded as the program loads its services;
    ''' an inner square column 400 x 400 mm in a slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %,
    ''' 400 kN, calculated under the design code. (It runs through 005's calculation service, which
    ''' the C# test project's program container does not expect: it runs with the calculation tests.)
    ''' </summary>
    Public Class TestWriterServiceTests

        ' vRd,c = 0.18/1.5 kappa (rho fck)^(1/3) d with kappa = 1 + sqrt(200/d), in N/mm.
        Private Shared ReadOnly vRdc As Double = 0.12 * (1 + Math.Sqrt(200 / 210.0)) * (1.0 * 30) ^ (1 / 3) * 210

        ''' <summary>The lines of the test method written after the calculation; written counts the WriteTest events; a sigma0 [kN/m²] makes the slab a bottom plate with that soil pressure; setUp changes the position further.</summary>
        Private Shared Function WriteTest(designCode As String, art As EnumDictionary.HDBArt, ByRef written As Integer, Optional sigma0 As Double = 0, Optional setUp As Action(Of HDBPosition) = Nothing) As String()
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, GetType(SOLRITO.TestWriter.TestWriterService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 400
            position.Arrangement.Art = art
            position.Common.DesignCode = designCode
            If sigma0 > 0 Then
                position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
                position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = sigma0
            End If
            If setUp IsNot Nothing Then setUp(position)
            Dim writer = DirectCast(services.GetService(GetType(ITestWriterService)), ITestWriterService)
            Dim count = 0
            AddHandler writer.WriteTest, Sub(sender, e) count += 1

            DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService).Start()

            written = count
            Return writer.GetTest().Split({Environment.NewLine}, StringSplitOptions.None)
        End Function

        ''' <summary>The expected value of the line that asserts the member.</summary>
        Private Shared Function Expected(test As String(), member As String) As Double
            Dim line = test.Single(Function(l) l.Contains(member & ","))
            Return Double.Parse(line.Substring(16, line.IndexOf(","c) - 16), CultureInfo.InvariantCulture)
        End Function

        <Theory>
        <InlineData("ETA")>
        <InlineData("EC2FRA")>
        Public Sub CalculatedPositionGetsItsTestMethod(designCode As String)
            Dim written As Integer
            Dim test = WriteTest(designCode, EnumDictionary.HDBArt.HDB2er3er, written)

            Assert.Equal(1, written)
            Assert.Contains($"Pos.Common.DesignCode = ""{designCode}""", test)
            Assert.Contains("Pos.Geometry.Column.a(Linear.cm) = 40", test)
            Assert.Contains("Pos.Geometry.Slab.dm(Linear.cm) = 21", test)
            Assert.Contains("Pos.Geometry.Slab.Concrete = ""C30/37""", test)
            Assert.Contains("Pos.Loads.StaticLoad.VEd(PointLoad.kN) = 400", test)
            Assert.Contains("roh.Rho = 1", test)
            Assert.Equal(vRdc, Expected(test, ".vRd_ct_m_crit"), 6)
        End Sub

        <Fact>
        Public Sub HdbZPositionGetsTheValuesOfItsCalculation()
            Dim written As Integer
            Dim test = WriteTest("ETA", EnumDictionary.HDBArt.HDBZ, written)

            ' The HDB-Z calculation (050) is asserted, with VRd,c on its u1 = 4 a + 2 pi 1.5 d in kN.
            Assert.Contains("Pos.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDBZ", test)
            Assert.Contains("Dim strategy = CType(Calculation.CalculationStrategy, HdbZ.Calculation.ETA.CalculationEU)", test)
            Assert.Equal(vRdc * (4 * 400 + 2 * Math.PI * 1.5 * 210) / 1000, Expected(test, "strategy.VRdc / 1000"), 6)
        End Sub

        <Fact>
        Public Sub GroundSlabTestHoldsItsSoilPressure()
            Dim written As Integer
            Dim test = WriteTest("ETA", EnumDictionary.HDBArt.HDB2er3er, written, 150)

            ' sigma0 = 150 kN/m² is written as input and asserted as SIGMA_0 [N/mm²] * 1000, with Acrit
            ' = a b + 2 d (a + b) + pi d² of the inner column in cm².
            Assert.Contains("Pos.Geometry.Slab.SlabType = SOLRITO.Contracts.EnumDictionary.SlabTyp.BottomPlate 'Bodenplatte", test)
            Assert.Contains("Pos.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 150", test)
            Assert.Equal(150, Expected(test, "strategy.SIGMA_0 * 1000"), 6)
            Assert.Equal((400 * 400 + 2 * 210 * 800 + Math.PI * 210 ^ 2) / 100, Expected(test, "strategy.Acrit / 100"), 6)
        End Sub

        <Fact>
        Public Sub SingleFoundationTestHoldsItsFoundationDimensions()
            Dim written As Integer
            Dim test = WriteTest("SIA 262:2013", EnumDictionary.HDBArt.HDB2er3er, written,
                                 setUp:=Sub(p)
                                            p.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation
                                            p.Geometry.Slab.SingleFoundationLX(Linear.mm) = 2000
                                            p.Geometry.Slab.SingleFoundationLY(Linear.mm) = 2500
                                            p.Loads.StaticLoad.IsSigma0Auto = True
                                        End Sub)

            ' SIA 262:2013 takes lx, ly of a single foundation from its dimensions: the test written
            ' sets them (in cm) and IsSigma0Auto, and asserts the kernel's lx, ly in mm.
            Assert.Contains("Pos.Geometry.Slab.SingleFoundationLX(Linear.cm) = 200", test)
            Assert.Contains("Pos.Geometry.Slab.SingleFoundationLY(Linear.cm) = 250", test)
            Assert.Contains("Pos.Loads.StaticLoad.IsSigma0Auto = True", test)
            Assert.Equal(2000, Expected(test, "SIA262.lx"), 6)
            Assert.Equal(2500, Expected(test, "SIA262.ly"), 6)
        End Sub

    End Class

End Namespace
