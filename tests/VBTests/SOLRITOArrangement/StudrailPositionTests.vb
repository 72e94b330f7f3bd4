Imports SellaVia.Measurement
Imports SOLRITO.Arrangement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOArrangementTests

    ''' <summary>
    ''' Builds layouts with only the position service loaded and no calculation. Create is called by
    ''' hand after the position is set up.
    ''' </summary>
    Public Class StudrailPositionTests

        ''' <summary>The position service as the program finds it, on the controller's position.</summary>
        Private Shared Function NewService(unitCase As Integer, ByRef position As HDBPosition) As IStudrailPositionService
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            ' Only two assemblies are loaded, so layouts appear only when a test calls Create.
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(StudrailPositionService).Assembly})
            position = DirectCast(DirectCast(services.GetService(GetType(IViewController)), SellaVia.Common.IController).Model, HDBPosition)
            position.Common.UnitCase = unitCase
            position.Geometry.Column.a(Linear.mm) = 400
            position.Geometry.Column.b(Linear.mm) = 400
            Dim service = DirectCast(services.GetService(GetType(IStudrailPositionService)), IStudrailPositionService)
            ' With one diagonal the square inner column gets the six A layouts, A8 to A28.
            service.MaxDiagonalsCount = 1
            Return service
        End Function

        Private Shared Function Named(service As IStudrailPositionService, name As String) As IStudrailPositions
            ' Single throws when the name is missing or occurs twice, so a test fails on either.
            Return service.ListOfStudrailPositions.Single(Function(n) n.Name = name)
        End Function

        <Fact>
        Public Sub InnerColumnGetsRailsOnEverySideAndAtEveryCorner()
            Dim position As HDBPosition = Nothing
            Dim service = NewService(1, position)
            service.Create()

            ' Square column: the A family, nRow 1 to 6 gives A8 ... A28.
            Assert.Equal({"A8", "A12", "A16", "A20", "A24", "A28"}, service.ListOfStudrailPositions.Select(Function(n) n.Name))
            Dim a12 = Named(service, "A12")
            Assert.Equal(12, a12.PositionList.Count)
            ' Two rails per side at the middle of each half: x = (0.5/2 + (c-1)/2)*400 - 200.
            Dim bottom = a12.PositionList.Where(Function(n) n.Direction.Y = -1 AndAlso n.Direction.X = 0).Select(Function(n) n.InsertPoint.X).OrderBy(Function(x) x).ToArray()
            ' From the formula in the comment: c = 1 gives 0.25 * 400 - 200 = -100; c = 2 gives
            ' 0.75 * 400 - 200 = 100.
            Assert.Equal({-100.0, 100.0}, bottom)
            ' The largest gap, 200, is between the two rails on one side (-100 to 100).
            Assert.Equal(200, service.GetMaxTangentialDistance(a12, 0), 6)
            Assert.Equal(100, service.GetMinTangentialDistance(a12, 0), 6)
        End Sub

        <Fact>
        Public Sub EdgeColumnGetsNoRailsTowardsTheEdge()
            Dim position As HDBPosition = Nothing
            Dim service = NewService(2, position)
            ' Set after NewService but before Create, because Create reads it to leave out the top
            ' side.
            position.Geometry.Column.IsEdgeUp = True
            service.Create()

            ' The edge column gets only the D family, four layouts.
            Assert.Equal({"D5", "D6", "D7", "D8"}, service.ListOfStudrailPositions.Select(Function(n) n.Name))
            ' D8: nx = 2 bottom rails, ny = 2 per side, two bottom corner diagonals.
            Dim d8 = Named(service, "D8")
            Assert.Equal(8, d8.PositionList.Count)
            ' No rail points towards the free top edge, not even a diagonal.
            Assert.DoesNotContain(d8.PositionList, Function(n) n.Direction.Y > 0.001)
            Dim left = d8.PositionList.Where(Function(n) n.Direction.X = -1).Select(Function(n) n.InsertPoint.Y).OrderBy(Function(y) y).ToArray()
            ' The left side has the same half-spacing as A12: y = ±100.
            Assert.Equal({-100.0, 100.0}, left)
        End Sub

        <Fact>
        Public Sub ManualArrangementIsSeenAndItsRailsAreTaken()
            Dim position As HDBPosition = Nothing
            Dim service = NewService(1, position)
            ' A fresh position has no rails of its own, so nothing counts as manipulated.
            Assert.False(service.IsArrangementManipulated)

            Dim rails As New StudrailList(Nothing)
            Dim rail As New Studrail
            ' Puts the rail's insert point at (200, 50), as the asserts at the end check.
            rail.MoveDrive(200, 50, 0)
            rails.Add(rail)
            ' The rail goes into the position's CAD list before Create, which takes it into the
            ' UserArrangement layout.
            position.CAD.StudRailList = rails
            position.Arrangement.IsSafeArrangement = True
            service.Create()

            ' The flag changes only after Create has read the position's rails.
            Assert.True(service.IsArrangementManipulated)
            Dim user = Named(service, "UserArrangement")
            ' Exactly the one rail entered, with its insert point kept to six digits.
            Assert.Equal(1, user.PositionList.Count)
            Assert.Equal(200, user.PositionList(0).InsertPoint.X, 6)
            Assert.Equal(50, user.PositionList(0).InsertPoint.Y, 6)
        End Sub

    End Class

End Namespace
