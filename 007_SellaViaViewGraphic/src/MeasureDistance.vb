''' <summary>
''' Runs a two-click distance measurement on the viewport's Cover control. Start hooks the mouse and
''' key handlers and swaps in the measuring cursor. Each accepted click snaps to the nearest vertex,
''' segment midpoint or circle or arc point that SearchPoint finds in the parent's visible element
''' tree: the first click sets the start point and the next sets the end point. While a start point
''' exists, each mouse move repaints the UnderCover image and draws a snap marker and a rubber-band
''' line. StopMeasure unhooks the handlers, restores the cursor and raises Stoped; AbortMeasure does
''' the same after discarding both points.
''' </summary>
Public Class MeasureDistance
    Implements IMeasureDistance
    Private _IsMeasuring As Boolean = False
    Private _Parent As vp_ViewBase = Nothing
    Private _StartPoint As vp_Point = Nothing
    Private _EndPoint As vp_Point = Nothing
    Private _tmpPoint As vp_Point = Nothing
    Private _MousePoint As PointF = Nothing
    ''' <summary>
    ''' Holds the best snap distance found so far during one search. It is reset to Double.MaxValue
    ''' before each search so that any hit inside the radius can win.
    ''' </summary>
    Private _minMouseDistance As Double = Double.MaxValue
    ''' <summary>
    ''' Measured in screen pixels against XDraw and YDraw coordinates. It also sets the half-size of
    ''' the marker drawn around the start point.
    ''' </summary>
    Private _SnapRadius As Integer = 5
    ''' <summary>
    ''' The cursor is read from an embedded resource, and the resource name must match the manifest
    ''' name exactly. It is made on the first Start, so a picture drawn without a screen needs none.
    ''' </summary>
    Private _MeasureCursor As Cursor
    ''' <summary>
    ''' Keeps the Cover's cursor from before Start so that StopMeasure can put it back.
    ''' </summary>
    Private _BufferCursor As Cursor
    ''' <summary>
    ''' Records the kind of point last snapped and picks the marker shape in Cover_MouseMove. Clear
    ''' does not reset it.
    ''' </summary>
    Private _PointType As EPointType = EPointType.EndPoint
    Public Event Started As IMeasureDistance.StartedEventHandler Implements IMeasureDistance.Started
    Public Event Stoped As IMeasureDistance.StopedEventHandler Implements IMeasureDistance.Stoped

#Region "Public Property"
    Public Sub New(ByVal parent As vp_ViewBase)
        _Parent = parent
    End Sub
    Public ReadOnly Property Distance() As Double Implements IMeasureDistance.Distance
        Get
            ' Returns zero until both points are set, and also after an abort, which clears them.
            If _StartPoint Is Nothing Or _EndPoint Is Nothing Then Return 0
            Return Geo.Distance(_StartPoint, _EndPoint)
        End Get
    End Property

    Public ReadOnly Property EndPoint() As vp_Point Implements IMeasureDistance.EndPoint
        Get
            Return _EndPoint
        End Get
    End Property

    Public ReadOnly Property IsMeasuring() As Boolean Implements IMeasureDistance.IsMeasuring
        Get
            Return _IsMeasuring
        End Get
    End Property

    Public ReadOnly Property StartPoint() As vp_Point Implements IMeasureDistance.StartPoint
        Get
            Return _StartPoint
        End Get
    End Property
