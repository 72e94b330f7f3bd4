' Draws one lattice girder section in plan as seven gray line segments: a rectangle outline, a
' center line and two diagonals. Each segment is clipped to stay inside one polygon and outside a
' set of other polygons. The constructor converts the clipping polygons to PointF lists first,
' because DrawSubElement and Clip read those lists, and then draws at once, so an instance is
' complete once constructed. Direction chooses whether the long side runs along Y (North, South)
' or along X (East, West), and which end the diagonals meet at. IsNotNullElement reports whether
' any segment survived clipping.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.ViewGraphic

Public Class LatticeGirderSubElementPlan
    Inherits vp_PartPicture

    ''' <summary>
    ''' Shared by all instances and read on every draw, so changing Width or Length affects every
    ''' element built afterwards; Width is the short side of the outline and Length the long side.
    ''' </summary>
    Public Shared Width As Double = 8
    Public Shared Length As Double = 20

    ''' <summary>
    ''' Init fills indices 0 to 6 and DrawSubElement uses them: 0 to 3 are the outline, 4 is the
    ''' center line, and 5 and 6 are the diagonals.
    ''' </summary>
    Private _subElement(7) As vp_Line
    ''' <summary>
    ''' Vertices of the polygon a segment must lie inside, filled by the constructor before drawing
    ''' starts.
    ''' </summary>
    Private _InsideClippingPolygonPoints As List(Of PointF) = New List(Of PointF)
    ''' <summary>
    ''' One vertex list per area a segment must stay out of; with no areas, only the inside polygon
    ''' clips.
    ''' </summary>
    Private _OutsideClippingPolygonPoints As List(Of List(Of PointF)) = New List(Of List(Of PointF))
    ''' <summary>
    ''' Set by Clip once a segment of non-trivial length has been added, and never reset afterwards.
    ''' </summary>
    Private _IsNotNullElement As Boolean = False

    Public Sub New(viewPort As vp_Viewport, direction As LatticeGirderDirection, startPoint As vp_Point,
                   insideClippingPolygon As vp_Polygon, outsideClippingAreas As List(Of vp_Polygon))

        Me.Viewport = viewPort

        For i = 0 To insideClippingPolygon.Count - 1
            _InsideClippingPolygonPoints.Add(LatticeGirderPlan.CPntF(insideClippingPolygon.Point(i)))
        Next
        For Each outsideClippingArea In outsideClippingAreas
            Dim list = New List(Of PointF)
            For i = 0 To outsideClippingArea.Count - 1
                list.Add(LatticeGirderPlan.CPntF(outsideClippingArea.Point(i)))
            Next
            _OutsideClippingPolygonPoints.Add(list)
        Next

        DrawSubElement(direction, startPoint)

    End Sub

    Public ReadOnly Property IsNotNullElement As Boolean
        Get
            Return _IsNotNullElement
        End Get
    End Property

    ''' <summary>
    ''' North and South draw the same upright outline and center line, Width wide and Length tall
    ''' from startPoint, and differ only in the diagonals: North runs them from the bottom corners
    ''' to the top midpoint, South from the top corners to the bottom midpoint. Example for North at
    ''' (0,0): outline (0,0)-(8,20), center line at x=4, diagonals (0,0)-(4,20) and (8,0)-(4,20).
    ''' East and West lie with Length along X, and their diagonals meet at the right midpoint for
    ''' East and at the left midpoint for West.
    ''' </summary>
    Private Sub DrawSubElement(direction As LatticeGirderDirection, startPoint As vp_Point)

        Init()

        Select Case direction
            Case LatticeGirderDirection.North
                Clip(startPoint.X, startPoint.Y, startPoint.X, startPoint.Y + Length, _subElement(0))
                Clip(startPoint.X, startPoint.Y + Length, startPoint.X + Width, startPoint.Y + Length, _subElement(1))
                Clip(startPoint.X + Width, startPoint.Y + Length, startPoint.X + Width, startPoint.Y, _subElement(2))
                Clip(startPoint.X + Width, startPoint.Y, startPoint.X, startPoint.Y, _subElement(3))
                Clip(startPoint.X + Width / 2, startPoint.Y, startPoint.X + Width / 2, startPoint.Y + Length, _subElement(4))
                Clip(startPoint.X, startPoint.Y, startPoint.X + Width / 2, startPoint.Y + Length, _subElement(5))
                Clip(startPoint.X + Width, startPoint.Y, startPoint.X + Width / 2, startPoint.Y + Length, _subElement(6))
            Case LatticeGirderDirection.South
                Clip(startPoint.X, startPoint.Y, startPoint.X, startPoint.Y + Length, _subElement(0))
                Clip(startPoint.X, startPoint.Y + Length, startPoint.X + Width, startPoint.Y + Length, _subElement(1))
                Clip(startPoint.X + Width, startPoint.Y + Length, startPoint.X + Width, startPoint.Y, _subElement(2))
                Clip(startPoint.X + Width, startPoint.Y, startPoint.X, startPoint.Y, _subElement(3))
                Clip(startPoint.X + Width / 2, startPoint.Y, startPoint.X + Width / 2, startPoint.Y + Length, _subElement(4))
                Clip(startPoint.X, startPoint.Y + Length, startPoint.X + Width / 2, startPoint.Y, _subElement(5))
                Clip(startPoint.X + Width, startPoint.Y + Length, startPoint.X + Width / 2, startPoint.Y, _subElement(6))
            Case LatticeGirderDirection.East
                Clip(startPoint.X, startPoint.Y, startPoint.X, startPoint.Y + Width, _subElement(0))
                Clip(startPoint.X, startPoint.Y + Width, startPoint.X + Length, startPoint.Y + Width, _subElement(1))
                Clip(startPoint.X + Length, startPoint.Y + Width, startPoint.X + Length, startPoint.Y, _subElement(2))
                Clip(startPoint.X + Length, startPoint.Y, startPoint.X, startPoint.Y, _subElement(3))
                Clip(startPoint.X, startPoint.Y + Width / 2, startPoint.X + Length, startPoint.Y + Width / 2, _subElement(4))
                Clip(startPoint.X, startPoint.Y, startPoint.X + Length, startPoint.Y + Width / 2, _subElement(5))
                Clip(startPoint.X, startPoint.Y + Width, startPoint.X + Length, startPoint.Y + Width / 2, _subElement(6))
            Case LatticeGirderDirection.West
                Clip(startPoint.X, startPoint.Y, startPoint.X, startPoint.Y + Width, _subElement(0))
                Clip(startPoint.X, startPoint.Y + Width, startPoint.X + Length, startPoint.Y + Width, _subElement(1))
                Clip(startPoint.X + Length, startPoint.Y + Width, startPoint.X + Length, startPoint.Y, _subElement(2))
                Clip(startPoint.X + Length, startPoint.Y, startPoint.X, startPoint.Y, _subElement(3))
                Clip(startPoint.X, startPoint.Y + Width / 2, startPoint.X + Length, startPoint.Y + Width / 2, _subElement(4))
                Clip(startPoint.X + Length, startPoint.Y, startPoint.X, startPoint.Y + Width / 2, _subElement(5))
                Clip(startPoint.X + Length, startPoint.Y + Width, startPoint.X, startPoint.Y + Width / 2, _subElement(6))
        End Select

    End Sub

    ''' <summary>
    ''' Creates each missing line and sets all seven to gray; lines that already exist are kept as
    ''' the same objects, so a repeated call does not replace lines already added to the picture.
    ''' </summary>
    Private Sub Init()

        If _subElement(0) Is Nothing Then _subElement(0) = New vp_Line
        If _subElement(1) Is Nothing Then _subElement(1) = New vp_Line
        If _subElement(2) Is Nothing Then _subElement(2) = New vp_Line
        If _subElement(3) Is Nothing Then _subElement(3) = New vp_Line
        If _subElement(4) Is Nothing Then _subElement(4) = New vp_Line
        If _subElement(5) Is Nothing Then _subElement(5) = New vp_Line
        If _subElement(6) Is Nothing Then _subElement(6) = New vp_Line

        _subElement(0).LineColor = Color.Gray
        _subElement(1).LineColor = Color.Gray
        _subElement(2).LineColor = Color.Gray
        _subElement(3).LineColor = Color.Gray
        _subElement(4).LineColor = Color.Gray
        _subElement(5).LineColor = Color.Gray
        _subElement(6).LineColor = Color.Gray

    End Sub

    ''' <summary>
    ''' Clips one segment in two stages: first against the inside polygon, keeping only the first
    ''' piece returned, then against each outside area in turn, each stage passing its first
    ''' remaining piece on to the next. Coordinates are narrowed to Single for the clipping calls
    ''' and converted back to vp_Point between stages. If the inside clip returns Nothing, or any
    ''' outside clip returns Nothing or no pieces, line is not added.
    ''' </summary>
    Private Sub Clip(x0 As Double, y0 As Double, x1 As Double, y1 As Double, line As vp_Line)

        Dim linesInside = New List(Of List(Of PointF))
        Dim linesOutSide = New List(Of List(Of PointF))

        linesInside = Clipping.PolygonIntersectsLines.GetLinesInSidePolygon(
            New PointF(CSng(x0), CSng(y0)), New PointF(CSng(x1), CSng(y1)), _InsideClippingPolygonPoints)

        If linesInside IsNot Nothing Then

            Dim pnt0 As vp_Point = LatticeGirderPlan.CvpPnt(linesInside(0)(0))
            Dim pnt1 As vp_Point = LatticeGirderPlan.CvpPnt(linesInside(0)(1))

            For Each outsidePoly In _OutsideClippingPolygonPoints
                linesOutSide.Clear()
                linesOutSide = Clipping.PolygonIntersectsLines.GetLinesOutSidePolygon(LatticeGirderPlan.CPntF(pnt0),
                                                                                      LatticeGirderPlan.CPntF(pnt1),
                                                                                      outsidePoly)
                ' The segment lies entirely within this excluded area, so nothing is drawn for it.
                If linesOutSide Is Nothing OrElse linesOutSide.Count = 0 Then Exit Sub
                pnt0 = LatticeGirderPlan.CvpPnt(linesOutSide(0)(0))
                pnt1 = LatticeGirderPlan.CvpPnt(linesOutSide(0)(1))
            Next

            ' A piece shrunk to a point by clipping would add an invisible line and set
            ' IsNotNullElement, so pieces of 0.001 or less are skipped.
            If Geo.Distance(pnt0, pnt1) > 0.001 Then
                Me.Add(line)
                line.SetValue(pnt0, pnt1)
                _IsNotNullElement = True
            End If

        End If

    End Sub

End Class
