Imports SellaVia.ViewGraphic

Namespace Factories

    Public NotInheritable Class CutFactory

        ''' <summary>
        ''' Private, so callers use the shared function rather than instances.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Call Init on the new cut with a position before it draws anything.
        ''' </summary>
        Public Shared Function CreateLatticeGirderCut(ByVal viewport As vp_Viewport, ByVal serviceProvider As IServiceProvider) As LatticeGirderCut
            Return New LatticeGirderCut(viewport, serviceProvider)
        End Function

    End Class

End Namespace