#End Region
#Region "Public Sub"
    Public Sub Start() Implements IMeasureDistance.Start
        ' Without a Cover nothing is hooked, the flag stays false and Started is not raised.
        If Not _Parent.Viewport.Cover Is Nothing Then
            AddHandler _Parent.Viewport.Cover.MouseDown, AddressOf Cover_MouseDown
            AddHandler _Parent.Viewport.Cover.MouseMove, AddressOf Cover_MouseMove
            AddHandler _Parent.Viewport.Cover.KeyDown, AddressOf Cover_KeyDown
            ' Clear runs before measuring begins, so a new measurement never reuses the previous
            ' run's points.
            Clear()
            _BufferCursor = _Parent.Viewport.Cover.Cursor
            If _MeasureCursor Is Nothing Then _MeasureCursor = New Cursor(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SellaVia.ViewGraphic.MeasureCursor.cur"))
            _Parent.Viewport.Cover.Cursor = _MeasureCursor
            _IsMeasuring = True
            OnStarted()
        End If
    End Sub
    ''' <summary>
    ''' The points are cleared before stopping. After an abort, StartPoint and EndPoint are Nothing
    ''' and Distance is 0, while a normal stop leaves them readable.
    ''' </summary>
    Public Sub AbortMeasure() Implements IMeasureDistance.AbortMeasure
        Clear()
        StopMeasure()
    End Sub
#End Region
#Region "Private Event"
    Private Sub Cover_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A right click aborts at any stage. Before a start point exists only a left click is
        ' taken; if nothing lies inside the snap radius, GetPoint returns Nothing, the start stays
        ' unset and the user simply clicks again.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            AbortMeasure()
        ElseIf StartPoint Is Nothing Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                _StartPoint = GetPoint(e)
            End If
        Else
            ' Once a start exists, any button other than right tries to set the end point.
            ' Measuring stops only when that snap succeeds; otherwise it keeps waiting.
            _EndPoint = GetPoint(e)
            If EndPoint IsNot Nothing Then StopMeasure()
        End If
    End Sub
    Private Sub Cover_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If StartPoint IsNot Nothing Then
            ' The whole Cover is repainted from the UnderCover bitmap on every move, which wipes
            ' the previous rubber-band line before the new one is drawn.
            Dim TransformRect As New Rectangle(0, 0, _Parent.Viewport.Cover.Width, _Parent.Viewport.Cover.Height)
            Using g As Graphics = _Parent.Viewport.Cover.CreateGraphics
                ' TransformPoint is called on StartPoint before its XDraw and YDraw are read for
                ' the marker and the line.
                _Parent.Viewport.TransformPoint(StartPoint)
                g.DrawImage(_Parent.Viewport.UnderCover, 0, 0, TransformRect, GraphicsUnit.Pixel)
                Select Case _PointType
                    Case EPointType.CircleMidPoint
                        g.DrawEllipse(Pens.ForestGreen, New RectangleF(StartPoint.XDraw - _SnapRadius, StartPoint.YDraw - _SnapRadius, 2 * _SnapRadius, 2 * _SnapRadius))
                    Case EPointType.EndPoint
                        g.DrawRectangle(Pens.ForestGreen, New Rectangle(CInt(StartPoint.XDraw - _SnapRadius), CInt(StartPoint.YDraw - _SnapRadius), 2 * _SnapRadius, 2 * _SnapRadius))
                    Case EPointType.MidPoint
                        Dim points() As PointF = {New PointF(StartPoint.XDraw - _SnapRadius, StartPoint.YDraw + _SnapRadius), New PointF(StartPoint.XDraw + _SnapRadius, StartPoint.YDraw + _SnapRadius), New PointF(StartPoint.XDraw, StartPoint.YDraw - _SnapRadius)}
                        g.DrawPolygon(Pens.ForestGreen, points)
                End Select
                ' The line runs from the snapped start in screen coordinates to the raw, unsnapped
                ' mouse position.
                g.DrawLine(Pens.Black, CSng(StartPoint.XDraw), CSng(StartPoint.YDraw), CSng(e.X), CSng(e.Y))
            End Using
        End If
    End Sub
    Private Sub Cover_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyData
            Case Keys.Escape
                AbortMeasure()
        End Select
    End Sub
#End Region
#Region "Private Sub"
    ''' <summary>
    ''' Resets the search state and walks the whole element tree from the parent. It returns the
    ''' closest candidate, or Nothing if none lies within range.
    ''' </summary>
    Private Function GetPoint(ByVal e As MouseEventArgs) As vp_Point
        _MousePoint = e.Location
        _tmpPoint = Nothing
        _minMouseDistance = Double.MaxValue
        SearchPoint(_Parent)
        Return _tmpPoint
    End Function

    Private Sub SearchPoint(ByVal comp As vp_ViewBase)
        If comp Is Nothing OrElse comp.List Is Nothing Then Return
        Dim dist As Double = 0
        For i As Integer = 0 To comp.List.Count - 1
            ' Invisible elements are skipped together with all their children, because the
            ' recursive call sits inside this check.
            If comp.List(i).Visible Then
                If TypeOf comp.List(i) Is vp_Line Then
                    Dim tmpFB As vp_Line = comp.List(i)
                    dist = System.Math.Sqrt(((_MousePoint.X - tmpFB.StartPoint.XDraw) ^ 2 + (_MousePoint.Y - tmpFB.StartPoint.YDraw) ^ 2))
                    ' The candidate must beat both the radius and the running minimum with a
                    ' strict <, so on a tie the earlier candidate in walk order wins. For example,
                    ' with the mouse at (10, 10), a line start drawn at (13, 13) is about 4.24
                    ' away and snaps, while one at (13, 14) is exactly 5 away and does not.
                    If dist < _SnapRadius And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = tmpFB.StartPoint
                        _PointType = EPointType.EndPoint
                    End If
                    dist = System.Math.Sqrt(((_MousePoint.X - tmpFB.EndPoint.XDraw) ^ 2 + (_MousePoint.Y - tmpFB.EndPoint.YDraw) ^ 2))
                    If dist < 5 And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = tmpFB.EndPoint
                        _PointType = EPointType.EndPoint
                    End If
                    'set MidPoint
                    Dim xM As Double = (tmpFB.EndPoint.XDraw + tmpFB.StartPoint.XDraw) / 2
                    Dim yM As Double = (tmpFB.EndPoint.YDraw + tmpFB.StartPoint.YDraw) / 2
                    dist = System.Math.Sqrt(((_MousePoint.X - xM) ^ 2 + (_MousePoint.Y - yM) ^ 2))
                    If dist < 5 And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        ' The midpoint is tested in screen coordinates, but the returned point is
                        ' a new vp_Point built from the model X and Y values, not an existing
                        ' element point.
                        _tmpPoint = New vp_Point((tmpFB.EndPoint.X + tmpFB.StartPoint.X) / 2, (tmpFB.EndPoint.Y + tmpFB.StartPoint.Y) / 2)
                        _PointType = EPointType.MidPoint
                    End If
                ElseIf TypeOf comp.List(i) Is vp_PolyLine Then
                    Dim polyLine As vp_PolyLine = comp.List(i)
                    For j As Integer = 0 To polyLine.Count - 1
                        dist = System.Math.Sqrt(((_MousePoint.X - polyLine(j).XDraw) ^ 2 + (_MousePoint.Y - polyLine(j).YDraw) ^ 2))
                        If dist < _SnapRadius And dist < _minMouseDistance Then
                            _minMouseDistance = dist
                            _tmpPoint = polyLine(j)
                            _PointType = EPointType.EndPoint
                        End If
                        ' Mod wraps the last vertex to index 0, and index 0 then fails the check.
                        ' An open polyline therefore offers no midpoint for a closing segment.
                        Dim index As Integer = (j + 1) Mod polyLine.Count
                        If index > 0 Then
                            Dim xM As Double = (polyLine(index).XDraw + polyLine(j).XDraw) / 2
                            Dim yM As Double = (polyLine(index).YDraw + polyLine(j).YDraw) / 2
                            dist = System.Math.Sqrt(((_MousePoint.X - xM) ^ 2 + (_MousePoint.Y - yM) ^ 2))
                            If dist < 5 And dist < _minMouseDistance Then
                                _minMouseDistance = dist
                                _tmpPoint = New vp_Point((polyLine(index).X + polyLine(j).X) / 2, (polyLine(index).Y + polyLine(j).Y) / 2)
                                _PointType = EPointType.MidPoint
                            End If
                        End If
                    Next
                ElseIf TypeOf comp.List(i) Is vp_Polygon Then
                    Dim polygon As vp_Polygon = comp.List(i)
                    For j As Integer = 0 To polygon.Count - 1
                        dist = System.Math.Sqrt(((_MousePoint.X - polygon(j).XDraw) ^ 2 + (_MousePoint.Y - polygon(j).YDraw) ^ 2))
                        If dist < _SnapRadius And dist < _minMouseDistance Then
                            _minMouseDistance = dist
                            _tmpPoint = polygon(j)
                            _PointType = EPointType.EndPoint
                        End If
                        ' For a polygon the wrap to vertex 0 is kept, so the segment from the last
                        ' vertex back to the first also offers a midpoint.
                        Dim index As Integer = (j + 1) Mod polygon.Count
                        Dim xM As Double = (polygon(index).XDraw + polygon(j).XDraw) / 2
                        Dim yM As Double = (polygon(index).YDraw + polygon(j).YDraw) / 2
                        dist = System.Math.Sqrt(((_MousePoint.X - xM) ^ 2 + (_MousePoint.Y - yM) ^ 2))
                        If dist < 5 And dist < _minMouseDistance Then
                            _minMouseDistance = dist
                            _tmpPoint = New vp_Point((polygon(index).X + polygon(j).X) / 2, (polygon(index).Y + polygon(j).Y) / 2)
                            _PointType = EPointType.MidPoint
                        End If
                    Next
                ElseIf TypeOf comp.List(i) Is vp_Circle Then
                    ' A circle offers only its centre point; the arc branch below also offers the
                    ' start, middle and end points.
                    Dim circle As vp_Circle = comp.List(i)
                    dist = System.Math.Sqrt(((_MousePoint.X - circle.MPoint.XDraw) ^ 2 + (_MousePoint.Y - circle.MPoint.YDraw) ^ 2))
                    If dist < _SnapRadius And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = circle.MPoint
                        _PointType = EPointType.CircleMidPoint
                    End If
                ElseIf TypeOf comp.List(i) Is vp_Arc Then
                    Dim arc As vp_Arc = comp.List(i)
                    dist = System.Math.Sqrt(((_MousePoint.X - arc.MPoint.XDraw) ^ 2 + (_MousePoint.Y - arc.MPoint.YDraw) ^ 2))
                    If dist < _SnapRadius And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = arc.MPoint
                        _PointType = EPointType.CircleMidPoint
                    End If
                    dist = System.Math.Sqrt(((_MousePoint.X - arc.StartPoint.XDraw) ^ 2 + (_MousePoint.Y - arc.StartPoint.YDraw) ^ 2))
                    If dist < _SnapRadius And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = arc.StartPoint
                        _PointType = EPointType.EndPoint
                    End If
                    dist = System.Math.Sqrt(((_MousePoint.X - arc.MidPoint.XDraw) ^ 2 + (_MousePoint.Y - arc.MidPoint.YDraw) ^ 2))
                    If dist < 5 And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = arc.MidPoint
                        _PointType = EPointType.MidPoint
                    End If
                    dist = System.Math.Sqrt(((_MousePoint.X - arc.EndPoint.XDraw) ^ 2 + (_MousePoint.Y - arc.EndPoint.YDraw) ^ 2))
                    If dist < 5 And dist < _minMouseDistance Then
                        _minMouseDistance = dist
                        _tmpPoint = arc.EndPoint
                        _PointType = EPointType.EndPoint
                    End If
                End If
                ' Each visible element is searched recursively through its own child list. Because
                ' the minimum is shared, the closest hit across the entire tree wins.
                SearchPoint(comp.List(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Resets the points and the search state but leaves the handlers, the cursor and _PointType
    ''' untouched.
    ''' </summary>
    Private Sub Clear()
        _StartPoint = Nothing
        _EndPoint = Nothing
        _tmpPoint = Nothing
        _minMouseDistance = Double.MaxValue
    End Sub
    Private Enum EPointType
        EndPoint
        MidPoint
        CircleMidPoint
    End Enum
#End Region

    ''' <summary>
    ''' Removes the same handler addresses that Start added. Invalidate makes the Cover repaint,
    ''' which drops the rubber-band drawing. Stoped is raised even when there is no Cover.
    ''' </summary>
    Public Sub StopMeasure()
        If Not _Parent.Viewport.Cover Is Nothing Then
            RemoveHandler _Parent.Viewport.Cover.MouseDown, AddressOf Cover_MouseDown
            RemoveHandler _Parent.Viewport.Cover.MouseMove, AddressOf Cover_MouseMove
            RemoveHandler _Parent.Viewport.Cover.KeyDown, AddressOf Cover_KeyDown
            _Parent.Viewport.Cover.Cursor = _BufferCursor
            _Parent.Viewport.Cover.Invalidate()
        End If

        _IsMeasuring = False
        OnStoped()
    End Sub
    Protected Sub OnStarted()
        RaiseEvent Started(Me, EventArgs.Empty)
    End Sub
    Protected Sub OnStoped()
        RaiseEvent Stoped(Me, EventArgs.Empty)
    End Sub
End Class
