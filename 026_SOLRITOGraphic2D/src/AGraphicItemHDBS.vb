Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS

''' <summary>
''' Base of the drawn items of an HDB-S position: as AGraphicItem, with the HDB-S position for
''' Init. The graphic services (colour controller) come from the application container.
''' </summary>
Public MustInherit Class AGraphicItemHDBS
    Inherits AbstractBindingPartPicture
    Implements IGraphicHDBS

    Public MustOverride Sub Init(ByRef position As IPositionHDBS) Implements IGraphicHDBS.Init
    Public MustOverride Sub InitPrinting(ByVal specification As String) Implements IGraphicHDBS.InitPrinting
    Public MustOverride Sub Modify(ByVal changedProperty As String) Implements IGraphicHDBS.Modify

    Public Sub New(ByVal viewport As vp_Viewport, ByVal serviceProvider As IApplicationService)
        MyBase.New(viewport, New GraphicProviderFactory().GetGraphicProvider(serviceProvider))
        Dim controller = m_serviceProvider.GetService(Of ColorProxyController)()
        If Not ReferenceEquals(controller, Nothing) Then
            controller.Viewport = viewport
        End If
    End Sub

End Class
