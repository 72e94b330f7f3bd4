''' <summary>
''' A window that shows the composite drawing of a picture (plan and cut together) as it is
''' drawn in its viewport, as a still image.
''' </summary>
Public Class CompositeView
    Inherits Form

    Private ReadOnly m_image As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}

    Public Sub New()
        Controls.Add(m_image)
    End Sub

    Public Sub Display(ByVal picture As vp_Picture)
        Dim drawing As Bitmap = picture.Viewport.UnderCover
        If m_image.Image IsNot Nothing Then m_image.Image.Dispose()
        m_image.Image = If(drawing Is Nothing, Nothing, New Bitmap(drawing))
        If Not Visible Then Show()
    End Sub

End Class
