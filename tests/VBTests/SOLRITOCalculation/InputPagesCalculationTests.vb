Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.ViewModel
Imports Xunit

Namespace SOLRITOCalculationTests

    ''' <summary>
    ''' A position entered as 043's input pages enter it, through the view models their controls
    ''' are bound to (041), in the units the pages show (slab mm, loads kN), then calculated by the
    ''' program's calculation service. The view models find the services in the program's
    ''' container; in the C# test project that container holds no calculation service, whose hooks
    ''' the tests there do not expect: this test runs here.
    ''' </summary>
    Public Class InputPagesCalculationTests

        ''' <summary>An inner column 400 x 400 mm to EC2FRA, the program's model.</summary>
        Private Shared Function NewPosition() As HDBPosition
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
            Dim position As New HDBPosition()
            position.Common.UnitCase = 1
            position.Common.DesignCode = "EC2FRA"
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            ApplicationServices.getSingletonService(Of IViewController)().Model = position
            DirectCast(ApplicationServices.getSingletonService(Of IDesignCodeService)(), SellaVia.Common.IDesignCodeService).SetCodeAsString("EC2FRA")
            Return position
        End Function

        ''' <summary>
        ''' The position of NewPosition, h = 270, d = 230 mm, C30/37, VEd = 500 kN, its reinforcement
        ''' typed on the option page that the input option puts into the material page's frame (made
        ''' by enter), calculated with each request answered as the kernel proposes (its first option,
        ''' the dialog's default). Gives the IDs asked; a request asked a second time is cancelled, so
        ''' that a run that would ask without end ends.
        ''' </summary>
        Private Shared Function CalculateBelowTheMinimum(inputOption As EInputOptionsReinforcement, enter As Func(Of ViewModelBase)) As List(Of String)
            NewPosition()
            Dim slab As New GeometrySlabViewModel()
            Dim material As New MaterialViewModel()
            Dim loads As New StaticLoadsViewModel()
            slab.h_Value = "270"
            slab.co_Value = "30"
            slab.Concrete_Value = "C30/37"
            slab.dm_Value = "230"
            material.InputOption_Value = inputOption
            Dim page = enter()
            loads.VEd_Value = "500"
            Dim calculation = ApplicationServices.getSingletonService(Of ICalculationService)()
            Dim asked As New List(Of String)
            Dim answer As IRequesting.RequestingEventHandler =
                Sub(sender, e)
                    asked.Add(e.Request.ID)
                    If asked.Count > 1 Then DirectCast(e.Request, IOptionsRequest).Answer = DirectCast(e.Request, IOptionsRequest).Options.Last()
                End Sub
            AddHandler calculation.Requesting, answer
            calculation.Start()
            RemoveHandler calculation.Requesting, answer
            For Each viewModel As ViewModelBase In {slab, material, loads, page}
                viewModel.detach()
            Next
            Assert.True(calculation.Status.OK)
            Return asked
        End Function

        <Fact>
        Public Sub APositionEnteredThroughTheInputPagesIsCalculatedWithItsValues()
            Dim position = NewPosition()
            Dim general As New GeneralInputViewModel()
            Dim slab As New GeometrySlabViewModel()
            Dim material As New MaterialViewModel()
            Dim loads As New StaticLoadsViewModel()

            ' The anchor diameter box offers "auto" and the stud diameters of a cast-in-situ slab
            ' outside the dBase3 mode.
            Assert.Equal({"auto", "12", "14", "16", "20", "25"}, general.AnchorDiameter_List)
            position.Arrangement.AnchorChoice = general.AnchorDiameter_List(2)
            slab.h_Value = "250"
            slab.dm_Value = "210"
            slab.co_Value = "30"
            slab.cu_Value = "30"
            slab.Concrete_Value = "C30/37"
            material.SteelGrade_Value = ESteelGrad.B500
            material.InputOption_Value = EInputOptionsReinforcement.Ratio
            slab.Rho_Value = "0.8"
            loads.VEd_Value = "700"
            loads.LoadIncreasePercent_Value = "5"
            Dim calculation = ApplicationServices.getSingletonService(Of ICalculationService)()
            calculation.Start()
            For Each viewModel As ViewModelBase In {general, slab, material, loads}
                viewModel.detach()
            Next

            Assert.Equal(210, position.Geometry.Slab.dm(Linear.mm), 6)
            Assert.Equal("C30/37", position.Geometry.Slab.Concrete)
            Assert.Equal(700, position.Loads.StaticLoad.VEd(Pointload.kN), 6)
            Assert.Equal("14", position.Arrangement.AnchorChoice)
            Assert.Equal("0.80", slab.Rho_Value)
            ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d.
            Dim vRdc = 0.12 * (1 + Math.Sqrt(200 / 210.0)) * (0.8 * 30) ^ (1 / 3) * 210
            Dim u1 = 4 * 400 + 2 * Math.PI * 2 * 210
            Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results)
            Assert.True(calculation.Status.OK)
            Assert.Equal(vRdc * u1 / 1000, results.VRdCt, 3)
            ' 1.05 x 700 kN lies above VRd,c: studs are needed.
            Assert.True(results.IsReinforcementRequired)
            Assert.True(results.AnchorCount14 > 0)
        End Sub

        <Fact>
        Public Sub MomentsTypedOnTheStaticLoadsPageReachTheLoadIncrease()
            Dim position = NewPosition()
            Dim slab As New GeometrySlabViewModel()
            Dim loads As New StaticLoadsViewModel()
            slab.dm_Value = "210"
            loads.VEd_Value = "700"
            loads.Mx_Value = "100"
            loads.My_Value = "75"
            slab.detach()
            loads.detach()

            ' Case 1 with a1 = b1 = a = b = 400, h = 2 d = 420, k = 0.6 (LoadIncreaseEC2):
            ' u1 = 2 (a1 + b1) + 2 pi h, W1 = a1 (a - a1/2) + 2 b1 h + a b1 + pi h a + 4 h^2,
            ' beta = 1 + u1 k sqrt(Mx^2 + My^2) / VEd / W1 = 1.251.
            Dim u1 = 1600 + 2 * Math.PI * 420
            Dim w1 = 400 * 200 + 2 * 400 * 420 + 400 * 400 + Math.PI * 420 * 400 + 4 * 420 ^ 2
            Dim beta = 1 + u1 * 0.6 * 125000 / 700 / w1
            Assert.Equal("100", loads.Mx_Value)
            Assert.Equal((beta - 1) * 100, position.Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

        <Fact>
        Public Sub ReinforcementEnteredAsAreasIsCalculatedWithTheRatioItGives()
            Dim position = NewPosition()
            Dim slab As New GeometrySlabViewModel()
            Dim material As New MaterialViewModel()
            Dim loads As New StaticLoadsViewModel()

            slab.h_Value = "300"
            slab.dm_Value = "200"
            slab.Concrete_Value = "C30/37"
            material.InputOption_Value = EInputOptionsReinforcement.Area
            ' The material page's frame now holds the area page (rohoptionareapage.xaml).
            Dim area As New RohOptionAreaViewModel()
            area.ax_Value = "20"
            area.ay_Value = "16"
            slab.dm_Value = "240"
            loads.VEd_Value = "900"
            loads.LoadIncreasePercent_Value = "5"
            Dim calculation = ApplicationServices.getSingletonService(Of ICalculationService)()
            calculation.Start()
            For Each viewModel As ViewModelBase In {slab, material, loads, area}
                viewModel.detach()
            Next

            ' rho = sqrt(asx / (1000 d) x 100 * asy / (1000 d) x 100) %, to 3 places, with the d typed
            ' last in both directions.
            Dim rho = Math.Round(Math.Sqrt(2000 / 240000.0 * 100 * 1600 / 240000.0 * 100), 3)
            Assert.Equal("0.745", area.p_Value)
            Dim vRdc = 0.12 * (1 + Math.Sqrt(200 / 240.0)) * (rho * 30) ^ (1 / 3) * 240
            Dim u1 = 4 * 400 + 2 * Math.PI * 2 * 240
            Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results)
            Assert.True(calculation.Status.OK)
            Assert.Equal(vRdc * u1 / 1000, results.VRdCt, 3)
        End Sub

        ' Case 1: min rho = 0.125 VEd 1.15 / (450 d^2) = 0.302 %, rounded up to 0.31 %, with VEd = 500 kN
        ' and d = 230 mm; as = d min rho = 713 mm2/m, rounded up to 720.

        <Fact>
        Public Sub BarCountsBelowTheMinimumRatioTakeTheCountsTheKernelOffers()
            Dim count As RohOptionCountAndDiameterViewModel = Nothing
            Dim asked = CalculateBelowTheMinimum(EInputOptionsReinforcement.BarCountAndDiameter,
                Function()
                    count = New RohOptionCountAndDiameterViewModel()
                    count.NewBarDiameterX = "12"
                    count.NewBarDiameterY = "10"
                    count.countX_Value = "4"
                    count.countY_Value = "6"
                    Return count
                End Function)

            ' 720 / (pi 12^2 / 4) = 6.4 and 720 / (pi 10^2 / 4) = 9.2 bars, rounded up.
            Assert.Equal({"RhoNxNyOptionsRequestMinRoh"}, asked)
            Assert.Equal("7", count.countX_Value)
            Assert.Equal("10", count.countY_Value)
            ' rho = sqrt(7 pi 36 / 2300 x 10 pi 25 / 2300) %, above the minimum.
            Assert.Equal("0.343", count.p_Value)
        End Sub

        <Fact>
        Public Sub BarSpacingsBelowTheMinimumRatioTakeTheSpacingsTheKernelOffers()
            Dim spacing As RohOptionDistanceAndDiameterViewModel = Nothing
            Dim asked = CalculateBelowTheMinimum(EInputOptionsReinforcement.BarDistanceAndDiameter,
                Function()
                    spacing = New RohOptionDistanceAndDiameterViewModel()
                    spacing.NewBarDiameterX = "14"
                    spacing.NewBarDiameterY = "8"
                    spacing.distanceX_Value = "25"
                    spacing.distanceY_Value = "15"
                    Return spacing
                End Function)

            ' The spacing page shows cm: 1000 / (720 / (pi 14^2 / 4)) = 213.8 and
            ' 1000 / (720 / (pi 8^2 / 4)) = 69.8 mm, rounded down to 10 mm.
            Assert.Equal({"RhoDxDyOptionsRequestMinRoh"}, asked)
            Assert.Equal("21", spacing.distanceX_Value)
            Assert.Equal("6", spacing.distanceY_Value)
            ' rho = sqrt(pi 49 / 210 / 2.3 x pi 16 / 60 / 2.3) %, above the minimum.
            Assert.Equal("0.341", spacing.p_Value)
        End Sub

    End Class

End Namespace
