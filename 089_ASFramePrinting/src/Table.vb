Imports System.Drawing
Imports SellaVia

Namespace Table

    ''' <summary>
    ''' A printed table of equal columns and rows inside a rectangle, in the units of the Graphics
    ''' it is drawn on. Row 0 and the first FixedCols columns are the fixed cells, filled with
    ''' ColorFixed unless the print is black and white or for fax. fTextMatrix writes marked-up
    ''' text (see SellaVia.FString) centred in a cell.
    ''' </summary>
    Public Class Table

        Private ReadOnly m_text As New FString
        Private m_bounds As RectangleF
        Private m_cols As Integer
        Private m_rows As Integer

        Public Property Font As Font = New Font("Arial", 9)

        Public Property LineWidth As Single = 0.25

        Public Property FixedCols As Integer

        Public Property ColorFixed As Color = Color.LightGray

        Public Property OptimizedForFax As Boolean

        Public Property ColorBlackWhite As Boolean

        ''' <summary>The height given to Init.</summary>
        Public ReadOnly Property Height As Single
            Get
                Return m_bounds.Height
            End Get
        End Property

        ''' <summary>Places the table at x, y with the given size, split into cols columns and rows rows.</summary>
        Public Sub Init(x As Single, y As Single, width As Single, height As Single, cols As Integer, rows As Integer)
            m_bounds = New RectangleF(x, y, width, height)
            m_cols = Math.Max(1, cols)
            m_rows = Math.Max(1, rows)
        End Sub

        ''' <summary>Fills the fixed cells, then draws the frame and the cell lines.</summary>
        Public Sub Draw(g As Graphics)
            If Not (ColorBlackWhite Or OptimizedForFax) Then
                Using brush As New SolidBrush(ColorFixed)
                    For row As Integer = 0 To m_rows - 1
                        For col As Integer = 0 To m_cols - 1
                            If row = 0 Or col < FixedCols Then g.FillRectangle(brush, Cell(row, col))
                        Next
                    Next
                End Using
            End If
            Using pen As New Pen(Color.Black, LineWidth)
                For row As Integer = 0 To m_rows
                    Dim y = m_bounds.Top + row * m_bounds.Height / m_rows
                    g.DrawLine(pen, m_bounds.Left, y, m_bounds.Right, y)
                Next
                For col As Integer = 0 To m_cols
                    Dim x = m_bounds.Left + col * m_bounds.Width / m_cols
                    g.DrawLine(pen, x, m_bounds.Top, x, m_bounds.Bottom)
                Next
            End Using
        End Sub

        ''' <summary>Writes the marked-up text centred in the cell of the row and column (both from 0).</summary>
        Public Sub fTextMatrix(g As Graphics, row As Integer, col As Integer, text As String, style As FontStyle)
            Using font As New Font(Me.Font, style)
                Dim bounds = Cell(row, col)
                Dim width = m_text.Width(text, g, font)
                m_text.Draw(text, g, font, Brushes.Black, bounds.X + (bounds.Width - width) / 2, bounds.Y + (bounds.Height - font.GetHeight(g)) / 2)
            End Using
        End Sub

        Private Function Cell(row As Integer, col As Integer) As RectangleF
            Dim width = m_bounds.Width / m_cols
            Dim height = m_bounds.Height / m_rows
            Return New RectangleF(m_bounds.Left + col * width, m_bounds.Top + row * height, width, height)
        End Function

    End Class

End Namespace
