Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOCalculationTests

    ''' <summary>
    ''' The calculation service as the commands find it in the program's container, on an inner
    ''' square column 400 x 400 mm in a slab h = 250 mm, d = 210 mm, C30/37, rho = 1.0 %, load
    ''' increase 5 % (the inputs of the kernel tests).
    ''' </summary>
    Public Class CalculationServiceTests

        Private Shared Function NewCalculation(designCode As String, vEd As Double, ByRef position As HDBPosition) As ICalculationService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation"), Reflection.Assembly.Load("SOLRITOSteelShearHead")})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = 1
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250
            position.Geometry.Slab.dm(Linear.mm) = 210
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            position.Loads.StaticLoad.LoadIncreasePercent = 5
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = designCode
            Return DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
        End Function

        ''' <summary>A column 350 x 450 mm in a slab h = 280 mm, d = 235 mm, C35/45, rho = 0.8 %.</summary>
        Private Shared Sub EnterColumn350x450(position As HDBPosition)
            position.Geometry.Column.a(Linear.mm) = 350
            position.Geometry.Column.b(Linear.mm) = 450
            position.Geometry.Slab.h(Linear.mm) = 280
            position.Geometry.Slab.dm(Linear.mm) = 235
            position.Geometry.Slab.Concrete = "C35/45"
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 0.8
        End Sub

        <Fact>
        Public Sub Ec2PositionIsCalculatedAndGetsItsResults()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("EC2FRA", 400, position)
            calculation.Start()

            ' vRd,c = 0.18/1.5 k (rho fck)^(1/3) d with k = 1 + sqrt(200/d); u1 = 4 a + 2 pi 2 d.
            Dim vRdc = 0.12 * (1 + Math.Sqrt(200 / 210.0)) * (1.0 * 30) ^ (1 / 3) * 210
            Dim u1 = 4 * 400 + 2 * Math.PI * 2 * 210
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results)
            Assert.Equal(0, results.ErrorID)
            ' Results are shown in kN: 1.05 * 400 kN stays below VRd,c.
            Assert.Equal(vRdc * u1 / 1000, results.VRdCt, 3)
            Assert.False(results.IsReinforcementRequired)
        End Sub

        <Fact>
        Public Sub SwePositionTakesItsResistanceFromTheSlabLoad()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("SWE", 300, position)
            ' 1.0 % lies above the SWE maximum 25 fcd / fyd = 0.98 %; sigma0 = 20 kN/m2.
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 0.5
            position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 20
            calculation.Start()

            ' Safety class 3: fst = fyk / (1.15 1.2), fcc = 29 / 1.8; B_id = 2/pi (a + b); the moment
            ' zero points lie c = sqrt(VEd / sigma0) / 2 apart, rs >= c/2 gives alpha = 1 and
            ' zeta = 1.6 - d/1000 + 0.15; VRd = 0.54 zeta alpha fv1,id d pi (B_id + d).
            Dim fst = 500 / (1.15 * 1.2)
            Dim k = 1 / (0.57 + 0.43 * (29 / 1.8 / 13) * Math.Sqrt(400 / fst))
            Dim bId = 2 / Math.PI * 800
            Dim c = 0.5 * Math.Sqrt(300000 / 0.02)
            Dim fv1Id = 2 * 0.005 * fst / ((1 + bId / 210) * (1 - bId / c)) * (3 + 2 * k * 0.5) / (3 + 3 * k * 0.5)
            Dim results = Assert.IsType(Of SOLRITO.Results.SWECalculationResult)(position.Results)
            Assert.True(calculation.Status.OK)
            Assert.Equal(0.54 * 1.54 * fv1Id * 210 * Math.PI * (bId + 210) / 1000, results.VRdBHB, 6)
            Assert.False(results.IsReinforcementRequired)

            ' 440 kN under sigma0 = 10 kN/m2 lies above VRd and below VRd,max: studs are needed.
            position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 10
            position.Loads.StaticLoad.VEd(Pointload.kN) = 440
            calculation.Start()

            results = Assert.IsType(Of SOLRITO.Results.SWECalculationResult)(position.Results)
            Assert.True(calculation.Status.OK)
            Assert.True(results.IsReinforcementRequired)
            Assert.True(results.AnchorCount16 > 0)
        End Sub

        <Fact>
        Public Sub GroundSlabTakesSigma0AsSoilPressure()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("EC2FRA", 400, position)
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            position.Loads.StaticLoad.Sigma0(Distributedload.kN_m2) = 200
            calculation.Start()

            ' Under a ground slab sigma0 is soil pressure and is deducted over the critical area
            ' for the stud design; under a cast-in-situ slab it is live load and nothing is.
            Dim groundSlab = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results).VEd_BetaFak_VRdsy
            position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.CastInSituSlab
            calculation.Start()
            Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results)
            Assert.Equal(results.VEdBetaFactorA0, results.VEd_BetaFak_VRdsy, 9)
            Assert.True(groundSlab < results.VEd_BetaFak_VRdsy - 0.0001)
        End Sub

        <Fact>
        Public Sub ClearRemovesTheResults()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("EC2FRA", 400, position)
            calculation.Start()
            Assert.NotNull(position.Results)

            calculation.Clear()

            Assert.Null(position.Results)
        End Sub

        <Fact>
        Public Sub UnknownDesignCodeEndsInTheErrorStatus()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("XYZ", 400, position)
            calculation.Start()

            ' No kernel class belongs to the code: the service's own status, not OK, and no results.
            Assert.IsType(Of SOLRITO.Calculation.Status)(calculation.Status)
            Assert.False(calculation.Status.OK)
            Assert.Null(position.Results)
        End Sub

        <Fact>
        Public Sub AnsweredRequestIsAppliedToThePositionAndTheRunRepeated()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("DIN 1045-1", 400, position)
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 0.1
            Dim asked As IParameterRequest(Of YesNoRequest) = Nothing
            AddHandler calculation.Requesting, Sub(sender, e)
                                                   asked = DirectCast(e.Request, IParameterRequest(Of YesNoRequest))
                                                   asked.Answer = YesNoRequest.Yes
                                               End Sub

            calculation.Start()

            ' 0.1 % is below the minimum for the minimum moments: Yes takes that minimum as the
            ' ratio of the position, and the repeated run passes.
            Assert.Equal("RohGreaterEqualMinRoh", asked.ID)
            Assert.Equal(asked.Params("min_roh_M"), position.Geometry.Slab.RhoProvider.GetRoh())
            Assert.True(asked.Params("min_roh_M") > 0.1)
            Assert.True(calculation.Status.OK)
            Assert.IsType(Of SOLRITO.Results.DIN10451CalculationResult)(position.Results)
        End Sub

        <Fact>
        Public Sub HdbsPositionIsCalculatedOnBothSides()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("EC2D", 0, position)
            ' A 200 mm static height slab of C30/37 over a 300 mm wall, beff = 1 m, 10 kN/m2 on both
            ' sides and 150 kN/m (left) and 200 kN/m (right) at the support.
            position.Common.UnitCase = EUnitCase.VectorBased
            position.Common.SupportType = SOLRITO.Contracts.HDBS.ESupportType.IntermediatesSupports
            Dim hdbs As SOLRITO.Contracts.HDBS.IPositionHDBS = position
            hdbs.Geometry.Slab.H(Linear.mm) = 250
            hdbs.Geometry.Slab.D(Linear.mm) = 200
            hdbs.Geometry.Support.T(Linear.mm) = 300
            hdbs.Material.Concrete = "C30/37"
            hdbs.Material.RhoL = 1.0
            hdbs.Material.GrainSize(Linear.mm) = 32
            hdbs.Loads.Left.VEd(Lineload.kN_m) = 150
            hdbs.Loads.Right.VEd(Lineload.kN_m) = 200
            hdbs.Loads.Left.DistributedGdQd(Distributedload.kN_m2) = 10
            hdbs.Loads.Right.DistributedGdQd(Distributedload.kN_m2) = 10

            calculation.Start()

            ' VRd,c = 0.15 / 1.5 k (rho fck)^(1/3) d beff with k = 2, shown in kN.
            Dim vRdc = 0.1 * 2 * (1.0 * 30) ^ (1 / 3) * 200
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of SOLRITO.Results.EC2CalculationResultHDBS)(position.Results)
            Assert.Equal(vRdc, results.Left.VRdc, 3)
            Assert.Equal(vRdc, results.Right.VRdc, 3)
        End Sub

        <Fact>
        Public Sub NewPositionSwitchedToHdbZAndBackBeforeADesignCodeIsCalculatedOnceOneIsChosen()
            Dim position As HDBPosition = Nothing
            ' The first position of the program has no design code until one is chosen.
            Dim calculation = NewCalculation("", 400, position)
            position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er

            ' Back on HDB there is no kernel calculation yet; the code chosen then gets one.
            Assert.Null(calculation.CalculationStrategy)
            position.Common.DesignCode = "EC2FRA"
            calculation.Start()

            Assert.True(calculation.Status.OK)
            Assert.IsType(Of SOLRITO.Results.EC2CalculationResult)(position.Results)
        End Sub

        <Fact>
        Public Sub EtaStudResistanceCoversTheLoadItsDiameterWasChosenFor()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("ETA", 1000, position)
            EnterColumn350x450(position)
            calculation.Start()

            ' The diameter is chosen so that two bars per rail carry beta VEd nue / fyd; VRd,sy counts
            ' those two: 2 pi 16^2 / 4 * 500 / 1.15 * rails / nue, nue = 1 + 0.6 (235 - 200) / 600.
            Assert.True(calculation.Status.OK)
            Dim results = Assert.IsType(Of SOLRITO.Results.ETACalculationResult)(position.Results)
            Dim kernel = DirectCast(calculation.CalculationStrategy, SOLRITO.Calculation.Kernel.ETACalculation)
            Assert.Equal("SOLRITO-16/225-2/320", results.TypeIn)
            Assert.Equal(2 * Math.PI * 16 ^ 2 / 4 * 500 / 1.15 * kernel.Elementanzahl / 1.035 / 1000, results.VRdSy, 6)
            Assert.True(results.VRdSy >= results.VEdBetaFactor)
        End Sub

        <Fact>
        Public Sub Sia2622013OkRunGivesItsRotationAndResistanceAsNumbers()
            Dim position As HDBPosition = Nothing
            Dim calculation = NewCalculation("SIA 262:2013", 500, position)
            EnterColumn350x450(position)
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
            Dim results = Assert.IsType(Of SOLRITO.Results.SIA2622013CalculationResult)(position.Results)
            Dim kernel = DirectCast(DirectCast(calculation.CalculationStrategy, SOLRITO.Calculation.Kernel.IDesignCodeVariantsCalculation).SelectedVariant, SOLRITO.Calculation.Kernel.SIA2622013Calculation)
            Assert.False(Double.IsNaN(results.kr_VRdc) OrElse Double.IsNaN(results.Psi_x))
            Assert.Equal(0.22 * 6000, kernel.rs_x, 9)
            Assert.Equal(1 / (0.45 + 0.18 * results.Psi_x * 235 * 1.5), results.kr_VRdc, 9)
            Assert.Equal(results.kr_VRdc * results.TauCd * kernel.Dv * kernel.UCrit * 0.9 / 1000, results.VRdc(0), 3)
        End Sub

    End Class

End Namespace
