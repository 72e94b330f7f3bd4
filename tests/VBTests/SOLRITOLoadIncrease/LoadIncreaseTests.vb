Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.LoadIncrease
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOLoadIncreaseTests

    ''' <summary>
    ''' The load increase service as the program loads it: the position is the view controller's
    ''' model, the column sizes come from the kernel calculation that the program's calculation
    ''' service holds; a change of the design code makes the service pick its provider. Loads in kN
    ''' and kNm.
    ''' </summary>
    Public Class LoadIncreaseTests

        Private Shared Function Position(app As ApplicationServices) As HDBPosition
            Return DirectCast(DirectCast(app.GetService(GetType(IViewController)), IViewController).Model, HDBPosition)
        End Function

        Private Shared Function Provider(app As ApplicationServices) As ILoadIncreaseProvider
            Return DirectCast(app.GetService(GetType(ILoadIncreaseService)), ILoadIncreaseService).LoadIncreaseProvider
        End Function

        ''' <summary>Square column of side a mm, dm in mm, load 400 kN with the moments Mx, My.</summary>
        Private Shared Function Services(designCode As String, calcOption As ICalcOption, unitCase As Integer, a As Double, dm As Double, mx As Double, my As Double) As ApplicationServices
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(LoadIncreaseService).Assembly})

            Dim p = Position(app)
            p.Loads.StaticLoad.CalcOptions.Add(calcOption)
            p.Common.UnitCase = unitCase
            ' Sides as given: with the automatic influence width case 9 derives b from dm.
            p.Geometry.Column.IsAutoInfluence = False
            p.Geometry.Column.a(Linear.mm) = a : p.Geometry.Column.b(Linear.mm) = a
            p.Geometry.Slab.dm(Linear.mm) = dm
            p.Loads.StaticLoad.VEd(Pointload.kN) = 400
            p.Loads.StaticLoad.IsMoment = True
            p.Loads.StaticLoad.Mx(PointMoment.kNm) = mx
            p.Loads.StaticLoad.M_Y(PointMoment.kNm) = my
            p.Common.DesignCode = designCode
            Return app
        End Function

        ''' <summary>
        ''' The services as the program finds them in its folder, on this position: a
        ''' column 350 x 450 mm, d = 235 mm, VEd = 600 kN, Mx = 60 kNm.
        ''' </summary>
        Private Shared Function ProgramServices(ByRef p As HDBPosition) As ApplicationServices
            Dim app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            p = If(p, Position(app))
            p.Geometry.Column.a(Linear.mm) = 350 : p.Geometry.Column.b(Linear.mm) = 450
            p.Geometry.Slab.dm(Linear.mm) = 235
            p.Loads.StaticLoad.VEd(Pointload.kN) = 600
            p.Loads.StaticLoad.IsMoment = True
            p.Loads.StaticLoad.Mx(PointMoment.kNm) = 60
            Return app
        End Function

        ''' <summary>
        ''' The inner column of ProgramServices: h = 2 d = 470, u1 = 2 (a + b) + 2 pi h,
        ''' W1 = b^2 / 2 + 2 a h + a b + pi h b + 4 h^2, k = 0.6 + (b / a - 1) 0.1.
        ''' </summary>
        Private Shared ReadOnly ColumnBeta As Double = 1 + (1600 + 2 * Math.PI * 470) * (0.6 + (450 / 350 - 1) * 0.1) * 60000 / 600 /
                                                       (450 * 225 + 2 * 350 * 470 + 350 * 450 + Math.PI * 470 * 450 + 4 * 470 ^ 2)

        ''' <summary>
        ''' The services as the program finds them in its folder, its start refreshed (the template
        ''' of new positions taken then: ETAD, no load); an edge column (case 2) 400 x 300 mm,
        ''' h = 250, d = 205 mm, C30/37, rho = 1.1 %, VEd = 420 kN typed under ETAD, then EC2D,
        ''' calculated and applied; then a new position added in the project tree, as the model.
        ''' </summary>
        Friend Shared Function PositionAddedAfterAnEdgeColumn(ByRef app As ApplicationServices) As HDBPosition
            app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            Dim controller = DirectCast(app.GetService(GetType(IViewController)), ViewController)
            SellaVia.Data.StructureComponent.SpecificationForNewPosition = Nothing
            controller.Refresh()
            Dim p = Position(app)
            p.Common.UnitCase = 2
            p.Geometry.Column.a(Linear.mm) = 400 : p.Geometry.Column.b(Linear.mm) = 300
            p.Geometry.Slab.h(Linear.mm) = 250 : p.Geometry.Slab.dm(Linear.mm) = 205
            p.Geometry.Slab.Concrete = "C30/37"
            p.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(p.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.1
            p.Loads.StaticLoad.VEd(Pointload.kN) = 420
            p.Common.DesignCode = "EC2D"
            DirectCast(app.GetService(GetType(ICalculationService)), ICalculationService).Start()
            controller.Add(p)
            controller.Root.AddNewPosition()
            Return Position(app)
        End Function

        <Fact>
        Public Sub APositionAddedInTheTreeAfterACalculatedOneKeepsItsLoadIncrease()
            Dim app As ApplicationServices = Nothing
            Dim added = PositionAddedAfterAnEdgeColumn(app)

            ' The edge column took beta 1.8589; the new position has no load (its beta is no number)
            ' and keeps the 0 % of its template.
            Assert.Equal(85.89, DirectCast(DirectCast(app.GetService(GetType(IViewController)), ViewController).Root.RootComponent.List(0), HDBPosition).Loads.StaticLoad.LoadIncreasePercent, 2)
            Assert.Equal({"2", "ETAD"}, {added.Text, added.Common.DesignCode})
            Assert.Equal(0.0, added.Loads.StaticLoad.LoadIncreasePercent)
            Assert.Equal(1.0, Provider(app).LoadIncrease)
        End Sub

        <Fact>
        Public Sub NewEc2PositionWithAMomentGetsItsBeta()
            ' The position has its design code and moment when it is added to the project.
            Dim p As New HDBPosition With {.Text = "2"}
            p.Common.DesignCode = "EC2D"
            Dim app = ProgramServices(p)
            DirectCast(app.GetService(GetType(IDataElementService)), IDataElementService).Add(p)

            Assert.Equal((ColumnBeta - 1) * 100, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

        <Fact>
        Public Sub Ec2FraToEtaWithAMomentGivesTheEtaLoadIncrease()
            Dim p As HDBPosition = Nothing
            Dim app = ProgramServices(p)
            p.Common.DesignCode = "EC2FRA"
            p.Common.DesignCode = "ETA"

            ' The perimeter that 034 builds from the ETA kernel at 2 d about the inner column has
            ' EC2's u1 and W1.
            Assert.IsType(Of LoadIncreaseFromPerimeterETA)(Provider(app))
            Assert.Equal(ColumnBeta, Provider(app).LoadIncrease, 9)
        End Sub

        <Fact>
        Public Sub Ec2InnerColumn()
            ' Centric load: beta = 1 is raised to the minimum 1.1.
            Dim app = Services("EC2FRA", New EC2CalcOption, 1, 400, 210, 0, 0)
            Assert.IsType(Of LoadIncreaseEC2)(Provider(app))
            Assert.Equal(1.1, Provider(app).LoadIncrease, 9)

            ' Mx = 60 kNm: h = 2 dm = 420, u1 = 2 (a1 + b1) + 2 pi h, W1 = a1 (a - a1/2) + 2 b1 h + a b1 + pi h a + 4 h^2,
            ' k = 0.6: beta = 1 + u1 k Mx / VEd / W1.
            Position(app).Loads.StaticLoad.Mx(PointMoment.kNm) = 60
            Dim u1 = 1600 + 2 * Math.PI * 420
            Dim w1 = 400 * 200 + 2 * 400 * 420 + 400 * 400 + Math.PI * 420 * 400 + 4 * 420 ^ 2
            Dim beta = 1 + u1 * 0.6 * 60000 / 400 / w1
            Assert.Equal(beta, Provider(app).LoadIncrease, 9)
            Assert.Equal((beta - 1) * 100, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

        <Fact>
        Public Sub Ec2EdgeAndCornerColumn()
            ' Edge (case 9), a = b = 1000, h = 300, centric load: the perimeter centroid lies ys from
            ' the column axis, so VEd acts with MEdx = -VEd ys; W1x = 2 (b/2 + ys)^2.
            Dim u1 = 3000 + Math.PI * 300
            Dim ys = (1000 ^ 2 + 1000 * 1300 + Math.PI * 300 * (1000 + 600 / Math.PI)) / u1 - 500
            Dim beta = 1 + u1 * 0.6 * ys / (2 * (500 + ys) ^ 2)
            Assert.Equal(beta, Provider(Services("EC2FRA", New EC2CalcOption, 9, 1000, 150, 0, 0)).LoadIncrease, 9)

            ' Corner (case 4): u1 = a + b + pi/2 h, xs = ys, W1 = (b/2 + ys)^2 in both directions.
            u1 = 2000 + Math.PI / 2 * 300
            ys = (1000 ^ 2 / 2 + 1000 * 1300 + Math.PI / 2 * 300 * (1000 + 600 / Math.PI)) / u1 - 500
            beta = 1 + u1 * Math.Sqrt(2) * 0.6 * ys / (500 + ys) ^ 2
            Assert.Equal(beta, Provider(Services("EC2FRA", New EC2CalcOption, 4, 1000, 150, 0, 0)).LoadIncrease, 9)
        End Sub

        <Fact>
        Public Sub Sia262FixedEndMomentsAndNoProvider()
            ' Edge column 400 x 400, case 2: lc = sqrt((a^2 + b^2) / 2) = 0.4 m, e = sqrt(Mx^2 + My^2) / VEd
            ' = 50 / 400 m; the factor 1 / (1 + e / lc) is kept at most 0.9 and written as it is.
            Dim app = Services("SIA 262", New SIA262CalcOption, 2, 400, 210, 40, 30)
            Assert.IsType(Of LoadIncreaseWithFixEndMomentsSIA262)(Provider(app))
            Dim factor = 1 / (1 + 0.125 / 0.4)
            Assert.Equal(factor, Provider(app).LoadIncrease, 9)
            Assert.Equal(factor, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)

            ' HDB + DIN 1045-1 has no provider for an inner column.
            Assert.Null(Provider(Services("HDB + DIN 1045-1", New HDBDIN1045_1CalcOption, 1, 400, 210, 40, 30)))
        End Sub

        <Fact>
        Public Sub VockeWithMomentsAndNoShearYetTakesNoEccentricity()
            ' Edge column (case 2) under HDB + DIN 1045-1, Mx = 40 and My = 30 kNm, the shear set back to 0:
            ' e = M / V has no value, so it is 0 and beta = 1, as the other providers take it.
            Dim app = Services("HDB + DIN 1045-1", New HDBDIN1045_1CalcOption, 2, 400, 210, 40, 30)
            Assert.IsType(Of LoadIncreaseVocke)(Provider(app))
            Position(app).Loads.StaticLoad.VEd(Pointload.kN) = 0

            Assert.Equal(0.0, Position(app).Loads.StaticLoad.eOutOfCenter(Linear.m))
            Assert.Equal(1.0, Provider(app).LoadIncrease, 9)
        End Sub

        <Fact>
        Public Sub Sia2622013WithMomentsAndNoShearYetTakesNoEccentricity()
            ' Inner column under SIA 262:2013, Mx = 40 and My = 30 kNm, the shear set back to 0: no
            ' eccentricity is written to the load, and with e_u = 0 the factor is 1 / (1 + 0), kept at 0.9.
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(LoadIncreaseService).Assembly, GetType(SOLRITO.Perimeter.PerimeterService).Assembly,
                              GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim p = Position(app)
            p.Common.UnitCase = 1
            p.Geometry.Column.a(Linear.mm) = 400 : p.Geometry.Column.b(Linear.mm) = 400
            p.Geometry.Slab.dm(Linear.mm) = 210 : p.Geometry.Slab.Concrete = "C30/37"
            p.Loads.StaticLoad.VEd(Pointload.kN) = 400
            p.Loads.StaticLoad.IsMoment = True
            p.Loads.StaticLoad.Mx(PointMoment.kNm) = 40 : p.Loads.StaticLoad.M_Y(PointMoment.kNm) = 30
            p.Common.DesignCode = "SIA 262:2013"
            p.Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA2622013CalcOption)().InnerOptions = SIA2622013CalcOption.InnerPerimeterOptions.Shearheads
            Assert.IsType(Of LoadIncreaseSIA2622013)(Provider(app))
            Position(app).Loads.StaticLoad.VEd(Pointload.kN) = 0

            Assert.Equal(0.0, Position(app).Loads.StaticLoad.eOutOfCenter(Linear.m))
            Assert.Equal(0.0, Position(app).Loads.StaticLoad.eOutOfCenterY(Linear.m))
            Assert.Equal(0.9, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

        <Fact>
        Public Sub Sia262WithSpreadWithoutALoadKeepsTheFactorOfItsSpans()
            ' Inner column, spans LA = 6 m and LB = LC = LD = 3 m: the areas Aa = 5.4, Ab = Ad = 3.825
            ' and Ac = 2.25 give VEd / VdEx = 15.3 / (2 (Aa + Ab)), whatever the load.
            Dim app = Services("SIA 262", New SIA262CalcOption, 1, 400, 210, 0, 0)
            Dim spans = Position(app).Loads.StaticLoad.CalcOptions.GetCalcOption(Of SIA262CalcOption)()
            spans.InnerOptions = SIA262CalcOption.InnerPerimeterOptions.LoadIncreaseWithSpread
            spans.LA(Linear.m) = 6 : spans.LB(Linear.m) = 3 : spans.LC(Linear.m) = 3 : spans.LD(Linear.m) = 3
            Assert.IsType(Of LoadIncreaseWithSpreadSIA262)(Provider(app))
            Assert.Equal(15.3 / 18.45, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)

            Position(app).Loads.StaticLoad.VEd(Pointload.kN) = 0
            Assert.Equal(15.3 / 18.45, Position(app).Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

        <Fact>
        Public Sub EtaAfterSwitchBackFromHdbZ()
            ' Made HDB-Z before the design code is set: the HDB-Z calculation has no kernel method
            ' to derive beta from, so the load increase stays 0. Back to HDB elements (as a Yes to
            ' "SwitchHDBZToHDB" sets), the kernel's inner column with centric load gives the minimum 1.1.
            Dim app As New ApplicationServices(ApplicationRuntime.Production)
            app.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(LoadIncreaseService).Assembly, GetType(SOLRITO.Perimeter.PerimeterService).Assembly,
                              GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation")})
            Dim p = Position(app)
            p.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            p.Common.UnitCase = 1
            p.Geometry.Column.a(Linear.mm) = 400 : p.Geometry.Column.b(Linear.mm) = 400
            p.Geometry.Slab.dm(Linear.mm) = 200 : p.Geometry.Slab.Concrete = "C30/37"
            p.Loads.StaticLoad.VEd(Pointload.kN) = 400
            p.Common.DesignCode = "ETA"
            Assert.Equal(0, p.Loads.StaticLoad.LoadIncreasePercent, 9)

            p.Arrangement.Art = EnumDictionary.HDBArt.HDBcomplete
            Assert.Equal(10, p.Loads.StaticLoad.LoadIncreasePercent, 9)
        End Sub

    End Class

End Namespace
