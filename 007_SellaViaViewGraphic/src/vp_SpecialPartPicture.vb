' Builds the load symbols a structural viewport draws: a labelled point-load arrow, a uniform line
' load drawn as a rectangle with arrows, a trapezoidal load whose two ends are scaled to their
' values, and a small 3D pyramid arrowhead, plus event-argument classes for hover, click and drag.
' Each symbol is a composite part: its constructor creates the reused children once, and a
' SetValue call clears and rebuilds the generated geometry, then places the labels, rotates the
' group and copies the part's DXF layer to every child. Label content is chosen from
' Viewport.TextPortrayal at SetValue time, so changing that setting only shows after SetValue runs
' again. vp_LineLoad also plugs into the viewport's mouse handlers through IEditable.
#Region "Pointload Picture"

#Region "vp_PointLoad"
''' <summary>
''' Einzellast als vp_PartPicture-LastObjekt im Viewport
''' </summary>
''' <remarks></remarks>
Public Class vp_PointLoad
    Inherits vp_PolygonArrow

#Region "Members"
    ''' <summary>
    ''' All label variants are recomputed on every text update, but only the one picked by
    ''' Viewport.TextPortrayal is passed to _DLText; the others stay only in these fields.
    ''' </summary>
    Private _Text_String As String
    Private _Text_Number As String
    Private _Text_string_Number_Unit As String

    Private _DLText As vp_Text
#End Region

