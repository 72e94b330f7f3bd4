Imports System.ComponentModel
Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports Xunit

Namespace SOLRITOProjectTests

    Public Class ViewControllerTests

        Private Class View
            Implements SellaVia.Common.IView

            Public ReadOnly Names As New List(Of String)

            Public Sub ModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements SellaVia.Common.IView.ModelPropertyChanged
                Names.Add(e.PropertyName)
            End Sub
        End Class

        <Fact>
        Public Sub AttachedViewGetsModelChangesUntilDetached()
            Dim controller As New ViewController
            Dim view As New View
            controller.Attach(view)
            controller.Attach(view)
            Dim model = DirectCast(controller.Model, HDBPosition)

            model.Geometry.Slab.dm(Linear.mm) = 222
            controller.Detach(view)
            model.Geometry.Slab.dm(Linear.mm) = 223

            Assert.Equal({"Slab.dm"}, view.Names)
        End Sub

        <Fact>
        Public Sub NewAfterACalculatedPositionLeavesAnEmptyProject()
            ' The services as the program finds them in its folder; an EC2FRA position calculated,
            ' then an EC2D one selected.
            Dim app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            Dim controller = DirectCast(app.GetService(GetType(SOLRITO.Contracts.IViewController)), ViewController)
            Dim calculated = DirectCast(controller.Model, HDBPosition)
            calculated.Geometry.Column.a(Linear.mm) = 350 : calculated.Geometry.Column.b(Linear.mm) = 450
            calculated.Geometry.Slab.h(Linear.mm) = 280 : calculated.Geometry.Slab.dm(Linear.mm) = 235
            calculated.Loads.StaticLoad.VEd(Pointload.kN) = 600
            calculated.Common.DesignCode = "EC2FRA"
            DirectCast(app.GetService(GetType(SOLRITO.Contracts.ICalculationService)), SOLRITO.Contracts.ICalculationService).Start()
            Assert.NotNull(calculated.Results)
            Dim selected As New HDBPosition With {.Text = "2"}
            selected.Common.DesignCode = "EC2D"
            controller.Add(selected)

            ' 043's New: the data emptied, then a new position under the design code service's code.
            controller.Root.Clear()
            controller.Clear()

            Assert.Empty(controller.Root.RootComponent.List)
            Dim model = DirectCast(controller.Model, HDBPosition)
            Assert.Equal({"1", "ETAD"}, {model.Text, model.Common.DesignCode})
        End Sub

        <Fact>
        Public Sub ACalculatedPositionSelectedAgainAsksForItsChangesOnlyWhenEdited()
            ' The services as the program finds them in its folder; positions P1 and P2, inner column
            ' 400 x 400 mm, h = 250 mm, d = 200 mm, C30/37, rho = 1.0 %, VEd = 600 kN, EC2D, each
            ' calculated and applied to the project.
            Dim app = ApplicationServices.GetInstance()
            Dim controller = DirectCast(app.GetService(GetType(SOLRITO.Contracts.IViewController)), ViewController)
            controller.Root.Clear()
            controller.Clear()
            Dim position = DirectCast(controller.Model, HDBPosition)
            position.Geometry.Column.a(Linear.mm) = 400 : position.Geometry.Column.b(Linear.mm) = 400
            position.Geometry.Slab.h(Linear.mm) = 250 : position.Geometry.Slab.dm(Linear.mm) = 200
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.ReinforcementInputOptionIndex = EInputOptionsReinforcement.Ratio
            DirectCast(position.Geometry.Slab.RhoProvider, rhoSimple).Rho = 1.0
            position.Loads.StaticLoad.VEd(Pointload.kN) = 600
            position.Common.DesignCode = "EC2D"
            For Each name In {"P1", "P2"}
                DirectCast(controller.Model, HDBPosition).Text = name
                DirectCast(app.GetService(GetType(SOLRITO.Contracts.ICalculationService)), SOLRITO.Contracts.ICalculationService).Start()
                controller.Add(controller.Model)
            Next
            Dim list = controller.Root.RootComponent.List
            Dim questions As Integer = 0
            Dim asked As EventHandler(Of SOLRITO.Contracts.PositionChangeEventArgs) = Sub(s, e) questions += 1
            AddHandler controller.PositionChangeDialogRequested, asked

            ' P1, P2 and P1 again, each calculated as it is selected; then P2 with P1's load edited.
            controller.Root.SelectedElement = list(0)
            controller.Root.SelectedElement = list(1)
            controller.Root.SelectedElement = list(0)
            Dim unedited = questions
            DirectCast(controller.Model, HDBPosition).Loads.StaticLoad.VEd(Pointload.kN) = 650
            controller.Root.SelectedElement = list(1)
            RemoveHandler controller.PositionChangeDialogRequested, asked

            Assert.Equal({0, 1}, {unedited, questions})
        End Sub

        <Fact>
        Public Sub FirstPositionOfTheStartIsEditedAndValidatedUnderItsDesignCode()
            ' The services as the program finds them in its folder, refreshed as 043's window does at start.
            Dim app = DirectCast(ApplicationServices.GetInstance().CreateNewRuntime(), ApplicationServices)
            Dim controller = DirectCast(app.GetService(GetType(SOLRITO.Contracts.IViewController)), ViewController)
            controller.Refresh()
            Dim position = DirectCast(controller.Model, HDBPosition)

            position.Text = "A1"
            position.Geometry.Slab.Concrete = "C30/37"
            position.Geometry.Slab.dm(Linear.mm) = 110

            ' The first code offered (ETAD), whose kernel checks d less the penetration depth against 120 mm.
            Assert.Equal("ETAD", position.Common.DesignCode)
            Dim validation = DirectCast(app.GetService(GetType(SOLRITO.Contracts.IValidationService)), SOLRITO.Contracts.IValidationService)
            Assert.Contains("Slab.dm - Column.PenetrationDepth is lower than 120 mm", validation.Messages.Select(Function(m) m.Text))
        End Sub

    End Class

End Namespace
