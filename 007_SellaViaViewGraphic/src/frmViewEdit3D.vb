''' <summary>
''' The viewer for a 3D picture: the 2D viewer whose tool strip also holds the standard views.
''' Each view button runs Execute with its view name ("ViewTop", "ViewSW", ...), which a derived
''' form maps to a rotation of its vp_Viewport3D.
''' </summary>
Public Class frmViewEdit3D
    Inherits frmViewEdit2D

    Private Shared ReadOnly ViewNames As String() = {"ViewTop", "ViewBottom", "ViewLeft", "ViewRight", "ViewFront", "ViewBack",
                                                     "ViewSW", "ViewSE", "ViewNE", "ViewNW"}

    Public Sub New()
        MyBase.New()
        MainToolStrip.Items.Add(New ToolStripSeparator)
        For Each viewName As String In ViewNames
            Dim name As String = viewName
            MainToolStrip.Items.Add(New ToolStripButton(name.Substring(4), Nothing, Sub() Execute(name)) With {.DisplayStyle = ToolStripItemDisplayStyle.Text})
        Next
    End Sub

End Class
