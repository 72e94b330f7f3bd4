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