#Region "Properties"
    Public ReadOnly Property Text() As vp_Text
        Get
            Return _DLText
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Initialisierungsroutine für die Last
    ''' </summary>
    ''' <param name="viewport"></param>
    ''' <remarks></remarks>
    Sub New(ByRef viewport As vp_Viewport)
        MyBase.New(viewport)
        ' The label is created and added as a child once, so later SetValue calls only change its
        ' content and position instead of stacking new text objects.
        _DLText = New vp_Text
        Add(_DLText)
        _DLText.DXFColor = 7
    End Sub 'New

    ''' <summary>
    ''' Setzt die Lastparameter neu
    ''' </summary>
    ''' <param name="ax">Koordinate des Angriffpunktes der Last</param>
    ''' <param name="ay">Koordinate des Angriffpunktes der Last</param>
    ''' <param name="length">Länge des Pfeils der Last</param>
    ''' <param name="angle">Winkel im Grad mit der die Last skaliert wird</param>
    ''' <param name="text">Textteil für die Beschriftung der Last</param>
    ''' <param name="number1">Numerischer Wert für Beschriftung</param>
    ''' <param name="number2">Divisor  für Beschriftung</param>
    ''' <remarks></remarks>
    Public Overloads Sub SetValue(ax As Double, ay As Double, length As Double, angle As Double, text As String, number1 As Double, number2 As Double)
        ' The arrow is placed before the label because SetText reads its anchor from the arrow's
        ' outline points.
        Call SetValue(ax, ay, length, angle)
        Call SetText(text, number1, number2)
    End Sub 'SetValue

    Public Overloads Sub SetValue(ax As Double, ay As Double, length As Double, shankWidth As Double, headFactor As Double, angle As Double, text As String, number1 As Double, number2 As Double)
        ' Same as the short overload, but the shank width and head factor are also forwarded to
        ' the arrow geometry.
        Call SetValue(ax, ay, length, shankWidth, headFactor, angle)
        Call SetText(text, number1, number2)
    End Sub 'SetValue

    Public Overloads Sub SetValue(unit As String, ax As Double, ay As Double, length As Double, angle As Double, text As String, number1 As Double, number2 As Double)
        Call SetValue(ax, ay, length, angle)
        ' The unit variant anchors the label at outline(0) instead of outline(3) and can show
        ' text, number and unit together.
        Call SetTextUnit(unit, text, number1, number2)
    End Sub 'SetValue

    ''' <summary>
    ''' Builds a numeric label from whichever numbers are non-zero. Example: text "F", number1 5,
    ''' number2 2, unit "kN" give _Text_Number "5.0 / 2.0" (N1, current culture) and the combined
    ''' string "F = 5 / 2 kN"; with number2 0 they give "5.0" and "F = 5 kN".
    ''' </summary>
    Private Sub SetTextUnit(unit As String, text As String, number1 As Double, number2 As Double)
        _Text_String = text
        If (number1 <> 0.0 And number2 <> 0.0) Then
            _Text_Number = String.Format("{0} / {1}", number1.ToString("N1"), number2.ToString("N1"))
            _Text_string_Number_Unit = String.Format("{0} = {1} / {2} {3}", text, number1.ToString, number2.ToString, unit)
        Else
            If number1 <> 0.0 Then
                _Text_Number = String.Format("{0}", number1.ToString("N1"))
                _Text_string_Number_Unit = String.Format("{0} = {1} {2}", text, number1.ToString, unit)
            Else
                ' Reached when number1 is 0, including when both are 0, so a zero load still shows
                ' "0.0" here.
                _Text_Number = String.Format("{0}", number2.ToString("N1"))
                _Text_string_Number_Unit = String.Format("{0} = {1} {2}", text, number2.ToString, unit)
            End If
        End If

        Dim portrayal As String
        ' TextAndNumber and any unlisted portrayal value both show the combined text, number and
        ' unit string.
        Select Case Viewport.TextPortrayal
            Case vp_Viewport.eTextPortrayal.Number
                portrayal = _Text_Number
            Case vp_Viewport.eTextPortrayal.Text
                portrayal = _Text_String
            Case vp_Viewport.eTextPortrayal.TextAndNumber
                portrayal = _Text_string_Number_Unit
            Case Else
                portrayal = _Text_string_Number_Unit
        End Select

        ' The angle is reset before positioning, so the unit label is always laid out
        ' horizontally, whatever angle an earlier call left on _DLText.
        _DLText.Angle_DEG = 0
        _DLText.SetValue(outline(0).X, outline(0).Y, portrayal, Viewport.Font)

    End Sub 'SetTextUnit

    ''' <summary>
    ''' Like SetTextUnit but without a unit: it only switches between the number string and the
    ''' plain text, and it leaves _DLText.Angle_DEG unchanged.
    ''' </summary>
    Private Sub SetText(text As String, number1 As Double, number2 As Double)
        _Text_String = text
        If (number1 <> 0.0 And number2 <> 0.0) Then
            _Text_Number = String.Format("{0} / {1}", number1.ToString("N1"), number2.ToString("N1"))
        Else
            If number1 <> 0.0 Then
                _Text_Number = String.Format("{0}", number1.ToString("N1"))
            Else
                _Text_Number = String.Format("{0}", number2.ToString("N1"))
            End If
        End If

        Dim portrayal As String
        ' Every portrayal other than Number, TextAndNumber included, shows only the text part
        ' here.
        If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
            portrayal = _Text_Number
        Else
            portrayal = _Text_String
        End If

        _DLText.SetValue(outline(3).X, outline(3).Y, portrayal, Viewport.Font)

    End Sub 'SetText
#End Region

End Class 'vp_PointLoad
#End Region

#Region "Loadline"

#Region "MouseEventArgs"
'''<summary>Beim bewegen der maus über eine Linie löst diese eine Hoverfunktion aus</summary>
Public Class MouseOverEventArgs
    Inherits System.EventArgs
    ''' <summary>Mouse Over Object</summary>
    Private _MouseOverObject As IMouseOver
    '''<summary>Das Property MouseOverObject liefert die momentanen MouseOver Eigenschaften</summary>
    Public ReadOnly Property MouseOverObject As IMouseOver
        Get
            Return _MouseOverObject
        End Get
    End Property
    '''<summary>Initialisierungsroutine für die MouseOver Funktion</summary>
    Public Sub New(mouseOverObject As IMouseOver)
        _MouseOverObject = mouseOverObject
    End Sub
End Class

'''<summary>löst OnMouseClick Ereignis aus</summary>
Public Class MouseClickEventArgs
    Inherits System.Windows.Forms.MouseEventArgs
    ''' <summary>Objekt auf welches sich die Funktion bezieht</summary>
    Private _MouseClickObject As IMouseClick
    '''<summary>Das Property MouseOverObject liefert die momentanen MouseClick Eigenschaften</summary>
    Public ReadOnly Property MouseOverObject As IMouseOver
        Get
            ' Returns the stored click object typed as IMouseOver.
            Return _MouseClickObject
        End Get
    End Property
    '''<summary>Initialisierungsroutine für die MouseClick Funktion</summary>
    Public Sub New(button As System.Windows.Forms.MouseButtons,
                   clicks As Integer, x As Integer, y As Integer,
                   delta As Integer, mouseClickObject As IMouseClick)
        MyBase.New(button, clicks, x, y, delta)
        _MouseClickObject = mouseClickObject
    End Sub
End Class

''' <summary>
''' Drag event data: besides the usual mouse fields it keeps the point where the drag began and the
''' object being dragged.
''' </summary>
Public Class MouseDragArgs
    Inherits System.Windows.Forms.MouseEventArgs

    Private _MouseDragObject As IDragable
    Private _MouseStart As Point

    '''<summary>Das Property MouseOverObject liefert die momentanen MouseDrag Eigenschaften</summary>
    Public ReadOnly Property MouseOverObject As IMouseOver
        Get
            ' CType throws InvalidCastException if the drag object does not implement IMouseOver;
            ' Nothing is passed through as Nothing.
            Return CType(_MouseDragObject, IMouseOver)
        End Get
    End Property
    '''<summary>Das Property MouseStart liefert den Startpunkt</summary>
    Public ReadOnly Property MouseStart As Point
        Get
            Return _MouseStart
        End Get
    End Property
    Public Sub New(mouseStart As Point,
                   button As System.Windows.Forms.MouseButtons,
                   clicks As Integer, x As Integer, y As Integer,
                   delta As Integer, mouseDragObject As IDragable)
        MyBase.New(button, clicks, x, y, delta)
        _MouseDragObject = mouseDragObject
        _MouseStart = mouseStart
    End Sub
End Class
#End Region

''' <summary>
''' Liniengesteuerte Last als vp_PartPicture-LastObjekt im Viewport
''' </summary>
''' <remarks></remarks>
Public Class vp_LineLoad
    Inherits vp_PartPicture
    Implements IEditable

#Region "Members"
    Private _Text_String As String
    Private _Text_Number As String

    Private _DLText As vp_Text
    Private _Poly As vp_RectangleP
    ''' <summary>
    ''' Font created by SetHightLighting and owned by this object; each new highlight call disposes
    ''' the previous one.
    ''' </summary>
    Private _HighlightFont As Font

    ''' <summary>
    ''' The defaults take effect for the first SetValue: blue lines and arrow heads drawn.
    ''' </summary>
    Private _LineColor As Color = Color.Blue
    Private _ShowHead As Boolean = True
    Private _ID As String = String.Empty
    Private _Enabled As Boolean = True
