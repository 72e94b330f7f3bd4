''' <summary>
''' Graphic service combining 2D and 3D steel shear head factories. It gives access to the 2D view
''' area and its HDB controller, and offers zoom-all and DXF export to a file.
''' </summary>
Public Interface IGraphicService
    Inherits IService
    Inherits ISteelShearHead2DFactory
    Inherits ISteelShearHead3DFactory

#Region "Properties"

    ReadOnly Property Graphic2D As IViewArea
    ReadOnly Property HDB2DGraphicController As IHDB2DGraphicController

#End Region

#Region "Methods"

    Sub ZoomAll()
    Sub DXFExport(ByVal fileName As String)

#End Region

End Interface
