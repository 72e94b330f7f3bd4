' Exposes the 2D graphic's main control as the view area, resolving it from the application's
' singleton IGraphicService.
Imports System.Windows.Forms
Imports SOLRITO.Contracts
Imports SOLRITO.Project

Namespace Factories
    Public Class ViewGraphic2DFactory
        Implements IViewArea

        Public ReadOnly Property MainControl As Control Implements IViewArea.MainControl
            Get
                ' The lookup runs on every read, so the control always comes from the current
                ' service.
                Dim graphicService = CType(ApplicationServices.getSingletonService(Of IGraphicService)(), IGraphicService)

                Return graphicService.Graphic2D.MainControl
            End Get
        End Property
    End Class

End Namespace
