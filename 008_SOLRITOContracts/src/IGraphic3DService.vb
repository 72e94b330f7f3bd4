' 3D graphics service. It provides a WPF UserControl for the view and a switch that enables 3D. It
' can also render the graphic into a System.Drawing image of a requested size.
Imports SellaVia.Common
Imports System.Windows.Controls
Imports System.Drawing

Public Interface IGraphic3DService
    Inherits SellaVia.Common.IService
    Inherits IService
#Region "Properties"

    ReadOnly Property View3D As UserControl

    Property Enable3D As Boolean

#End Region

#Region "Methods"

    Function GetGraphicAsImage(ByVal size As System.Drawing.Size) As System.Drawing.Image

#End Region

End Interface
