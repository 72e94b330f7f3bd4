Imports ASFrame.Bindings.Storage
Imports Pririra.Contracts
Imports SellaVia.ViewGraphic
Imports SOLRITO.Project

Namespace Factories

    ''' <summary>
    ''' Draws the lattice girders of an arrangement into a plan, in viewport units (mm / 10): each
    ''' girder as the outline of its width between the bottom chords (2 x 30 mm) from its base
    ''' point along its direction over its length, in the lattice girder colour, which the outline
    ''' follows through the given bindings.
    ''' </summary>
    Public NotInheritable Class PlanFactory

        Private Const HalfWidth As Double = 30

        Private Sub New()
        End Sub

        Public Shared Sub AddArrangement(ByVal position As HDBPosition, ByVal arrangement As IArrangement, ByVal picture As vp_PartPicture, ByVal bindings As BindingCollection, ByVal colorController As IColorProxyController)
            If arrangement Is Nothing OrElse arrangement.LatticeGirders Is Nothing Then Return

            For Each girder As ILatticeGirder In arrangement.LatticeGirders
                If girder Is Nothing Then Continue For
                Dim direction As New SellaVia.Math.Vector2D(girder.Direction)
                direction.Normalize()
                Dim side As SellaVia.Math.Vector2D = direction.Normal * HalfWidth
                Dim startPoint As SellaVia.Math.Vector2D = girder.BasePoint
                Dim endPoint As SellaVia.Math.Vector2D = girder.BasePoint + direction * girder.Length

                Dim outline As New vp_Polygon(picture.Viewport)
                picture.Add(outline)
                For Each corner As SellaVia.Math.Vector2D In {startPoint + side, endPoint + side, endPoint - side, startPoint - side}
                    outline.NewPoint(corner.X / 10, corner.Y / 10)
                Next
                If colorController IsNot Nothing Then
                    bindings.AddOneWay(Function() colorController.LatticeGirdersFDBIIColor, Function() outline.LineColor).ForceTargetUpdate()
                End If
            Next
        End Sub

    End Class

End Namespace
