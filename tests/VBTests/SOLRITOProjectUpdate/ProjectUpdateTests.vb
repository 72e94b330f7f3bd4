Imports SellaVia.Data
Imports SellaVia.Data.Update
Imports SellaVia.Measurement
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SOLRITO.Project.Update
Imports SOLRITO.Project.Update.PositionDifference
Imports Xunit

Namespace SOLRITOProjectUpdateTests

    ''' <summary>
    ''' The update of positions saved by an older version, composed as 036's process factory
    ''' composes it: its survey, its recalculation in a new runtime of the program's container
    ''' (005's calculation service) and the summary of the positions whose products changed.
    ''' 082's WPF windows do not run under Mono: the views below answer the overview with OK and
    ''' keep the positions the summary is given.
    ''' </summary>
    Public Class ProjectUpdateTests

        Private Class Views
            Implements SellaVia.Data.Update.IViewController, IUpdateProgressView

            Public Overview As List(Of IOutdatedPosition)
            Public Summary As List(Of IUpdatedPosition)

            Public ReadOnly Property Reporter As IProgress(Of IUpdateProgressState) Implements IUpdateProgressView.Reporter

            Public Function ShowOverview(outdatedPositions As IEnumerable(Of IOutdatedPosition)) As Boolean Implements SellaVia.Data.Update.IViewController.ShowOverview
                Overview = outdatedPositions.ToList()
                Return True
            End Function

            Public Function CreateUpdateProgressView(outdatedPositions As IEnumerable(Of IOutdatedPosition)) As IUpdateProgressView Implements SellaVia.Data.Update.IViewController.CreateUpdateProgressView
                Return Me
            End Function

            Public Sub ShowApplySummaryView(updatedPositions As IEnumerable(Of IUpdatedPosition)) Implements SellaVia.Data.Update.IViewController.ShowApplySummaryView
                Summary = updatedPositions.ToList()
            End Sub

            Public Sub Show(modal As Boolean) Implements IUpdateProgressView.Show
            End Sub
        End Class

        ''' <summary>
        ''' An HDB-Z position (as in the HDB-Z calculation tests: inner column 600 x 600 mm, ground
        ''' slab h = 300 mm, C30/37, rho = 1.0 %) saved by the given version with the given elements.
        ''' </summary>
        Private Shared Function Position(name As String, version As String, vEd As Double, elements As Integer) As HDBPosition
            Dim result As New HDBPosition With {.Text = name, .User = New SellaVia.UserInfo.User With {.VersionPositionSaved = version}}
            result.Common.UnitCase = 1
            result.Geometry.Column.a(Linear.mm) = 600
            result.Geometry.Column.b(Linear.mm) = 600
            result.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate
            result.Geometry.Slab.h(Linear.mm) = 300
            result.Geometry.Slab.dm(Linear.mm) = 250
            result.Geometry.Slab.Concrete = "C30/37"
            result.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(result.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            result.Loads.StaticLoad.VEd(Pointload.kN) = vEd
            result.Arrangement.Art = EnumDictionary.HDBArt.HDBZ
            result.Common.DesignCode = "ETA"
            result.CAD.HdbZPositions = Enumerable.Range(0, elements).Select(Function(i) HdbZ.Project.ProductFactory.CreateHdbZPosition(New SellaVia.Math.Vector2D(i, 0), 0, "HDB-Z 10/300/30/30")).ToList()
            Return result
        End Function

        <Fact>
        Public Sub OldPositionsAreRecalculatedAndThoseWithOtherProductsListed()
            Dim services As New ApplicationServices(ApplicationRuntime.Production)
            services.LoadServices({GetType(ApplicationServices).Assembly, GetType(SOLRITO.Calculation.CalculationFactory).Assembly, GetType(SOLRITO.LoadIncrease.LoadIncreaseServiceFactory).Assembly,
                                   GetType(SOLRITO.Perimeter.PerimeterService).Assembly, GetType(SOLRITO.Options.Services.OptionsService).Assembly, Reflection.Assembly.Load("SOLRITOValidation"),
                                   GetType(ResultUpdateProcessFactory).Assembly})
            Dim data = DirectCast(services.GetService(GetType(IDataElementService)), IDataElementService).Root
            ' Saved by 1.0 with 24 elements of an earlier calculation; by 1.0 with a load that needs
            ' none; by 2.0, the running version here.
            Dim changed = Position("P1", "1.0.0.0 BuildDate 2019-01-01", 2300, 24)
            Dim unchanged = Position("P2", "1.0.0.0", 300, 0)
            Dim current = Position("P3", "2.0.0.0", 2300, 24)
            For Each p In {changed, unchanged, current}
                data.RootComponent.List.Add(p)
            Next

            Dim survey As New OutdatedPositionSurvey(New Version(2, 0, 0, 0))
            Dim views As New Views()
            Dim process As New ResultUpdateProcess(New OutdatedPositionProvider(survey), survey, views, New OutdatedPositionUpdateProgress(services), New ApplySummaryProgress(views, New HdbPositionProductComparer()))
            process.Start(data)

            Assert.Equal({"P1", "P2"}, views.Overview.Select(Function(p) p.Original.Text))
            ' P1's new calculation places 10 rings, 188 elements; P2 still needs none.
            Dim summary = Assert.Single(views.Summary)
            Assert.Same(changed, summary.Original)
            Dim products = New ProductSummaryFactory().Create(DirectCast(summary.Updated, HDBPosition))
            Assert.Equal({"HDB-Z 10/300/30/30"}, products.Products)
            Assert.Equal(188, products("HDB-Z 10/300/30/30"))
            ' Both recalculated positions take the slots of the old ones; P3 stays.
            Assert.Same(summary.Updated, data.RootComponent.List(0))
            Assert.NotSame(unchanged, data.RootComponent.List(1))
            Assert.Same(current, data.RootComponent.List(2))
        End Sub

    End Class

End Namespace
