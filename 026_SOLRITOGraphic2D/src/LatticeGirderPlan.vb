' Draws a plan view of lattice girders laid over a slab region around a column. The layout is
' rebuilt from a position's bond-proof results and two perimeters supplied by a perimeter service.
' SetLatticeGirder drives each build: GetReqDistance yields the clear spacing between girders, the
' column size plus twice the last entry's lu gives the span, and GetLatticeGirderCount decides how
' many girders fit. GetUGTS supplies the outer and inner outlines which, together with the
' openings, clip the girders placed by ArrangeLatticeGirder. Init must run before any build
' because every step reads the stored position. With event handling on, the calculation service's
' Calculated and Cleared events rebuild or empty the drawing, and Dispose detaches those handlers.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic

''' <summary>
''' After a build the item's children are only the clipped girder elements and one dimension line.
''' The outline and opening polygons are added just for the duration of the build and removed at its
''' end.
''' </summary>
Public Class LatticeGirderPlan
    Inherits AGraphicItem

#Region "Field"
    ''' <summary>
    ''' Stays Nothing when the container has no calculation service; in that case no event handlers
    ''' are attached or detached.
    ''' </summary>
    Private _calculationService As ICalculationService = Nothing
    ''' <summary>
    ''' Read by GetUGTS; when it is Nothing the outlines come back empty and the outline polygons
    ''' have no points.
    ''' </summary>
    Private _perimeterService As IPerimeterService = Nothing
    ''' <summary>
    ''' Clear spacing between neighbouring girders, from GetReqDistance. A zero value stops the
    ''' build before any girder is counted, which also keeps the pitch in GetLatticeGirderCount
    ''' above zero.
    ''' </summary>
    Private _distance As SellaVia.Measurement.Linear

    ''' <summary>
    ''' The lu of the last bond-proof entry. It is added on both sides of the column to get the span
    ''' that girders are counted over.
    ''' </summary>
    Private _columnDistance As SellaVia.Measurement.Linear
    Private _bondproof As IBondProofResults
    Private _position As HDBPosition
    ''' <summary>
    ''' Extra shift applied to the whole drawing at the end of each build. Clear and the Cleared
    ''' handler reset it to the origin, so it must be set again after those calls.
    ''' </summary>
    Private _offSet As System.Drawing.PointF = New System.Drawing.PointF(0, 0)
    ''' <summary>
    ''' One unit, used both to push selected outline edges outward in GetUGTS and as the gap each
    ''' girder row keeps from the middle line in ArrangeLatticeGirder.
    ''' </summary>
    Private Const _axisDistance As Double = 1
    ''' <summary>
    ''' Reused across builds. Vertical layouts set only its X and horizontal layouts only its Y, so
    ''' the other coordinate keeps whatever a previous build left in it.
    ''' </summary>
    Private _dimLineStartPoint As New vp_Point

    Private _dimLineLatticeGirderDistance As vp_Dimensional_Line
    Private m_withEventHandling As Boolean

#End Region