#End Region

#Region "Properties"
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(value As Color)
            ' Only a real change is propagated. Reflection sets LineColor on every child that has
            ' a property of that name, so children without it are skipped and lines created later
            ' pick up _LineColor in SetValue.
            If _LineColor <> value Then
                _LineColor = value

                For i As Integer = 0 To List.Count - 1
                    Dim pInfo As Reflection.PropertyInfo = List(i).GetType.GetProperty("LineColor")
                    If Not pInfo Is Nothing Then pInfo.SetValue(List(i), _LineColor, Nothing)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read only while SetValue builds the arrows; changing it has no visible effect until the next
    ''' SetValue.
    ''' </summary>
    Public Property ShowHead() As Boolean
        Get
            Return _ShowHead
        End Get
        Set(value As Boolean)
            _ShowHead = value
        End Set
    End Property

    ''' <summary>
    ''' Startpoint is the outline's first corner and is the reference point MoveTo measures from.
    ''' </summary>
    Public ReadOnly Property Startpoint() As vp_Point
        Get
            Return _Poly(0)
        End Get
    End Property

    Public ReadOnly Property Endpoint() As vp_Point
        Get
            Return _Poly(1)
        End Get
    End Property
#End Region

#Region "Constructors, Destructors, and Op Overloads"
    ''' <summary>
    ''' Initialisierungsroutine für die Last
    ''' </summary>
    ''' <param name="_Viewport"></param>
    ''' <remarks></remarks>
    Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        ' The outline and label are the children kept across rebuilds; SetValue re-adds them after
        ' clearing.
        _Poly = New vp_RectangleP
        Add(_Poly)
        _DLText = New vp_Text
        Add(_DLText)
        _DLText.DXFColor = 7
    End Sub 'New
#End Region

