' Table cell that draws one text centred both ways inside a rectangle framed on all four sides.
' The base Draw paints the background and frame first. Empty or Nothing text leaves only the
' frame.
Imports System.Drawing

Friend Class ValueCell
    Inherits BaseCell


    Public Property Text As String
    Public Property Font As Font
    ''' <summary>
    ''' Public and mutable, so callers can change the alignment after construction.
    ''' </summary>
    Public Property Format As StringFormat
    Public Sub New(text As String, font As Font)
        Me.Text = text
        Me.Font = font
        Format = New StringFormat()
        Format.LineAlignment = StringAlignment.Center
        Format.Alignment = StringAlignment.Center
        FrameCell = EFrameCell.left Or EFrameCell.right Or EFrameCell.top Or EFrameCell.bottom
    End Sub
    Public Overrides Sub Draw(g As Graphics, rect As RectangleF)
        MyBase.Draw(g, rect)
        If Not String.IsNullOrEmpty(Text) Then
            g.DrawString(Text, Font, Brushes.Black, rect, Format)
        End If
    End Sub
End Class
