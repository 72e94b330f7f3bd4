' Draws a framed table cell that holds up to four texts: one above and one below a horizontal
' middle line, and one in each of the left and right halves. Plain text is centred in its area
' with MidFormat. Text that contains a "</.../.../>" tag goes through SellaVia.FString instead.
' For that text, GetPurText first removes the tags so the real width can be measured, and the
' tagged text is then placed so that its visible part ends at the right edge of its area.
Imports System.Drawing

Friend Class ColumnSpan2Cell
    Inherits BaseCell


    Private Property LeftFormat As StringFormat
    Private Property RightFormat As StringFormat
    Private Property MidFormat As StringFormat
    Private Property TopFormat As StringFormat
    Private Property BottomFormat As StringFormat
    Public Property Font As Font
    Public Property TopText As String
    Public Property LeftText As String
    Public Property RightText As String
    Public Property BottomText As String
    ''' <summary>
    ''' When False, the horizontal line at half height is left out.
    ''' </summary>
    Public Property MidLineVisible As Boolean = True


    ''' <summary>
    ''' The parameter order is top, bottom, right, left, which differs from the order of the
    ''' properties; mixing up callers' arguments swaps the texts. The cell is framed on all four
    ''' sides.
    ''' </summary>
    Public Sub New(font As Font, topText As String, bottomText As String, rightText As String, leftText As String)
        Me.Font = font
        LeftFormat = New StringFormat() With {.LineAlignment = StringAlignment.Far, .Alignment = StringAlignment.Near}
        RightFormat = New StringFormat() With {.LineAlignment = StringAlignment.Far, .Alignment = StringAlignment.Far}
        TopFormat = New StringFormat() With {.LineAlignment = StringAlignment.Near, .Alignment = StringAlignment.Center}
        MidFormat = New StringFormat() With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Center}
        BottomFormat = New StringFormat() With {.LineAlignment = StringAlignment.Far, .Alignment = StringAlignment.Center}
        Me.TopText = topText
        Me.LeftText = leftText
        Me.RightText = rightText
        Me.BottomText = bottomText
        Me.FrameCell = EFrameCell.left Or EFrameCell.right Or EFrameCell.top Or EFrameCell.bottom

    End Sub

    Public Overrides Sub Draw(g As Graphics, rect As RectangleF)
        ' Background and frame go first so the texts are painted on top of them.
        MyBase.Draw(g, rect)

        ' TopText
        Dim span As Integer = 1
        ' Es wird nur ein Abstand von 1 gemacht.
        ' Eigentlich sollte der span mit der Groesse des Fontes gerechnet werden.
        Dim topRect As New RectangleF(rect.X, rect.Y + span, rect.Width, rect.Height / 2.0F)
        If Not String.IsNullOrEmpty(TopText) Then
            If Not System.Text.RegularExpressions.Regex.IsMatch(TopText, "</.*/.*/>") Then
                g.DrawString(TopText, Font, Brushes.Black, topRect, MidFormat)
            Else
                With New SellaVia.FString()
                    Dim purText As String = GetPurText(TopText)
                    Dim purSize As SizeF = g.MeasureString(purText, Font)
                    ' FString is given a starting point and not a rectangle, so x is the right
                    ' edge minus the measured width of the tag-free text. y is the vertical middle
                    ' of the top area.
                    .Draw(TopText, g, Font, Brushes.Black, topRect.X + topRect.Width - purSize.Width, topRect.Y + topRect.Height / 2.0F)
                End With
            End If
        End If

        ' BottomText
        If Not String.IsNullOrEmpty(BottomText) Then
            If Not System.Text.RegularExpressions.Regex.IsMatch(BottomText, "</.*/.*/>") Then
                topRect = New RectangleF(rect.X, rect.Y + rect.Height / 2.0F, rect.Width, rect.Height / 2.0F)
                g.DrawString(BottomText, Font, Brushes.Black, topRect, MidFormat)
            Else
                ' The tagged branch uses a different rectangle that starts at a third of the
                ' height. With a height of 30, the rectangle starts at Y+10 and is 15 high, so the
                ' draw point Y+10+5 lands on Y+15, the middle line.
                topRect = New RectangleF(rect.X, rect.Y + rect.Height / 3.0F, rect.Width, rect.Height / 2.0F)
                With New SellaVia.FString()
                    Dim purText As String = GetPurText(BottomText)
                    Dim purSize As SizeF = g.MeasureString(purText, Font)
                    .Draw(BottomText, g, Font, Brushes.Black, topRect.X + topRect.Width - purSize.Width, topRect.Y + topRect.Height / 3.0F)
                End With
            End If
        End If

        ' LeftText
        topRect = New RectangleF(rect.X + span, rect.Y, rect.Width / 2.0F - 2 * span, rect.Height)
        If Not String.IsNullOrEmpty(LeftText) Then
            g.DrawString(LeftText, Font, Brushes.Black, topRect, MidFormat)
        End If

        ' RightText
        topRect = New RectangleF(rect.X + rect.Width / 2.0F + span, rect.Y, rect.Width / 2.0F - 2 * span, rect.Height)
        If Not String.IsNullOrEmpty(RightText) Then
            If Not System.Text.RegularExpressions.Regex.IsMatch(RightText, "</.*/.*/>") Then
                g.DrawString(RightText, Font, Brushes.Black, topRect, MidFormat)
            Else
                With New SellaVia.FString()
                    Dim purText As String = GetPurText(RightText)
                    Dim purSize As SizeF = g.MeasureString(purText, Font)
                    .Draw(RightText, g, Font, Brushes.Black, topRect.X + topRect.Width - purSize.Width, topRect.Y + topRect.Height / 3.0F)
                End With
            End If
        End If


        ' Mid
        If MidLineVisible Then
            Using midPen As New Pen(Brushes.Black, 0.25)
                ' Drawn last, so the line lies over any text that reaches the middle.
                g.DrawLine(midPen, rect.X, rect.Y + rect.Height / 2.0F, rect.X + rect.Width, rect.Y + rect.Height / 2.0F)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Returns the text with each "&lt;/name/content/&gt;" tag replaced by its content, so
    ''' "&lt;/b/12/&gt; kN" becomes "12 kN". A match that contains "TAB" is removed entirely, so tab
    ''' markers add no width to the measurement.
    ''' </summary>
    Private Function GetPurText(text As String) As String
        Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(text, "</ *\w* */( *[^/]* *)/>")
        For Each match As System.Text.RegularExpressions.Match In matches
            Dim str As String = match.Value
            Dim subStr As String = match.Groups(1).Value
            If (str.Contains("TAB")) Then
                subStr = ""
            End If

            Dim subStrReplace As String = subStr
            text = text.Replace(str, subStrReplace)
        Next
        Return text
    End Function
End Class