#Region "Methods"
    ''' <summary>
    ''' Setzt die Lastparameter neu
    ''' </summary>
    ''' <param name="x0">x des unteren anfangs Punktes der Last</param>
    ''' <param name="y0">y des unteren anfangs Punktes der Last</param>
    ''' <param name="lenght">Länge der Last (auch negative Werte)</param>
    ''' <param name="height">Höhe der Last</param>
    ''' <param name="Angle">Winkel im Grad mit der die Last skaliert wird</param>
    ''' <param name="text">Textteil für die Beschriftung der Last</param>
    ''' <param name="number1">Numerischer Wert für Beschriftung</param>
    ''' <param name="number2">Divisor  für Beschriftung</param>
    ''' <remarks></remarks>
    Public Sub SetValue(x0 As Double, y0 As Double, lenght As Double, height As Double, Angle As Double, Text As String, Number1 As Double, Number2 As Double)

        Dim cText As String
        ' The drawing always runs to the right of x0 with the absolute length; the sign of lenght
        ' is not used for geometry.
        Dim ln As Double = System.Math.Abs(lenght)
        ' Arrow spacing starts at three quarters of the height. Example: height 4 gives distHead
        ' 3; ln 10 gives CInt(3.33) - 1 = 2 intervals, then distHead becomes 10 / 2 = 5, so arrows
        ' stand at x0, x0+5 and x0+10.
        Dim distHead As Double = height / 4.0 * 3.0
        Dim anzHead As Integer
        Dim halfHeadHeight As Double = height / 10.0
        ' Clear drops every generated line from the last call; only the outline and label are
        ' added back, so repeated calls do not accumulate arrows.
        Clear()
        Add(_Poly)
        Add(_DLText)

        ' A zero height would give a zero spacing, so two intervals are used instead.
        If distHead <> 0 Then
            anzHead = CInt(ln / distHead) - 1
        Else
            anzHead = 2
        End If
        distHead = ln / anzHead

        _Poly.SetValueC(x0, y0, ln, height)
        ' Colours are set on each call because _Poly survives rebuilds, while the new lines get
        ' their colour as they are created.
        _Poly.LineColor = _LineColor : _Poly.DXFColor = 5

        Dim xPos As Double = x0
        Dim i As Integer
        For i = 0 To anzHead
            ' Interior positions only: the first and last positions lie on the rectangle's own
            ' sides, so a vertical line there would double them.
            If i <> 0 And i <> anzHead Then
                Dim lHead As vp_Line
                lHead = New vp_Line
                Add(lHead)
                lHead.LineColor = _LineColor
                lHead.DXFColor = 5
                lHead.SetValue(xPos, y0, xPos, y0 + height)
            End If
            If _ShowHead Then
                Dim lShank, lHead As vp_Line
                lShank = New vp_Line
                Add(lShank)
                lShank.LineColor = _LineColor
                lShank.DXFColor = 5
                lHead = New vp_Line
                Add(lHead)
                lHead.LineColor = _LineColor
                lHead.DXFColor = 5
                ' Each head is a V opening upward from the base. Example: height 4 gives
                ' halfHeadHeight 0.4, so the two strokes run from (xPos, y0) to (xPos-0.4, y0+0.8)
                ' and (xPos+0.4, y0+0.8).
                lShank.SetValue(xPos, y0, xPos - halfHeadHeight, y0 + halfHeadHeight * 2)
                lHead.SetValue(xPos, y0, xPos + halfHeadHeight, y0 + halfHeadHeight * 2)
            End If
            xPos += distHead
        Next

        _Text_String = Text
        ' Unlike vp_PointLoad, both numbers are always shown here, zeros included, e.g. "3.0 /
        ' 0.0".
        _Text_Number = String.Format("{0} / {1}", Number1.ToString("N1"), Number2.ToString("N1"))

        If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
            cText = _Text_Number
            ' In number mode a load whose two values are both 0 gets no label; in every other mode
            ' the label is forced visible.
            _DLText.Visible = Not (Number1 = 0.0 And Number2 = 0.0)
        Else
            _DLText.Visible = True
            cText = _Text_String
        End If
        ' The label is centred horizontally between the first two outline points and placed at the
        ' height of point 2.
        _DLText.SetValue((_Poly(0).X + _Poly(1).X) / 2.0, _Poly(2).Y, cText, Viewport.Font)
        _DLText.Angle_DEG = Angle
        _DLText.HorizontalAlignment = StringAlignment.Center

        ' Rotation comes last, after every child exists, and turns the group about the outline's
        ' first point; an angle of 0 skips it.
        If Angle <> 0 Then MyBase.Drive(_Poly(0), Angle)

        ' An empty part layer leaves each child's own layer untouched; otherwise every child,
        ' label included, is put on the part's layer.
        If DXFLayer.Length > 0 Then
            For index = 0 To Me.List.Count - 1
                List(index).DXFLayer = DXFLayer
            Next
        End If

    End Sub 'SetValue

    Protected Overrides Sub MoveTo(x As Double, y As Double, z As Double)
        ' Turns an absolute target into an offset from Startpoint. Example: Startpoint (2, 3, 0)
        ' and MoveTo(5, 3, 0) call Move(3, 0, 0).
        Call Move(x - Startpoint.X, y - Startpoint.Y, z - Startpoint.Z)
    End Sub
#End Region