#Region "Ctor"

    ''' <summary>
    ''' Services are looked up once here. Handlers are wired only when withEventHandling is True and
    ''' a calculation service exists, which matches the test in Dispose.
    ''' </summary>
    Public Sub New(ByVal viewport As vp_Viewport, ByVal serviceContainer As IApplicationService, ByVal withEventHandling As Boolean)
        MyBase.New(viewport, serviceContainer)
        m_withEventHandling = withEventHandling
        _calculationService = serviceContainer.GetService(Of ICalculationService)()

        If m_withEventHandling AndAlso _calculationService IsNot Nothing Then
            AddHandler _calculationService.Cleared, AddressOf OnCalculation_Cleared
            AddHandler _calculationService.Calculated, AddressOf OnCalculation_Calculated
        End If
        _perimeterService = serviceContainer.GetService(Of IPerimeterService)()
    End Sub

    ''' <summary>
    ''' Detaches exactly the handlers the constructor attached, under the same condition. Skipping
    ''' it leaves this item reachable from the service's events.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling AndAlso _calculationService IsNot Nothing Then
            RemoveHandler _calculationService.Calculated, AddressOf OnCalculation_Calculated
            RemoveHandler _calculationService.Cleared, AddressOf OnCalculation_Cleared
        End If
    End Sub

#End Region

#Region "Properties"

    Public Property OffSet As System.Drawing.PointF
        Get
            Return _offSet
        End Get
        Set
            _offSet = Value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Stores the position and applies colours and bindings only; no girders are built until Modify
    ''' or a Calculated event runs.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As HDBPosition)
        _position = position
        Me.setColorsAndBindings()
    End Sub

    Public Overrides Sub InitPrinting(ByVal specification As String)
        'Do nothing yet
    End Sub

    ''' <summary>
    ''' Rebuilds the whole layout whatever property changed, since changedProperty is not read, and
    ''' then reapplies colours and bindings to the new children.
    ''' </summary>
    Public Overrides Sub Modify(ByVal changedProperty As String)
        SetLatticeGirder()
        setColorsAndBindings()
    End Sub


    ''' <summary>
    ''' Besides emptying the children, resets the offset, so the next build is drawn at the origin
    ''' unless OffSet is set again.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        _offSet.X = 0
        _offSet.Y = 0
    End Sub

    ''' <summary>
    ''' Every exit below leaves the item empty because the base Clear runs first. Building in a
    ''' local frame shifted by half the rounded span keeps the outline, openings and girders in the
    ''' same coordinates until the final Move.
    ''' </summary>
    Private Sub SetLatticeGirder()

        Dim bauteilPoly As vp_Polygon = New vp_Polygon
        Dim openingPolygons As List(Of vp_Polygon) = New List(Of vp_Polygon)

        MyBase.Clear()
        ' Nothing is drawn unless the results are bond-proof results and the product is not a
        ' garage lift.
        If Not TypeOf _position.Results Is IBondProofResults Or _position.Common.Product = EProduct.GarageLift Then
            Exit Sub
        End If

        _bondproof = _position.Results

        If _bondproof Is Nothing OrElse _bondproof.BoundProofList Is Nothing OrElse _bondproof.BoundProofList.Count = 0 Then
            Exit Sub
        End If

        ' A zero spacing means no bond-proof entry has a usable required distance. Stopping here
        ' avoids a count that never reaches the span.
        _distance = GetReqDistance(_bondproof)

        If _distance.ValueSI = 0 Then
            Exit Sub
        End If

        _columnDistance = _bondproof.BoundProofList(_bondproof.BoundProofList.Count - 1).lu

        Dim defaultWidth As Double
        Dim defaultHeight As Double

        ' UnitCase 5 to 8 gives a square of side a + 2·lu. Case 9 swaps a and b when the column is
        ' at a left or right edge. Every other case uses a by b. For example, a = 40 cm and lu =
        ' 30 cm give 100 cm for cases 5 to 8.
        Select Case _position.Common.UnitCase

            Case 5 To 8
                defaultWidth = _position.Geometry.Column.a(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                defaultHeight = defaultWidth

            Case 9
                If _position.Geometry.Column.IsEdgeLeft Or _position.Geometry.Column.IsEdgeRight Then
                    defaultWidth = _position.Geometry.Column.b(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                    defaultHeight = _position.Geometry.Column.a(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                Else
                    defaultWidth = _position.Geometry.Column.a(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                    defaultHeight = _position.Geometry.Column.b(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                End If

            Case Else
                defaultWidth = _position.Geometry.Column.a(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
                defaultHeight = _position.Geometry.Column.b(Linear.cm) + 2 * _columnDistance.Value(Linear.cm)
        End Select

        ' The count is taken from the unrounded span, while the positions below use the rounded
        ' span.
        Dim countOfLastices As Integer = GetLatticeGirderCount(defaultWidth, defaultHeight)

        Dim modifiedWidth, modifiedHeight As Double
        ' The span along the girders is rounded up to an even number of sub-element lengths, then
        ' widened by two axis gaps and two units. With a span of 130 and a length of 20, ceil(6.5)
        ' = 7 rounds up to 8, giving 160 + 2·axisGap + 2. The cross span is left unchanged.
        Select Case _position.LatticeBeam.LatticeGriderOrientation
            Case EnumDictionary.LatticeGriderOrientation.Vertical
                Dim modifiedHeight1 = Math.Ceiling(defaultHeight / LatticeGirderSubElementPlan.Length)
                If modifiedHeight1 Mod 2 <> 0 Then
                    modifiedHeight1 += 1
                End If
                modifiedHeight = modifiedHeight1 * (LatticeGirderSubElementPlan.Length) + 2 * SlabPlan.axisGap + 2
                modifiedWidth = defaultWidth
            Case Else
                Dim modifiedWidth1 = Math.Ceiling(defaultWidth / LatticeGirderSubElementPlan.Length)
                If modifiedWidth1 Mod 2 <> 0 Then
                    modifiedWidth1 += 1
                End If
                modifiedWidth = modifiedWidth1 * (LatticeGirderSubElementPlan.Length) + 2 * SlabPlan.axisGap + 2
                modifiedHeight = defaultHeight
        End Select
        ' The outer outline becomes the inside clipping polygon; girder parts outside it are
        ' dropped by the element plans.
        Dim uGTSList As List(Of PointF) = GetUGTS("uGTS")

        Me.Add(bauteilPoly)

        For Each p As PointF In uGTSList
            bauteilPoly.NewPoint(CvpPnt(p))
        Next

        ' Moves the outline into the half-span-shifted frame that the girder positions are
        ' computed in.
        bauteilPoly.Move(modifiedWidth / 2, modifiedHeight / 2)

        ' The inner outline is collected with the openings, so it acts as an area the girders must
        ' stay out of.
        uGTSList = GetUGTS("uGTSi")
        Dim polygon As vp_Polygon = New vp_Polygon
        Me.Add(polygon)

        For Each p As PointF In uGTSList
            polygon.NewPoint(CvpPnt(p))
        Next

        polygon.Move(modifiedWidth / 2, modifiedHeight / 2)

        openingPolygons.Add(polygon) 'no opening, but to make it quicker, array is not empty.

        ' Openings are read in the same centimetre coordinates as the outlines and moved by the
        ' same half span so that they overlap the outline correctly.
        If Not _position.Geometry.OpeningsList Is Nothing AndAlso _position.Geometry.OpeningsList.Count <> 0 Then
            Dim lOpening As Opening
            For index As Integer = 0 To _position.Geometry.OpeningsList.Count - 1
                lOpening = _position.Geometry.OpeningsList(index)
                ' A zero dy marks a round opening of diameter dx. Its outline starts at the
                ' leftmost point and is closed by four 90° arcs of 32 segments each, giving a
                ' 128-segment approximation of the circle.
                If lOpening.dy(Linear.cm) = 0 Then
                    Dim radius = (lOpening.dx(Linear.cm)) / 2
                    Dim circle = New vp_Polygon
                    Me.Add(circle)
                    circle.LineColor = Color.Magenta
                    circle.NewPoint(lOpening.xs(Linear.cm) - radius, lOpening.ys(Linear.cm))
                    circle.CreateCurve(radius, 0, 90, 32)
                    circle.CreateCurve(0, radius, 90, 32)
                    circle.CreateCurve(-radius, 0, 90, 32)
                    circle.CreateCurve(0, -radius, 90, 32)
                    circle.Move(modifiedWidth / 2, modifiedHeight / 2)
                    openingPolygons.Add(circle)
                Else
                    ' Any other opening is a dx by dy rectangle centred on (xs, ys), traced from
                    ' the lower left corner clockwise.
                    Dim vpOpening As vp_Polygon = New vp_Polygon
                    Me.Add(vpOpening)
                    vpOpening.LineColor = Color.Magenta
                    '                               unten links                                              oben links                                              oben rechts                                          unten rechts
                    vpOpening.NewPoint(lOpening.xs(Linear.cm) - lOpening.dx(Linear.cm) / 2, lOpening.ys(Linear.cm) - lOpening.dy(Linear.cm) / 2)
                    vpOpening.NewPoint(lOpening.xs(Linear.cm) - lOpening.dx(Linear.cm) / 2, lOpening.ys(Linear.cm) + lOpening.dy(Linear.cm) / 2)
                    vpOpening.NewPoint(lOpening.xs(Linear.cm) + lOpening.dx(Linear.cm) / 2, lOpening.ys(Linear.cm) + lOpening.dy(Linear.cm) / 2)
                    vpOpening.NewPoint(lOpening.xs(Linear.cm) + lOpening.dx(Linear.cm) / 2, lOpening.ys(Linear.cm) - lOpening.dy(Linear.cm) / 2)
                    vpOpening.Move(modifiedWidth / 2, modifiedHeight / 2)
                    openingPolygons.Add(vpOpening)
                End If
            Next

        End If

        ' Girders are built while the clipping polygons are still in the shifted frame; the
        ' polygons are passed by reference and used as they stand now.
        ArrangeLatticeGirder(modifiedWidth, modifiedHeight, countOfLastices, bauteilPoly, openingPolygons)

        ' Shifts the whole item back by half the rounded span and then by the offset, which
        ' carries the clipped girders and the dimension line into drawing coordinates.
        Me.Move(_offSet.X - modifiedWidth / 2, _offSet.Y - modifiedHeight / 2)
        ' The clipping polygons were only needed during arrangement. Removing them leaves the
        ' girders and the dimension line as the visible content.
        Me.Remove(bauteilPoly)
        Me.Remove(polygon)

        For Each polygonGirder As vp_Polygon In openingPolygons
            Me.Remove(polygonGirder)
        Next

    End Sub

    ''' <summary>
    ''' Returns the smallest required distance over all entries and then subtracts the girder width.
    ''' Entries below 1e-5 mm are ignored. For example, a smallest value of 250 mm with a width of
    ''' 10 gives 0.25 − 0.10 = 0.15 m. When no entry qualifies, the Double.MaxValue seed is still in
    ''' place and is replaced by zero, which the caller treats as nothing to draw.
    ''' </summary>
    Private Function GetReqDistance(ByVal bondProof As IBondProofResults) As SellaVia.Measurement.Linear
        Dim distance As SellaVia.Measurement.Linear = New SellaVia.Measurement.Linear
        distance.ValueSI = Double.MaxValue
        For Each values In bondProof.BoundProofList
            If values.req_Distance_ZT.Value(Linear.mm) < 1 * 10 ^ -5 Then
                Continue For
            End If
            distance.Value(Linear.mm) = Math.Min(values.req_Distance_ZT.Value(Linear.mm), distance.Value(Linear.mm))
        Next

        If distance.ValueSI = Double.MaxValue Then
            distance.ValueSI = 0
            GetReqDistance = distance
        Else
            ' Width is divided by 100 because it is subtracted in metres here, while it is added
            ' to centimetre values elsewhere.
            distance.Value(Linear.m) = distance.Value(Linear.m) - LatticeGirderSubElementPlan.Width / 100
            Return distance
        End If
    End Function

    ''' <summary>
    ''' Reads the first point list of the named gross perimeter and scales each coordinate by one
    ''' tenth. It then adds corner points for some UnitCase and edge combinations and, for the outer
    ''' outline only, pushes edges by the axis distance. A missing service or perimeter, or a
    ''' perimeter with no point lists, yields an empty list.
    ''' </summary>
    Private Function GetUGTS(ByVal perimeter As String) As List(Of PointF)
        Dim polygon As List(Of PointF) = New List(Of PointF)

        If _perimeterService IsNot Nothing Then
            If _perimeterService(perimeter) IsNot Nothing AndAlso _perimeterService(perimeter).Gross.PointsLists.Count > 0 Then
                For Each pnt As PointD In _perimeterService(perimeter).Gross.PointsLists.Item(0)
                    polygon.Add(New PointF(pnt.X / 10, pnt.Y / 10))
                Next

                Dim col = _position.Geometry.Column

                ' For UnitCase 4, 8 and 7, each edge pair the column touches gets an extra point
                ' built from the X of one neighbour and the Y of the other, which puts a
                ' right-angled corner between them. Case 7 starts one index later at the upper
                ' left. Insert positions shift the indices used by the later steps.
                Select Case _position.Common.UnitCase
                    Case 4, 8
                        If col.IsEdgeLeft AndAlso col.IsEdgeUp Then
                            Dim point1 = polygon(0)
                            Dim point2 = polygon(1)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Insert(1, pointInsert)
                        End If

                        If col.IsEdgeRight AndAlso col.IsEdgeUp Then
                            Dim point1 = polygon(0)
                            Dim point2 = polygon(polygon.Count - 1)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Add(pointInsert)
                        End If

                        If col.IsEdgeRight AndAlso col.IsEdgeDown Then
                            Dim point1 = polygon(0)
                            Dim point2 = polygon(polygon.Count - 1)
                            Dim pointInsert As PointF = New PointF(point1.X, point2.Y)
                            polygon.Add(pointInsert)
                        End If

                        If col.IsEdgeLeft AndAlso col.IsEdgeDown Then
                            Dim point1 = polygon(polygon.Count - 1)
                            Dim point2 = polygon(polygon.Count - 2)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Insert(polygon.Count - 1, pointInsert)
                        End If
                    Case 7
                        If col.IsEdgeLeft AndAlso col.IsEdgeUp Then
                            Dim point1 = polygon(1)
                            Dim point2 = polygon(2)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Insert(2, pointInsert)
                        End If

                        If col.IsEdgeRight AndAlso col.IsEdgeUp Then
                            Dim point1 = polygon(0)
                            Dim point2 = polygon(polygon.Count - 1)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Add(pointInsert)
                        End If

                        If col.IsEdgeRight AndAlso col.IsEdgeDown Then
                            Dim point1 = polygon(0)
                            Dim point2 = polygon(polygon.Count - 1)
                            Dim pointInsert As PointF = New PointF(point1.X, point2.Y)
                            polygon.Add(pointInsert)
                        End If

                        If col.IsEdgeLeft AndAlso col.IsEdgeDown Then
                            Dim point1 = polygon(polygon.Count - 1)
                            Dim point2 = polygon(polygon.Count - 2)
                            Dim pointInsert As PointF = New PointF(point2.X, point1.Y)
                            polygon.Insert(polygon.Count - 1, pointInsert)
                        End If
                End Select

                ' Only the outer outline is widened. The fixed indices such as 16, 17 and 18
                ' assume the perimeter's point order and at least that many points, otherwise the
                ' list indexer throws. Each call moves both end points of one edge, along X when
                ' the last argument is True and along Y otherwise.
                If perimeter.Equals("uGTS") Then
                    Select Case _position.Common.UnitCase

                        Case 2
                            If col.IsEdgeUp Then
                                AddEdgeDistance(polygon(0), polygon(1), -_axisDistance, False)
                            End If

                            If col.IsEdgeDown Then
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), +_axisDistance, False)
                            End If

                        Case 3
                            If col.IsEdgeLeft Then
                                AddEdgeDistance(polygon(17), polygon(18), +_axisDistance, True)
                            End If

                            If col.IsEdgeRight Then
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, True)
                            End If

                        Case 6
                            If col.IsEdgeLeft Then
                                AddEdgeDistance(polygon(16), polygon(17), +_axisDistance, True)
                            End If

                            If col.IsEdgeRight Then
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, True)
                            End If

                            If col.IsEdgeUp Then
                                AddEdgeDistance(polygon(1), polygon(2), -_axisDistance, False)
                            End If

                            If col.IsEdgeDown Then
                                AddEdgeDistance(polygon(polygon.Count - 2), polygon(polygon.Count - 3), +_axisDistance, False)
                            End If

                        Case 9
                            If col.IsEdgeLeft Then
                                AddEdgeDistance(polygon(17), polygon(18), +_axisDistance, True)
                            End If

                            If col.IsEdgeRight Then
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, True)
                            End If

                            If col.IsEdgeUp Then
                                AddEdgeDistance(polygon(0), polygon(1), -_axisDistance, False)
                            End If

                            If col.IsEdgeDown Then
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), +_axisDistance, False)
                            End If

                        Case 4, 8
                            If col.IsEdgeLeft And col.IsEdgeUp Then
                                AddEdgeDistance(polygon(1), polygon(2), +_axisDistance, True)
                                AddEdgeDistance(polygon(0), polygon(1), -_axisDistance, False)
                            End If

                            If col.IsEdgeLeft And col.IsEdgeDown Then
                                AddEdgeDistance(polygon(17), polygon(18), +_axisDistance, True)
                                AddEdgeDistance(polygon(18), polygon(19), +_axisDistance, False)
                            End If

                            If col.IsEdgeRight And col.IsEdgeUp Then
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), -_axisDistance, True)
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, False)
                            End If

                            If col.IsEdgeRight And col.IsEdgeDown Then
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, True)
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), +_axisDistance, False)
                            End If

                        Case 7
                            If col.IsEdgeLeft And col.IsEdgeUp Then
                                AddEdgeDistance(polygon(2), polygon(3), +_axisDistance, True)
                                AddEdgeDistance(polygon(1), polygon(2), -_axisDistance, False)
                            End If

                            If col.IsEdgeLeft And col.IsEdgeDown Then
                                AddEdgeDistance(polygon(polygon.Count - 3), polygon(polygon.Count - 2), +_axisDistance, True)
                                AddEdgeDistance(polygon(polygon.Count - 2), polygon(polygon.Count - 1), +_axisDistance, False)
                            End If

                            If col.IsEdgeRight And col.IsEdgeUp Then
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), -_axisDistance, True)
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, False)
                            End If

                            If col.IsEdgeRight And col.IsEdgeDown Then
                                AddEdgeDistance(polygon(0), polygon(polygon.Count - 1), -_axisDistance, True)
                                AddEdgeDistance(polygon(polygon.Count - 1), polygon(polygon.Count - 2), +_axisDistance, False)
                            End If

                    End Select
                End If
            End If
        End If
        Return polygon
    End Function

    ''' <summary>
    ''' The arguments are list elements passed ByRef, so Visual Basic copies the changed PointF
    ''' values back into the list after the call. This is why the edge moves reach the returned
    ''' outline.
    ''' </summary>
    Private Sub AddEdgeDistance(ByRef edgePoint1 As PointF, ByRef edgePoint2 As PointF, ByVal distance As Double, ByVal xDirection As Boolean)
        If xDirection = True Then
            edgePoint1.X += distance
            edgePoint2.X += distance
        Else
            edgePoint1.Y += distance
            edgePoint2.Y += distance
        End If
    End Sub

    ''' <summary>
    ''' Finds the first count whose pitch sum exceeds the span, then keeps it only if dropping the
    ''' last gap still leaves room. With width 10, spacing 15 and span 100, five girders overrun
    ''' (110 ≥ 100) and four are returned (85). With a span of 120, five are returned (110).
    ''' Vertical girders are counted across the width, horizontal ones across the height.
    ''' </summary>
    Private Function GetLatticeGirderCount(ByVal defaultWidth As Double, ByVal defaultHeight As Double) As Integer
        If _position.LatticeBeam.LatticeGriderOrientation = EnumDictionary.LatticeGriderOrientation.Vertical Then
            For index As Integer = 1 To Integer.MaxValue
                If index * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) > defaultWidth Then

                    If index * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm) < defaultWidth Then
                        Return index
                    End If
                    Return index - 1
                End If
            Next
        Else
            For index As Integer = 1 To Integer.MaxValue
                If index * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) > defaultHeight Then

                    If index * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm) < defaultHeight Then
                        Return index
                    End If
                    Return index - 1
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Places two rows of girders that meet near the middle of the rounded span: one row starting
    ''' at zero and one starting past the axis gap, each pointing towards the other. The group is
    ''' centred across the span by giving the first girder half the unused room. Elements whose
    ''' Collection is empty after clipping are not added.
    ''' </summary>
    Private Sub ArrangeLatticeGirder(ByVal modifiedWidth As Double, ByVal modifiedHeight As Double, ByVal count As Integer, ByVal insideClippingPolygon As vp_Polygon, ByVal outsideClippingAreas As List(Of vp_Polygon))
        Dim currentOrigin As vp_Point
        Dim xValue As Double
        Dim yValue As Double

        If _position.LatticeBeam.LatticeGriderOrientation = EnumDictionary.LatticeGriderOrientation.Vertical Then
            yValue = modifiedHeight / 2 - _axisDistance
            For index = 0 To count - 1
                If index = 0 Then
                    ' The occupied width is count·(W+d) − d, since there is no gap after the last
                    ' girder. The remaining room is split equally on both sides. xValue keeps this
                    ' first position for the following indices and for the dimension line.
                    xValue = (modifiedWidth - (count * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm))) / 2
                    currentOrigin = New vp_Point(xValue, 0)
                Else
                    currentOrigin = New vp_Point(index * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + xValue, 0)
                End If

                Dim girderElement As LatticeGirderElementPlan = New LatticeGirderElementPlan(Viewport,
                                                                                             yValue,
                                                                                             LatticeGirderSubElementPlan.Width,
                                                                                             currentOrigin, LatticeGirderDirection.North,
                                                                                             insideClippingPolygon, outsideClippingAreas)
                If girderElement.Collection.Count > 0 Then
                    Me.Add(girderElement)
                End If
            Next
            ' The second row begins past the axis gap and one axis distance beyond the middle. Its
            ' girders have the same length as the first row's, but they point South.
            yValue = modifiedHeight / 2 + SlabPlan.axisGap + _axisDistance
            For index = 0 To count - 1
                If index = 0 Then
                    xValue = (modifiedWidth - (count * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm))) / 2
                    currentOrigin = New vp_Point(xValue, yValue)
                Else
                    currentOrigin = New vp_Point(index * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + xValue, yValue)
                End If

                Dim girderElement As LatticeGirderElementPlan = New LatticeGirderElementPlan(Viewport,
                                                                                             modifiedHeight / 2 - _axisDistance,
                                                                                             LatticeGirderSubElementPlan.Width,
                                                                                             currentOrigin, LatticeGirderDirection.South,
                                                                                             insideClippingPolygon, outsideClippingAreas)
                If girderElement.Collection.Count > 0 Then
                    Me.Add(girderElement)
                End If
            Next

            ' The dimension measures one pitch starting at the centre of girder index
            ' ceil(count/2). The start moves two girders back when the column is at a right edge
            ' and there is room to do so. For count = 5, m = 3, so the line spans from the centre
            ' of girder 3 to the centre of girder 4, on the second row's start line.
            Dim m = Math.Ceiling((count) / 2)
            If _position.Geometry.Column.IsEdgeRight And m >= 2 Then
                m -= 2
            End If
            _dimLineStartPoint.X = m * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + xValue + LatticeGirderSubElementPlan.Width / 2
            _dimLineLatticeGirderDistance = New vp_Dimensional_Line(Viewport)
            Me.Add(_dimLineLatticeGirderDistance)
            _dimLineLatticeGirderDistance.SetValue(_dimLineStartPoint.X + _distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width, yValue, _dimLineStartPoint.X, yValue, "")
        Else
            ' The horizontal layout mirrors the vertical one with X and Y exchanged: the rows
            ' point East and West, and the centring offset is held in yValue.
            xValue = modifiedWidth / 2 - _axisDistance
            For index = 0 To count - 1
                If index = 0 Then
                    yValue = (modifiedHeight - (count * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm))) / 2
                    currentOrigin = New vp_Point(0, yValue)
                Else
                    currentOrigin = New vp_Point(0, index * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + yValue)
                End If

                Dim girderElement As LatticeGirderElementPlan = New LatticeGirderElementPlan(Viewport,
                                                                                             xValue,
                                                                                             LatticeGirderSubElementPlan.Width,
                                                                                             currentOrigin, LatticeGirderDirection.East,
                                                                                             insideClippingPolygon, outsideClippingAreas)
                If girderElement.Collection.Count > 0 Then
                    Me.Add(girderElement)
                End If
            Next
            xValue = modifiedWidth / 2 + SlabPlan.axisGap + _axisDistance
            For index = 0 To count - 1
                If index = 0 Then
                    yValue = (modifiedHeight - (count * (LatticeGirderSubElementPlan.Width + _distance.Value(Linear.cm)) - _distance.Value(Linear.cm))) / 2
                    currentOrigin = New vp_Point(xValue, yValue)
                Else
                    currentOrigin = New vp_Point(xValue, index * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + yValue)
                End If

                Dim girderElement As LatticeGirderElementPlan = New LatticeGirderElementPlan(Viewport,
                                                                                             modifiedWidth / 2 - _axisDistance,
                                                                                             LatticeGirderSubElementPlan.Width,
                                                                                             currentOrigin, LatticeGirderDirection.West,
                                                                                             insideClippingPolygon, outsideClippingAreas)
                If girderElement.Collection.Count > 0 Then
                    Me.Add(girderElement)
                End If
            Next

            ' The same mid-girder choice as the vertical layout is used, stepping back two girders
            ' when the column is at an upper edge. The dimension line is drawn vertically at the
            ' right end of the rounded width.
            Dim m = Math.Ceiling((count) / 2)
            If _position.Geometry.Column.IsEdgeUp And m >= 2 Then
                m -= 2
            End If
            _dimLineStartPoint.Y = m * (_distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width) + yValue + LatticeGirderSubElementPlan.Width / 2
            _dimLineLatticeGirderDistance = New vp_Dimensional_Line(Viewport)
            Me.Add(_dimLineLatticeGirderDistance)
            _dimLineLatticeGirderDistance.SetValue(modifiedWidth, _dimLineStartPoint.Y, modifiedWidth, _dimLineStartPoint.Y + _distance.Value(Linear.cm) + LatticeGirderSubElementPlan.Width, "")
        End If

    End Sub

    ''' <summary>
    ''' Exports the children on the lattice girder DXF layer and then puts back the viewport's
    ''' previous layer for the items exported after this one.
    ''' </summary>
    Public Overrides Sub DXF()

        Dim saveLayer = Viewport.DXFLayer

        Viewport.DXFLayer = Graphic2D.DXFLayer_GT

        MyBase.DXF()

        Viewport.DXFLayer = saveLayer

    End Sub

    ''' <summary>
    ''' Besides emptying the drawing and resetting the offset, drops the reference to the dimension
    ''' line so that a stale line is not kept between calculations.
    ''' </summary>
    Private Sub OnCalculation_Cleared(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Clear()
        _offSet.X = 0
        _offSet.Y = 0
        _dimLineLatticeGirderDistance = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds from the stored position; Init must have run first because SetLatticeGirder reads
    ''' the position.
    ''' </summary>
    Private Sub OnCalculation_Calculated(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Clear()
        Me.SetLatticeGirder()
    End Sub

    ''' <summary>
    ''' Converts between the viewport point type and System.Drawing.PointF in both directions; the
    ''' outline points from GetUGTS pass through CvpPnt.
    ''' </summary>
    Public Shared Function CPntF(ByVal point As vp_Point) As PointF
        Return New PointF(point.X, point.Y)
    End Function

    Public Shared Function CvpPnt(ByVal point As PointF) As vp_Point
        Return New vp_Point(point.X, point.Y)
    End Function

#End Region

End Class
