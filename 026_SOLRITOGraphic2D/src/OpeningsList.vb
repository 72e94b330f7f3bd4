' Keeps the graphics for all openings of a position, each with two lines drawn from a shared point
' (lineP1) to its tangent points. Init rebuilds everything from the position's geometry: opening i
' is openingList(i), and its lines are lineList(2i) and lineList(2i+1). That index pairing is what
' DrawOpeningLines depends on. When event handling is on, the openings are registered for mouse
' dragging and a drag redraws that opening's lines. Focus events on an Opening model highlight or
' unhighlight the matching graphic.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.ViewGraphic
Imports SellaVia.Math
Public Class OpeningsList
    Inherits AGraphicItem
    Private position As HDBPosition
    Private lineList As New List(Of vp_Line)
    Private openingList As New List(Of OpeningGraphic)
    Private lineP1 As New PointD()
    Private _lineVisible As Boolean = True
    Private focusService As IFocusService
    Private m_withEventHandling As Boolean
    ''' <summary>
    ''' Drag registration and focus highlighting happen only when withEventHandling is True; a
    ''' missing focus service just skips the focus subscriptions.
    ''' </summary>
    Public Sub New(ByVal _Viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(_Viewport, serviceContainer)
        m_withEventHandling = withEventHandling
        focusService = serviceContainer.GetService(Of IFocusService)()
        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            AddHandler focusService.GotFocus, AddressOf OnGotFocus
            AddHandler focusService.LostFocus, AddressOf OnLostFocus
        End If
    End Sub
    ''' <summary>
    ''' Clears first so that calling it again, as Modify does, does not duplicate shapes, drag
    ''' registrations or handlers.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As HDBPosition)
        Me.Clear()
        Me.position = position
        For i As Integer = 0 To position.Geometry.OpeningsList.Count - 1
            Dim opening = position.Geometry.OpeningsList(i)
            Dim op = New OpeningGraphic(Viewport, opening, Me.ServiceContainer)
            Add(op)
            openingList.Add(op)
            ' Two lines are created per opening, one for each tangent, and take the current
            ' LineVisible setting.
            Dim l = New vp_Line(Viewport)
            Add(l)
            lineList.Add(l)
            l.Visible = _lineVisible
            l = New vp_Line(Viewport)
            Add(l)
            lineList.Add(l)
            l.Visible = _lineVisible
            If m_withEventHandling Then
                Viewport.MouseDragAdd(op)
                AddHandler op.Dragged, AddressOf DrawOpeningLines
            End If
        Next
    End Sub
    Public Overrides Sub InitPrinting(specification As String)

    End Sub
    ''' <summary>
    ''' Rebuilds everything from the stored position whatever the property was, so Init must have
    ''' run first.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        Me.Init(position)
    End Sub
    ''' <summary>
    ''' The given point becomes the common start of every tangent line; each opening is moved and
    ''' then its lines are recomputed from it.
    ''' </summary>
    Public Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double)
        lineP1.X = x
        lineP1.Y = y
        For i As Integer = 0 To openingList.Count - 1
            openingList(i).MoveTo(x, y)
            DrawOpeningLines(openingList(i))
        Next
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return openingList.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal i As Integer) As OpeningGraphic
        Get
            Return openingList(i)
        End Get
    End Property
    ''' <summary>
    ''' Walks backwards so that RemoveAt does not shift items not yet visited; draggable items are
    ''' unregistered and their Dragged handler removed before removal.
    ''' </summary>
    Public Overrides Sub Clear()
        For i = Me.Collection.Count - 1 To 0 Step -1
            If (TypeOf Me.Collection(i) Is IDragable) Then
                Viewport.MouseDragRemove(DirectCast(Me.Collection(i), IDragable))
                If (TypeOf Me.Collection(i) Is OpeningGraphic) AndAlso m_withEventHandling Then RemoveHandler CType(Me.Collection(i), OpeningGraphic).Dragged, AddressOf DrawOpeningLines
            End If
            Me.Collection.RemoveAt(i)
        Next
        lineList.Clear()
        openingList.Clear()
    End Sub

    ''' <summary>
    ''' Finds the line pair by reference index; for an opening not in the list, IndexOf gives -1 and
    ''' the list access throws. A missing tangent point collapses its line to (0,0)-(0,0).
    ''' </summary>
    Private Sub DrawOpeningLines(ByRef opening As OpeningGraphic)
        Dim Index As Integer = openingList.IndexOf(opening)
        Dim l = lineList(Index * 2)
        Dim nP1 As New PointD(), nP2 As New PointD()
        If opening.DY = 0 Then
            SellaVia.Math.Geo.TangentToCircle(lineP1, New PointD(opening.Bounds.Left + opening.Bounds.Width / 2, CDbl(opening.Bounds.Top + opening.Bounds.Height / 2)), opening.DX / 2, opening.DX, nP1, nP2)
        Else
            Calculation_TangentToRectangleOpening(opening, nP1, nP2)
        End If
        If nP1 Is Nothing Then
            l.SetValue(0, 0, 0, 0)
        Else
            l.SetValue(lineP1.X, lineP1.Y, nP1.X, nP1.Y)
        End If
        l = lineList(Index * 2 + 1)
        If nP2 Is Nothing Then
            l.SetValue(0, 0, 0, 0)
        Else
            l.SetValue(lineP1.X, lineP1.Y, nP2.X, nP2.Y)
        End If
    End Sub
    ''' <summary>
    ''' Applies only on a change, to the existing lines and to lines created by later Init calls.
    ''' </summary>
    Public WriteOnly Property LineVisible As Boolean
        Set(value As Boolean)
            If Not (value = _lineVisible) Then
                _lineVisible = value
                For Each vp_Line As vp_Line In lineList
                    vp_Line.Visible = value
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' Takes the tangents to the opening's bounding box, then for the listed design codes widens
    ''' the two directions when the gap they cut across the opening is narrower than the geometric
    ''' mean of its sides.
    ''' </summary>
    Private Sub Calculation_TangentToRectangleOpening(ByVal opening As OpeningGraphic, ByRef nP1 As PointD, ByRef nP2 As PointD)

        SellaVia.Math.Geo.TangentToRectangle(lineP1, opening.Bounds.Left, opening.Bounds.Top, opening.Bounds.Width, opening.Bounds.Height, (opening.Bounds.Width + opening.Bounds.Height) / 2, nP1, nP2)

        Select Case position.Common.DesignCode
            Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
                If Not (nP1 Is Nothing Or nP2 Is Nothing) Then
                    Dim cm As New Vector2D(lineP1)
                    Dim v1 As Vector2D = New Vector2D(nP1) - cm
                    Dim v2 As Vector2D = New Vector2D(nP2) - cm
                    Dim l1 = v1.Length
                    Dim l2 = v2.Length
                    ' Tangent directions that are opposite (180° apart) give no usable wedge, so
                    ' both points are cleared and both lines collapse.
                    If Math.Abs(VectorGeo.GetAngleBetweenTwoVectors(v1, v2) - 180.0) < 0.0001 Then
                        nP1 = Nothing
                        nP2 = Nothing
                        Exit Sub
                    End If
                    Dim bisector As Vector2D = VectorGeo.BisectorsOfAnAngle(v1, v2)
                    Dim list = New List(Of Vector2D)
                    list.Add(New Vector2D(opening.Bounds.Left, opening.Bounds.Bottom) - cm)
                    list.Add(New Vector2D(opening.Bounds.Right, opening.Bounds.Bottom) - cm)
                    list.Add(New Vector2D(opening.Bounds.Left, opening.Bounds.Top) - cm)
                    list.Add(New Vector2D(opening.Bounds.Right, opening.Bounds.Top) - cm)
                    ' Relative to the start point, the four corners are sorted by distance and the
                    ' second nearest is kept.
                    Dim corner As Vector2D = list.OrderBy(Function(v) v.Length).ToList()(1)
                    Dim n As Vector2D = bisector.Normal
                    Dim v5 = corner + n
                    ' A line through that corner, perpendicular to the bisector, cuts the two
                    ' tangent rays at s2 and s3; their distance is compared with sqrt(width ×
                    ' height), e.g. 40 × 10 gives 20.
                    Dim s2 = VectorGeo.IntersectionLineLine(New Vector2D(), v1, corner, v5)
                    Dim s3 = VectorGeo.IntersectionLineLine(New Vector2D(), v2, corner, v5)
                    Dim lange_Staebe = (s3 - s2).Length
                    Dim Laenge_Lichtmasse = Math.Sqrt(opening.Bounds.Width * opening.Bounds.Height)
                    If lange_Staebe < Laenge_Lichtmasse Then
                        ' Each end is moved outward along the normal by half the shortfall, e.g.
                        ' 20 - 14 gives 3. The sign follows which side of v1 the vector v2 lies
                        ' on.
                        Dim differenz = (Laenge_Lichtmasse - lange_Staebe) / 2
                        Dim d_Vector = New Vector2D(n)
                        If Not VectorGeo.IsPointOnRightSide(New Vector2D(), v1, v2) Then differenz *= -1
                        d_Vector *= differenz
                        Dim s2s = s3 + d_Vector
                        d_Vector.Negate()
                        Dim s3s = s2 + d_Vector

                        ' Only the new directions are kept: each is rescaled to a tangent's
                        ' original length and written into the existing point objects.
                        s3s.Normalize()
                        s2s.Normalize()
                        s3s *= l1
                        s2s *= l2
                        s3s += cm
                        s2s += cm
                        nP1.X = s3s.X
                        nP1.Y = s3s.Y
                        nP2.X = s2s.X
                        nP2.Y = s2s.Y
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Removes only the focus subscriptions made in the constructor.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            RemoveHandler focusService.GotFocus, AddressOf OnGotFocus
            RemoveHandler focusService.LostFocus, AddressOf OnLostFocus
        End If
    End Sub
    Private Sub OnGotFocus(sender As Object, e As EventArgs)
        ' Focus events carry the model Opening as sender; the matching graphic is found by
        ' reference and ignored if absent.
        If TypeOf sender Is Opening Then
            Dim opening = openingList.Where(Function(n) n.Opening Is sender).FirstOrDefault()
            If opening IsNot Nothing Then opening.Highlight(True)
        End If
    End Sub
    Private Sub OnLostFocus(sender As Object, e As EventArgs)
        If TypeOf sender Is Opening Then
            Dim opening = openingList.Where(Function(n) n.Opening Is sender).FirstOrDefault()
            If opening IsNot Nothing Then opening.Highlight(False)
        End If
    End Sub


End Class
