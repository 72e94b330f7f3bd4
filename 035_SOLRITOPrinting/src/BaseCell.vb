' Base for table cells that print through Graphics: it paints an optional background and any
' chosen edges of the cell rectangle. Subclasses override Draw, call this version first and then
' draw their text over the fill and frame.
Imports System.Drawing

Friend MustInherit Class BaseCell
    Implements ASFrame.Printing.Table.ICellContent

    Public Property Background As Brush Implements ASFrame.Printing.Table.ICellContent.Background
    ''' <summary>
    ''' Combination of EFrameCell flags; each set flag adds one edge. It starts as none, so no frame
    ''' is drawn.
    ''' </summary>
    Public Property FrameCell As EFrameCell

    Public Sub New()
        FrameCell = EFrameCell.none
    End Sub

    Public Overridable Sub Draw(g As Graphics, rect As RectangleF) Implements ASFrame.Printing.Table.ICellContent.Draw
        If Background IsNot Nothing Then
            g.FillRectangle(Background, rect)
        End If

        ' Each flag is tested on its own, so left Or bottom draws exactly two lines with a 0.25
        ' black pen.
        If FrameCell <> EFrameCell.none Then
            Using pen As New Pen(Color.Black, 0.25)
                '
                ' Left
                '
                If ((FrameCell And EFrameCell.left) = EFrameCell.left) Then
                    g.DrawLine(pen, rect.X, rect.Bottom, rect.X, rect.Top)
                End If
                '
                ' Right
                '
                If ((FrameCell And EFrameCell.right) = EFrameCell.right) Then
                    g.DrawLine(pen, rect.Right, rect.Bottom, rect.Right, rect.Top)
                End If
                '
                ' Bottom
                '
                If ((FrameCell And EFrameCell.bottom) = EFrameCell.bottom) Then
                    g.DrawLine(pen, rect.X, rect.Bottom, rect.Right, rect.Bottom)
                End If
                '
                ' Top
                '
                If ((FrameCell And EFrameCell.top) = EFrameCell.top) Then
                    g.DrawLine(pen, rect.X, rect.Top, rect.Right, rect.Top)
                End If
            End Using

        End If
    End Sub
End Class
