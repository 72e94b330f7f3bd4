Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOArrangementTests

    ''' <summary>
    ''' Positions calculated by the program's calculation service, whose kernel asks the position
    ''' service for the rail layouts: column 400 x 400 mm, h = 250 mm, d = 200 mm, C30/37,
    ''' rho = 1.0 %, load increase 10 %, HDB2er3er.
    ''' </summary>
    Public Class StudrailPositionCalculationTests

        ''' <summary>
        ''' Builds a production container with all calculation assemblies, enters one position on
        ''' the controller's model and starts its calculation. The position and arrangement services
        ''' come back through ByRef, so a test can inspect the same instances the calculation used.
        ''' </summary>
        Private Shared Function Calculate(designCode As String, unitCase As Integer, vEd As Double, ByRef positions As IStudrailPositionService, Optional ByRef arrangement As IArrangementService = Nothing) As ICalculationService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            ' The validation and steel shear head assemblies are loaded by name, not through a
            ' type.
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Arrangement.StudrailPositionService).Assembly,
                                   GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation"), Reflection.Assembly.Load("SOLRITOSteelShearHead")})
            ' The position edited below is the controller's model, the object the services read
            ' when the calculation starts.
            Dim position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = unitCase
            ' The top side is the free edge only for unit case 2 (the edge test); the inner-column
            ' tests keep it False.
            position.Geometry.Column.IsEdgeUp = unitCase = 2
            position.Geometry.Column.a(Linear.mm) = 400 : position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.LX(Linear.mm) = 6000 : position.Geometry.Slab.LY(Linear.mm) = 6000
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            position.Loads.StaticLoad.LoadIncreasePercent = 10
            position.Arrangement.Art = EnumDictionary.HDBArt.HDB2er3er
            position.Common.DesignCode = designCode
            ' The code string goes both onto the position and into the design code service, before
            ' any service below is fetched.
            DirectCast(services.GetService(GetType(IDesignCodeService)), SellaVia.Common.IDesignCodeService).SetCodeAsString(designCode)
            positions = DirectCast(services.GetService(GetType(IStudrailPositionService)), IStudrailPositionService)
            ' Also assigned when the caller leaves out arrangement; the Optional ByRef then writes
            ' into a temporary and the value is dropped.
            arrangement = DirectCast(services.GetService(GetType(IArrangementService)), IArrangementService)
            Dim calculation = DirectCast(services.GetService(GetType(ICalculationService)), ICalculationService)
            ' Started before returning, so callers read Status and the chosen layout straight
            ' away.
            calculation.Start()
            Return calculation
        End Function

        <Fact>
        Public Sub EdgeColumnGapAcrossTheFreeEdgeIsNotMeasured()
            Dim positions As IStudrailPositionService = Nothing
            Dim calculation = Calculate("EC2D", 2, 350, positions)

            ' The corridors run along the three inner column sides; their open ends at the free
            ' edge are the breakpoints, so the rails at (+-200, 100) are no neighbours (400 apart).
            Assert.True(calculation.Status.OK)
            ' The breakpoints are compared in order as "X,Y" strings. With a 400 mm column they
            ' lie at the top corners, x = ±200, y = 200.
            Assert.Equal({"200,200", "-200,200"}, positions.ListOfBreakpointPosition.Select(Function(n) n.InsertPoint.X & "," & n.InsertPoint.Y))
            Dim chosen = DirectCast(calculation.CalculationStrategy, ICalculationResultsHDB).StudrailPositions
            Assert.Equal("D8", chosen.Name)
            Assert.Equal(8, chosen.PositionList.Count)
            ' D8 has two rails per side at y = ±100, so neighbours on a side are 200 apart. The
            ' 400 mm gap between (200, 100) and (-200, 100) crosses the free edge and is not
            ' counted.
            Assert.Equal(200, positions.GetMaxTangentialDistance(chosen, 0), 6)
        End Sub

        <Fact>
        Public Sub SiaInnerColumnGetsItsRails()
            Dim positions As IStudrailPositionService = Nothing
            Dim calculation = Calculate("SIA 262", 1, 600, positions)

            ' SIA 262 sets no diagonal count: the layouts take the kernels' 2 (A8 ... A28, A8+4 ...).
            Assert.True(calculation.Status.OK)
            ' With the kernel's two diagonals there are 22 layouts, against six in the position
            ' service test, which sets one.
            Assert.Equal(22, positions.ListOfStudrailPositions.Count)
            Assert.Equal("A8+4", positions.ListOfStudrailPositions(11).Name)
            Dim chosen = DirectCast(calculation.CalculationStrategy, ICalculationResultsHDB).StudrailPositions
            Assert.Equal("A8", chosen.Name)
            Assert.Equal(8, chosen.PositionList.Count)
        End Sub

        <Fact>
        Public Sub RailMovedByHandIsKeptByTheNextCalculation()
            Dim positions As IStudrailPositionService = Nothing
            Dim arrangement As IArrangementService = Nothing
            Dim calculation = Calculate("EC2D", 1, 600, positions, arrangement)
            ' A12: the rail at (200, 100) is dragged along the right column side to (200, 60).
            Dim rail = arrangement.StudRailList.Single(Function(n) n.InsertPoint.X = 200 AndAlso n.InsertPoint.Y = 100)
            ' The test expects the rail at (200, 60) afterwards, so the x of 230 handed in here is
            ' not kept.
            Assert.True(arrangement.MoveStudRail(rail, 0, 0, New SellaVia.Math.Vector2D(230, 60)))
            ' Must follow the move and come before the second Start, which reads the rails left on
            ' the position.
            arrangement.DragDropStudRail()
            calculation.Start()

            ' The kernel takes the user's arrangement from the position's rails and arranges them again.
            Assert.True(calculation.Status.OK)
            ' The layout named UserArrangement shows that the hand-made layout was chosen over the
            ' generated ones.
            Assert.Equal("UserArrangement", DirectCast(calculation.CalculationStrategy, ICalculationResultsHDB).StudrailPositions.Name)
            ' The move neither adds nor drops rails: A12 still has 12.
            Assert.Equal(12, arrangement.StudRailList.Count)
            ' The 0.001 mm tolerance allows for Double coordinates after the move. Exactly one
            ' rail sits at the new point and none at the old one.
            Assert.Single(arrangement.StudRailList, Function(n) Math.Abs(n.InsertPoint.X - 200) < 0.001 AndAlso Math.Abs(n.InsertPoint.Y - 60) < 0.001)
            Assert.DoesNotContain(arrangement.StudRailList, Function(n) Math.Abs(n.InsertPoint.X - 200) < 0.001 AndAlso Math.Abs(n.InsertPoint.Y - 100) < 0.001)
        End Sub

    End Class

End Namespace
