Imports SellaVia.Measurement
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter
Imports SOLRITO.Perimeter.Contracs
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOPerimeterTests

    ''' <summary>
    ''' The perimeter service as the program loads it, asked by a kernel calculation that the
    ''' calculation service hands out; the position is the view controller's model.
    ''' </summary>
    Public Class PerimeterTests

        Private Shared Function Services() As ApplicationServices
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(PerimeterService).Assembly})
            Return app
        End Function

        ''' <summary>Column a x b mm, d = 210 mm, calculated by the given kernel; then Refresh builds ucrit.</summary>
        Private Shared Function Calculate(app As ApplicationServices, make As Func(Of CalculationKernelServices, DesignCodeMethodBase), designCode As String, unitCase As Integer, a As Double, b As Double) As DesignCodeMethodBase
            Dim kernel As New CalculationKernelServices(app)
            Dim calculation = make(kernel)
            app.AddService(SOLRITOResultsTests.KernelResult.Create(Of ICalculationService)(New Dictionary(Of String, Object) From {{"CalculationStrategy", calculation}}))
            Position(app).Common.DesignCode = designCode

            Dim column = kernel.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            column.Fall = "fall" & unitCase : column.d = a / 10 : column.b = b / 10
            Dim slab = kernel.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            slab.d0 = 25 : slab.hm = 21 : slab.mue = 1.0 : slab.beton = "C30/37"
            With calculation
                .Clear()
                .UnitCase = unitCase : .h = 250 : .dm = 210 : .a = a : .b = b
                .VEd = 400000 : .beta = 5
                .RhoProvider = New rhoSimple()
                .roh = 1.0 : .roh_crit = 1.0
                .Beton = "C30/37"
                .WithHDB = True
                .HDBArt = EnumDictionary.eHDBArt.HDB2er3er
                .Set_select_ds(True, True, True, True, True, True, False, True)
                .Start()
                .Refresh()
            End With
            Return calculation
        End Function

        Private Shared Function Position(app As ApplicationServices) As HDBPosition
            Return DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
        End Function

        Private Shared Function Ucrit(app As ApplicationServices) As SOLRITO.Contracts.IPerimeter
            Return DirectCast(app.GetService(GetType(IPerimeterService)), IPerimeterService)("ucrit")
        End Function

        <Fact>
        Public Sub UcritOfARectangularColumnWithAndWithoutAnOpening()
            Dim app = Services()
            Dim c = Calculate(app, Function(k) New DIN1045_1Calculation(app, k), "DIN 1045-1", 1, 400, 300)

            ' Inner column: four sides at 1.5 d = 315 mm joined by quarter arcs, as the kernel's own ucrit.
            Dim gross = 2 * (400 + 300) + 2 * Math.PI * 315
            Assert.Equal(gross, Ucrit(app).Net.length(Linear.mm), 6)
            Assert.Equal(c.ucrit, Ucrit(app).Gross.length(Linear.mm), 6)

            ' A 400 x 400 opening 1300..1700 mm right of the centre shades the right side (x = 515)
            ' between the tangents to its near corners: |y| <= 515 * 200 / 1300.
            Dim opening As New Opening
            opening.xs(Linear.mm) = 1500 : opening.ys(Linear.mm) = 0 : opening.dx(Linear.mm) = 400 : opening.dy(Linear.mm) = 400
            Position(app).Geometry.OpeningsList.Add(opening)
            c.Refresh()

            Assert.Equal(gross, Ucrit(app).Gross.length(Linear.mm), 6)
            Assert.Equal(gross - 2 * 515 * 200 / 1300.0, Ucrit(app).Net.length(Linear.mm), 2)
            Assert.Equal(gross - 2 * 515 * 200 / 1300.0, Ucrit(app).length(Linear.mm), 2)
        End Sub

        <Fact>
        Public Sub Sia262CornerPerimeterTakesA0InsteadOfTheSide()
            ' Default corner shape (case 8): quarter arc of radius ls and two legs of the full side a.
            Dim din = Services()
            Calculate(din, Function(k) New DIN1045_1Calculation(din, k), "DIN 1045-1", 8, 600, 600)
            Assert.IsType(Of PerimeterCalculation)(DirectCast(din.GetService(GetType(IPerimeterService)), IPerimeterService).PerimeterCalculation)
            Assert.Equal(2 * 600 + Math.PI / 2 * 315, Ucrit(din).Net.length(Linear.mm), 6)

            ' SIA 262: the legs are a0 of the SIA calculation, for the same ls. Case 8 takes
            ' a0 = sqrt(2 Anom) + d with Anom = VEd / fcd = 400000 / 20: a0 = 200 + 210 = 410 mm.
            Dim sia = Services()
            Dim c = DirectCast(Calculate(sia, Function(k) New HDB974.SIA262Calculation(sia, k), "SIA 262", 8, 600, 600), HDB974.SIA262Calculation)
            Dim service = DirectCast(sia.GetService(GetType(IPerimeterService)), IPerimeterService)
            Assert.IsType(Of PerimeterCalculationSIA262)(service.PerimeterCalculation)
            service.PerimeterCalculation.SetUiPerimeter("ucrit", 315, True)
            Assert.Equal(410, c.a0, 6)
            Assert.Equal(2 * 410 + Math.PI / 2 * 315, Ucrit(sia).Net.length(Linear.mm), 6)
        End Sub

        ''' <summary>A calculation that offers only its perimeter model, as the HDB-Z calculations do.</summary>
        Private Class ModelCalculation
            Implements ICalculationStrategy, IModelForCalculationOfPerimeter

            Public Property PerimeterModel As IPerimeterModel Implements IModelForCalculationOfPerimeter.PerimeterModel
            Public ReadOnly Property Status As IStatus Implements ICalculationStrategy.Status
            Public Sub Start() Implements ICalculationStrategy.Start
            End Sub
            Public Sub Refresh() Implements ICalculationStrategy.Refresh
            End Sub
            Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
                Return Nothing
            End Function
        End Class

        <Fact>
        Public Sub PerimeterModelIsBuiltByTheStrategiesOfItsColumn()
            Dim app = Services()
            Dim model As New RectangleModel(400, 300)
            app.AddService(SOLRITOResultsTests.KernelResult.Create(Of ICalculationService)(New Dictionary(Of String, Object) From {{"CalculationStrategy", New ModelCalculation With {.PerimeterModel = model}}}))
            Dim service = DirectCast(app.GetService(GetType(IPerimeterService)), IPerimeterService)
            Assert.IsType(Of PerimeterCalculationAngledEdge)(service.PerimeterCalculation)

            ' The same opening as above, now in the model; the right side lies at x = 200 + 420.
            model.Openings.Add(New OpeningModel With {.Center = New SellaVia.Math.Vector2D(1500, 0), .dx = 400, .dy = 400})
            service.PerimeterCalculation.SetUcritPerimeter(420)

            Dim gross = 2 * (400 + 300) + 2 * Math.PI * 420
            Assert.Equal(gross, service("ucrit").Gross.length(Linear.mm), 6)
            Assert.Equal(gross - 2 * 620 * 200 / 1300.0, service("ucrit").Net.length(Linear.mm), 6)
        End Sub

    End Class

End Namespace