#Region "Edit Interface"

    ''' <summary>
    ''' Editing is the same switch as mouse clicking; both properties read and write
    ''' _allowMouseClick.
    ''' </summary>
    Public Property allowEdit As Boolean Implements IEditable.allowEdit
        Get
            Return allowMouseClick
        End Get
        Set(value As Boolean)
            allowMouseClick = value
        End Set
    End Property

    Public Property allowMouseClick As Boolean Implements IEditable.allowMouseClick
        Get
            Return _allowMouseClick
        End Get
        Set(value As Boolean)
            ' Registering only on a change keeps the part from being added twice to the viewport's
            ' click list. The CType throws InvalidCastException if the viewport does not implement
            ' IMouseClickHandler.
            If _allowMouseClick <> value Then
                _allowMouseClick = value
                If _allowMouseClick Then
                    CType(Viewport, IMouseClickHandler).Add(Me)
                Else
                    CType(Viewport, IMouseClickHandler).Remove(Me)
                End If
            End If
        End Set
    End Property

    Public Property allowHightlighting As Boolean Implements IEditable.allowHightlighting
        Get
            Return _allowHightlighting
        End Get
        Set(value As Boolean)
            _allowHightlighting = value
        End Set
    End Property

    Private _allowHightlighting As Boolean = True

    Private _allowMouseOver As Boolean = False

    Public Property allowMouseOver As Boolean Implements IEditable.allowMouseOver
        Get
            Return _allowMouseOver
        End Get
        Set(value As Boolean)
            ' Same register-on-change rule as allowMouseClick, against the viewport's
            ' IMouseOverHandler.
            If _allowMouseOver <> value Then
                _allowMouseOver = value
                If _allowMouseOver Then
                    CType(Viewport, IMouseOverHandler).Add(Me)
                Else
                    CType(Viewport, IMouseOverHandler).Remove(Me)
                End If
            End If
        End Set
    End Property

    Public Property ID As String Implements IEditable.ID
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property

    Private _allowMouseClick As Boolean = False
    Public Function MouseOver(e As MouseEventArgs) As Boolean Implements IMouseOver.MouseOver
        ' Only the label is hit-tested, so hovering over the outline or arrows does not count as
        ' mouse-over.
        Return _DLText.IsMouseOver(e)
    End Function

    ''' <summary>
    ''' Highlighting colours the label like the lines and underlines it; clearing it goes back to
    ''' black regular text. The new font is derived from the label's current font and assigned
    ''' before the previous highlight font is disposed, then the part is redrawn at once on g.
    ''' </summary>
    Public Sub SetHightLighting(g As Drawing.Graphics, hightLighting As Boolean) Implements IHightLighting.SetHightLighting
        Dim oldFont As Font = _HighlightFont
        If hightLighting Then
            _DLText.Color = _LineColor
            Dim style As FontStyle = FontStyle.Underline
            _HighlightFont = New Font(_DLText.Font, style)
        Else
            _DLText.Color = Color.Black
            _HighlightFont = New Font(_DLText.Font, FontStyle.Regular)
        End If
        _DLText.Font = _HighlightFont
        If oldFont IsNot Nothing Then oldFont.Dispose()
        Me.Draw(g)
    End Sub

    ''' <summary>
    ''' Shadows the base Tag only to expose it through IEditable; it reads and writes the same base
    ''' value.
    ''' </summary>
    Public Shadows Property Tag As Object Implements IEditable.Tag
        Get
            Return MyBase.Tag
        End Get
        Set(value As Object)
            MyBase.Tag = value
        End Set
    End Property
#End Region

End Class 'vp_LineLoad
#End Region

#Region "vp_TrapezoidalLoad"
''' <summary>
''' Trapezlast als vp_PartPicture-LastObjekt im Viewport
''' </summary>
''' <remarks></remarks>
Public Class vp_TrapezoidalLoad
    Inherits vp_PartPicture

#Region "Members"
    Private _TextStringLeft As String
    Private _TextNumberLeft As String
    Private _TextStringRight As String
    Private _TextNumberRight As String
    Private _DLTextLeft As vp_Text
    Private _DLTextRight As vp_Text
    ''' <summary>
    ''' Declared as a general polygon because SetValue rebuilds its points as a four-corner
    ''' trapezoid, even though a rectangle object is created for it.
    ''' </summary>
    Private _Poly As vp_Polygon
    Private _LineColor As Color = Color.Blue
    Private _ShowHead As Boolean = True
    Private _ID As String = String.Empty
    Private _Enabled As Boolean = True
#End Region

#Region "Properties"

    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(value As Color)
            If _LineColor <> value Then
                _LineColor = value

                For i As Integer = 0 To List.Count - 1
                    Dim pInfo As Reflection.PropertyInfo = List(i).GetType.GetProperty("LineColor")
                    If Not pInfo Is Nothing Then pInfo.SetValue(List(i), _LineColor, Nothing)
                Next
            End If
        End Set
    End Property

    Public Property ShowHead() As Boolean
        Get
            Return _ShowHead
        End Get
        Set(value As Boolean)
            _ShowHead = value
        End Set
    End Property

    Public ReadOnly Property Startpoint() As vp_Point
        Get
            Return _Poly(0)
        End Get
    End Property

    Public ReadOnly Property Endpoint() As vp_Point
        Get
            Return _Poly(1)
        End Get
    End Property

#End Region

#Region "Constructors, Destructors, and Op Overloads"
    ''' <summary>
    ''' Initialisierungsroutine für die Last
    ''' </summary>
    ''' <param name="_Viewport"></param>
    ''' <remarks></remarks>
    Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        _Poly = New vp_RectangleP
        Add(_Poly)
        _DLTextLeft = New vp_Text
        Add(_DLTextLeft)
        _DLTextLeft.DXFColor = 7
        _DLTextRight = New vp_Text
        Add(_DLTextRight)
        _DLTextRight.DXFColor = 7
    End Sub 'New
