Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOPerimeterTests

    ''' <summary>
    ''' The perimeter service as the program loads it, asked by the kernel calculation of the
    ''' program's calculation service; the position is the view controller's model: a column a x b
    ''' mm in a slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, VEd = 225 kN.
    ''' </summary>
    Public Class PerimeterTests

        Private Shared Function Services() As ApplicationServices
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                              GetType(PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Return app
        End Function

        ''' <summary>The position calculated to the design code by the program's calculation service.</summary>
        Private Shared Function Calculate(app As ApplicationServices, designCode As String, unitCase As Integer, a As Double, b As Double,
                                          Optional art As SOLRITO.Contracts.EnumDictionary.HDBArt = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er) As ICalculationService
            Dim p = Position(app)
            p.Common.UnitCase = unitCase
            ' Sides as given: with the automatic influence width case 8 derives a from d.
            p.Geometry.Column.IsAutoInfluence = False
            p.Geometry.Column.a(Linear.mm) = a : p.Geometry.Column.b(Linear.mm) = b
            p.Geometry.Slab.h(Linear.mm) = 250 : p.Geometry.Slab.dm(Linear.mm) = 210 : p.Geometry.Slab.DmY(Linear.mm) = 210
            p.Geometry.Slab.Concrete = "C30/37"
            p.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(p.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            p.Loads.StaticLoad.VEd(Pointload.kN) = 225
            p.Arrangement.Art = art
            p.Common.DesignCode = designCode
            Dim calculation = DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService)
            calculation.Start()
            Return calculation
        End Function

        ''' <summary>The kernel calculation the service holds, or the variant it selected.</summary>
        Private Shared Function Kernel(calculation As ICalculationService) As DesignCodeMethodBase
            Dim variants = TryCast(calculation.CalculationStrategy, IDesignCodeVariantsCalculation)
            Return DirectCast(If(variants Is Nothing, calculation.CalculationStrategy, variants.SelectedVariant), DesignCodeMethodBase)
        End Function

        ''' <summary>A 400 x 400 mm opening 1300..1700 mm right of the column centre.</summary>
        Private Shared Function Opening() As Opening
            Dim result As New Opening
            result.xs(Linear.mm) = 1500 : result.ys(Linear.mm) = 0 : result.dx(Linear.mm) = 400 : result.dy(Linear.mm) = 400
            Return result
        End Function

        Private Shared Function Position(app As ApplicationServices) As HDBPosition
            Return DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
        End Function

        Private Shared Function Ucrit(app As ApplicationServices) As SOLRITO.Contracts.IPerimeter
            Return DirectCast(app.GetService(GetType(IPerimeterService)), IPerimeterService)("ucrit")
        End Function

        <Fact>
        Public Sub ValidationAfterAChangeToEtaReadsTheEtaKernelsPerimeter()
            ' The services as the program finds them in its folder; an ETAD position opened into
            ' the project, not calculated, set to EC2D.
            Dim app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            Dim opened As New HDBPosition With {.Text = "1"}
            opened.Common.DesignCode = "ETAD"
            opened.Geometry.Column.a(Linear.mm) = 350 : opened.Geometry.Column.b(Linear.mm) = 450
            DirectCast(app.GetService(GetType(IDataElementService)), IDataElementService).Add(opened)
            Dim p = Position(app)
            p.Common.DesignCode = "EC2D"
            p.Common.DesignCode = "ETA"
            p.Geometry.Slab.Concrete = "C35/45"

            ' The ETA kernel limits neither side (a1 = a, b1 = min(2 a, 6 d - a1, b) = b).
            Assert.IsType(Of ETACalculation)(DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService).CalculationStrategy)
            Assert.False(DirectCast(app.GetService(GetType(IPerimeterService)), IPerimeterService).PerimeterCalculation.bIsBladeColumn)
            Assert.True(DirectCast(app.GetService(GetType(IValidationService)), IValidationService).IsSuccess)
        End Sub

        <Fact>
        Public Sub UcritOfARectangularColumnWithAndWithoutAnOpening()
            Dim app = Services()
            Dim c = Kernel(Calculate(app, "DIN 1045-1", 1, 400, 300))

            ' Inner column: four sides at 1.5 d = 315 mm joined by quarter arcs, as the kernel's own ucrit.
            Dim gross = 2 * (400 + 300) + 2 * Math.PI * 315
            Assert.Equal(gross, Ucrit(app).Net.length(Linear.mm), 6)
            Assert.Equal(c.ucrit, Ucrit(app).Gross.length(Linear.mm), 6)

            ' The opening shades the right side (x = 515) between the tangents to its near corners:
            ' |y| <= 515 * 200 / 1300.
            Position(app).Geometry.OpeningsList.Add(Opening())

            Assert.Equal(gross, Ucrit(app).Gross.length(Linear.mm), 6)
            Assert.Equal(gross - 2 * 515 * 200 / 1300.0, Ucrit(app).Net.length(Linear.mm), 2)
            Assert.Equal(gross - 2 * 515 * 200 / 1300.0, Ucrit(app).length(Linear.mm), 2)
        End Sub

        <Fact>
        Public Sub AnOpeningInsideTheColumnLeavesTheCutOfTheNextOpening()
            ' A round pipe of 100 mm at the column centre has no tangents from it and cuts nothing;
            ' the opening after it still shades the right side as on its own.
            Dim app = Services()
            Calculate(app, "DIN 1045-1", 1, 400, 300)
            Dim pipe As New Opening
            pipe.xs(Linear.mm) = 0 : pipe.ys(Linear.mm) = 0 : pipe.dx(Linear.mm) = 100 : pipe.dy(Linear.mm) = 0
            Position(app).Geometry.OpeningsList.Add(pipe)
            Position(app).Geometry.OpeningsList.Add(Opening())

            Assert.Equal(2 * (400 + 300) + 2 * Math.PI * 315 - 2 * 515 * 200 / 1300.0, Ucrit(app).Net.length(Linear.mm), 2)
        End Sub

        <Fact>
        Public Sub Ec2CornerColumnAtItsNearEdgeGetsTheEdgeShape()
            ' Corner column (case 4) with c = 0 and e = 2000 mm: the edge perimeter b + 2 (a + c) + pi ls
            ' (ls = 2 d = 420) is the shortest, so the kernel takes the edge with c and the drawn ucrit
            ' is that three-sided shape, not the corner one.
            Dim app = Services()
            Position(app).Geometry.Column.c(Linear.mm) = 0 : Position(app).Geometry.Column.e(Linear.mm) = 2000
            Dim c = Kernel(Calculate(app, "EC2D", 4, 400, 300))

            Assert.Equal(SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterColumnC, c.GetInnerPerimeterType())
            Assert.Equal(300 + 2 * 400 + Math.PI * 420, Ucrit(app).Net.length(Linear.mm), 6)
        End Sub

        <Fact>
        Public Sub Sia262CornerPerimeterTakesA0InsteadOfTheSide()
            ' Default corner shape (case 8): quarter arc of radius ls and two legs of the full side a.
            Dim din = Services()
            Calculate(din, "DIN 1045-1", 8, 600, 600)
            Assert.IsType(Of PerimeterCalculation)(DirectCast(din.GetService(GetType(IPerimeterService)), IPerimeterService).PerimeterCalculation)
            Assert.Equal(2 * 600 + Math.PI / 2 * 315, Ucrit(din).Net.length(Linear.mm), 6)

            ' SIA 262: the legs are a0 of the SIA calculation, for the same ls. Case 8 takes
            ' a0 = sqrt(2 Anom) + d with Anom = VEd / fcd = 225000 / 20: a0 = 150 + 210 = 360 mm.
            Dim sia = Services()
            Dim c = DirectCast(Kernel(Calculate(sia, "SIA 262", 8, 600, 600)), HDB974.SIA262Calculation)
            Dim service = DirectCast(sia.GetService(GetType(IPerimeterService)), IPerimeterService)
            Assert.IsType(Of PerimeterCalculationSIA262)(service.PerimeterCalculation)
            service.PerimeterCalculation.SetUiPerimeter("ucrit", 315, True)
            Assert.Equal(360, c.a0, 6)
            Assert.Equal(2 * 360 + Math.PI / 2 * 315, Ucrit(sia).Net.length(Linear.mm), 6)
        End Sub

        <Fact>
        Public Sub HdbZPerimeterIsBuiltByTheStrategiesOfItsModel()
            ' An HDB-Z calculation offers only its perimeter model, with the opening of the position.
            Dim app = Services()
            Position(app).Geometry.OpeningsList.Add(Opening())
            Calculate(app, "ETA", 1, 400, 300, SOLRITO.Contracts.EnumDictionary.HDBArt.HDBZ)
            Dim service = DirectCast(app.GetService(GetType(IPerimeterService)), IPerimeterService)
            Assert.IsType(Of PerimeterCalculationAngledEdge)(service.PerimeterCalculation)

            ' The right side lies at x = 200 + 420.
            service.PerimeterCalculation.SetUcritPerimeter(420)

            Dim gross = 2 * (400 + 300) + 2 * Math.PI * 420
            Assert.Equal(gross, service("ucrit").Gross.length(Linear.mm), 6)
            Assert.Equal(gross - 2 * 620 * 200 / 1300.0, service("ucrit").Net.length(Linear.mm), 6)
        End Sub

    End Class

End Namespace
