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

    End Class

End Namespace