#End Region

#Region "Methods"
    ''' <summary>
    ''' Setzt die Lastparameter neu
    ''' </summary>
    ''' <param name="x0">x des unteren anfangs Punktes der Last</param>
    ''' <param name="y0">y des unteren anfangs Punktes der Last</param>
    ''' <param name="lenght">Länge der Last (auch negative Werte)</param>
    ''' <param name="maxHeight">Maximale Höhe der Last</param>
    ''' <param name="Angle">Winkel im Grad mit der die Last skaliert wird</param>
    ''' <param name="TextLeft">Textteil für die Beschriftung der linken Seite der Last</param>
    ''' <param name="TextRight">Textteil für die Beschriftung der rechten Seite der Last</param>
    ''' <param name="ValueLeft">Numerischer Wert auf der linken Seite</param>
    ''' <param name="ValueRight">Numerischer Wert auf der rechten Seite</param>
    ''' <remarks></remarks>
    Public Sub SetValue(x0 As Double, y0 As Double, lenght As Double, maxHeight As Double, Angle As Double, TextLeft As String, TextRight As String, ValueLeft As Double, ValueRight As Double, showHead As Boolean)
        ' This overload stores showHead in the field, so it also affects later calls of the
        ' shorter overload.
        _ShowHead = showHead
        Call SetValue(x0, y0, lenght, maxHeight, Angle, TextLeft, TextRight, ValueLeft, ValueRight)
    End Sub

    Public Sub SetValue(x0 As Double, y0 As Double, lenght As Double, maxHeight As Double, Angle As Double, TextLeft As String, TextRight As String, ValueLeft As Double, ValueRight As Double)

        Dim portrayalLeft As String, portrayalRight As String
        Dim ln As Double = System.Math.Abs(lenght)
        ' Same spacing rule as vp_LineLoad, but without the minus one. Example: maxHeight 4 and ln
        ' 10 give CInt(3.33) = 3 intervals of 3.33, arrows at x0, x0+3.33, x0+6.67 and x0+10.
        Dim distHead As Double = maxHeight / 4.0 * 3.0
        Dim anzHead As Integer
        Dim halfHeadHeight As Double = maxHeight / 10.0
        ' Ordinates are scaled so that the larger absolute end value reaches maxHeight.
        ' Example: left 2, right -4 and maxHeight 4 give a left height of 2 and a right height
        ' of -4. If both values are 0, maxValue is 0 and the heights would become NaN.
        Dim maxValue As Double = System.Math.Max(System.Math.Abs(ValueLeft), System.Math.Abs(ValueRight))
        ' Everything is cleared first, including the outline and labels, which are only added back
        ' when the values can be drawn.
        Clear()

        ' A NaN height, or both values 0, leaves the object empty after Clear, with no outline,
        ' labels or arrows.
        If Not Double.IsNaN(maxHeight) AndAlso maxValue <> 0 Then
            Add(_Poly)
            Add(_DLTextLeft)
            Add(_DLTextRight)

            If distHead <> 0 Then
                anzHead = CInt(ln / distHead)
            Else
                anzHead = 2
            End If
            distHead = ln / anzHead

            ' Corners run bottom-left, bottom-right, top-right, top-left, built around the origin
            ' and then shifted by (x0, y0). Each end height is maxHeight times its value over
            ' maxValue, so a negative value puts that corner below the base.
            _Poly.Clear()
            _Poly.NewPoint(0, 0)
            _Poly.NewPoint(ln, 0)
            _Poly.NewPoint(ln, maxHeight * ValueRight / maxValue)
            _Poly.NewPoint(0, maxHeight * ValueLeft / maxValue)
            _Poly.LineColor = _LineColor
            _Poly.DXFColor = 5
            _Poly.Move(x0, y0)

            Dim xPos As Double = x0
            Dim yValue As Double
            Dim signY As Integer
            Dim i As Integer
            For i = 0 To anzHead
                ' The load value at the current arrow position; its sign decides whether the arrow
                ' head opens up or down.
                yValue = SellaVia.Math.MathPlus.Interpolation(x0, ValueLeft, x0 + lenght, ValueRight, xPos)
                signY = System.Math.Sign(yValue)
                If i <> 0 And i <> anzHead Then
                    Dim lHead As vp_Line
                    lHead = New vp_Line
                    Add(lHead)
                    lHead.LineColor = _LineColor
                    lHead.DXFColor = 5
                    ' Interior lines run from the base to the scaled load value at that position,
                    ' following the sloped top edge.
                    lHead.SetValue(xPos, y0, xPos, y0 + maxHeight * yValue / maxValue)
                End If
                If _ShowHead Then
                    Dim lShank, lHead As vp_Line
                    lShank = New vp_Line
                    Add(lShank)
                    lShank.LineColor = _LineColor
                    lShank.DXFColor = 5
                    lHead = New vp_Line
                    Add(lHead)
                    lHead.LineColor = _LineColor
                    lHead.DXFColor = 5
                    ' The sign flips the head for negative loads; where the value is exactly 0,
                    ' signY is 0 and both strokes lie flat on the base.
                    lShank.SetValue(xPos, y0, xPos - halfHeadHeight, y0 + halfHeadHeight * 2 * signY)
                    lHead.SetValue(xPos, y0, xPos + halfHeadHeight, y0 + halfHeadHeight * 2 * signY)
                End If
                xPos += distHead
            Next

            _TextStringLeft = TextLeft
            _TextStringRight = TextRight
            ' The numbers are formatted with N1 in the current culture, without the text part.
            _TextNumberLeft = ValueLeft.ToString("N1")
            _TextNumberRight = ValueRight.ToString("N1")

            If Viewport.TextPortrayal = vp_Viewport.eTextPortrayal.Number Then
                portrayalLeft = _TextNumberLeft
                portrayalRight = _TextNumberRight
                ' In number mode an end whose value is 0 hides its label; other modes show both
                ' labels.
                _DLTextLeft.Visible = ValueLeft <> 0.0
                _DLTextRight.Visible = ValueRight <> 0.0
            Else
                _DLTextLeft.Visible = True
                _DLTextRight.Visible = True
                portrayalLeft = _TextStringLeft
                portrayalRight = _TextStringRight
            End If
            ' Each label sits on its own top corner: left on point 3, right on point 2.
            _DLTextLeft.SetValue(_Poly(3).X, _Poly(3).Y, portrayalLeft, Viewport.Font)
            _DLTextLeft.Angle_DEG = Angle
            _DLTextLeft.HorizontalAlignment = StringAlignment.Center

            _DLTextRight.SetValue(_Poly(2).X, _Poly(2).Y, portrayalRight, Viewport.Font)
            _DLTextRight.Angle_DEG = Angle
            _DLTextRight.HorizontalAlignment = StringAlignment.Center

            ' As in vp_LineLoad, the rotation runs after all children exist and turns about the
            ' outline's first corner.
            If Angle <> 0 Then MyBase.Drive(_Poly(0), Angle)

            If DXFLayer.Length > 0 Then
                For index = 0 To Me.List.Count - 1
                    List(index).DXFLayer = DXFLayer
                Next
            End If
        End If
    End Sub 'SetValue

    Protected Overrides Sub MoveTo(x As Double, y As Double, z As Double)
        ' Same absolute-to-offset conversion as vp_LineLoad.MoveTo, relative to the trapezoid's
        ' first corner.
        Call Move(x - Startpoint.X, y - Startpoint.Y, z - Startpoint.Z)
    End Sub
#End Region

End Class 'vp_TrapezoidalLoad
#End Region

#Region "ArrowHead"
''' <summary>
''' Square pyramid arrowhead made of four triangular side faces and a square base, all in one colour
''' used for both outline and fill.
''' </summary>
<Serializable()>
Friend Class ArrowHead
    Inherits vp_PartPicture

    Private mLineColor As Color

    Public Sub New()
        ' Green is the starting colour for the faces until LineColor is set.
        mLineColor = Color.Green
    End Sub

    Public Property LineColor() As Color
        Get
            ' The stored colour is returned through Viewport.ConvertColor, so the getter can
            ' differ from the value last set.
            LineColor = Viewport.ConvertColor(mLineColor)
        End Get
        Set(value As Color)
            If mLineColor <> value Then
                mLineColor = value

                ' Both LineColor and FillColor are set on each child that has them, keeping
                ' outline and fill the same colour.
                Dim pInfo As Reflection.PropertyInfo
                For i As Integer = 0 To List.Count - 1
                    Dim pType As Type = List(i).GetType

                    pInfo = pType.GetProperty("LineColor")
                    If Not pInfo Is Nothing Then pInfo.SetValue(List(i), mLineColor, Nothing)

                    pInfo = pType.GetProperty("FillColor")
                    If Not pInfo Is Nothing Then pInfo.SetValue(List(i), mLineColor, Nothing)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds the pyramid with its tip at insertPoint and its base heigth further along Z. Example:
    ''' tip (0,0,0), width 2, heigth 3 give the first face (0,0,0), (1,-1,3), (-1,-1,3) and the base
    ''' square (±1, ±1, 3).
    ''' </summary>
    Public Overloads Sub SetValue(insertPoint As vp_Point,
                                  width As Double, heigth As Double,
                                  alfaX As Double, alfaY As Double, alfaZ As Double)
        Clear()
        Dim pl As vp_Polygon

        pl = New vp_Polygon
        Add(pl)
        pl.CreatePoints(3)
        pl.SetPoint(0, insertPoint.X, insertPoint.Y, insertPoint.Z)
        pl.SetPoint(1, insertPoint.X + width / 2.0, insertPoint.Y - width / 2.0, insertPoint.Z + heigth)
        pl.SetPoint(2, insertPoint.X - width / 2.0, insertPoint.Y - width / 2.0, insertPoint.Z + heigth)
        pl.FillColor = mLineColor
        pl.LineColor = mLineColor

        ' Each copy is cloned from the previous, already turned face, so the Z turns add up and
        ' the four faces end in four different directions around the tip.
        pl = CType(pl.Clone, vp_Polygon)
        Add(pl)
        pl.DriveXYZ(insertPoint, 0, 0, 90)

        pl = CType(pl.Clone, vp_Polygon)
        Add(pl)
        pl.DriveXYZ(insertPoint, 0, 0, 90)

        pl = CType(pl.Clone, vp_Polygon)
        Add(pl)
        pl.DriveXYZ(insertPoint, 0, 0, 90)

        ' The base closes the pyramid and shares its edges with the four faces.
        pl = New vp_Polygon
        Add(pl)
        pl.CreatePoints(4)
        pl.SetPoint(0, insertPoint.X - width / 2.0, insertPoint.Y - width / 2.0, insertPoint.Z + heigth)
        pl.SetPoint(1, insertPoint.X + width / 2.0, insertPoint.Y - width / 2.0, insertPoint.Z + heigth)
        pl.SetPoint(2, insertPoint.X + width / 2.0, insertPoint.Y + width / 2.0, insertPoint.Z + heigth)
        pl.SetPoint(3, insertPoint.X - width / 2.0, insertPoint.Y + width / 2.0, insertPoint.Z + heigth)
        pl.FillColor = mLineColor
        pl.LineColor = mLineColor

        ' The finished pyramid is turned about its tip by the requested angles in one step.
        DriveXYZ(insertPoint, alfaX, alfaY, alfaZ)

        If DXFLayer.Length > 0 Then
            For index As Integer = 0 To List.Count - 1
                List(index).DXFLayer = DXFLayer
            Next
        End If
    End Sub

    '''<summary>Bewegt das Bauteil um die angegebene Menge. Falls Angles alle 0 sind wird nur 
    ''' verschoben</summary>
    Public Overrides Sub DriveXYZ(DrivePoint As vp_Point, angleX As Double, angleY As Double, angleZ As Double)
        ' Only polygon children are driven; any other child type stays where it is.
        For i As Integer = 0 To List.Count - 1
            If TypeOf List(i) Is vp_Polygon Then
                CType(List(i), vp_Polygon).DriveXYZ(DrivePoint, angleX, angleY, angleZ)
            End If
        Next
        SetMinMax()
    End Sub
End Class
#End Region

#End Region
