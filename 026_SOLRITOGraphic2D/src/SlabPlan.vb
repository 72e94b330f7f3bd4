' Draws the plan view of a slab region around a column as a set of viewport graphics: a filled
' outline polygon, straight lines along the column's edge sides, dotted lattice-girder axis pairs
' and filled joint rectangles. Init copies the slab, column, unit case and lattice-beam data from
' a position, then runs a fixed pipeline of outline, edge lines, axes, joints and colour bindings,
' and Modify repeats the same pipeline on that copied state. The outline and edge lines come
' either from closed-form geometry chosen by the unit case or from the gross "uSlab" perimeter
' supplied by an IPerimeterService. Edge lines built the closed-form way read points of the
' outline, so the outline must be built first. Every graphic is held in a field and re-added to
' the base collection when needed, rather than recreated on each pass.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ASFrame.Bindings
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common.Controls
Imports SellaVia.Data
Imports SellaVia.Log
Imports SellaVia.Math
Imports SellaVia.Math.NumericExtensions
Imports SellaVia.ViewGraphic
Imports HdbZ.Contracts

''' <summary>
''' Each graphic part lives in a field and sits in MyBase.Collection only while the current case
''' calls for it. Taking a part out of the collection keeps the object in its field, so a later pass
''' can re-add it through the Contains checks. The one exception is an edge line whose edge flag is
''' cleared: that field is also set to Nothing.
''' </summary>
Public Class SlabPlan
    Inherits AGraphicItem

#Region "Member Collection"
    ''' <summary>
    ''' Factor from the slab thickness dm to hm, the distance from a column face out to the drawn
    ''' outline: hm = dm × 6. A dm of 20 cm therefore gives an outline 120 cm from each face.
    ''' </summary>
    Public Shared ReadOnly hmMultiplicator As Integer = 6
    ''' <summary>
    ''' Every length (dm, a, b, c, e and the single-foundation sizes) is read through this unit, so
    ''' all drawing coordinates are in centimetres. The column centre is at the origin, which is why
    ''' the column faces sit at ±a_2 and ±b_2.
    ''' </summary>
    Public Shared ReadOnly measurementUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) = SellaVia.Measurement.Linear.cm
    ''' <summary>
    ''' Half the spacing of each axis line pair. The two lines of a pair sit at +1 and -1 either
    ''' side of the centre line, so they are 2 apart.
    ''' </summary>
    Public Shared ReadOnly axisGap As Integer = 1
    ''' <summary>
    ''' Half the joint width. Each joint rectangle spans its centre ±2, so it is 4 wide. An aligned
    ''' joint is inset by this amount so one side lies flush with a column face: Left alignment with
    ''' a = 30 gives s_1 = -15 + 2 = -13, a strip from -15 to -11.
    ''' </summary>
    Public Shared ReadOnly jointWidth_2 As Integer = 2

    ''' <summary>
    ''' Outline of the slab around the column. It is Nothing until the first outline build, which
    ''' creates it and adds it to the collection once. Clear sets it back to Nothing, so the next
    ''' build creates and adds a fresh polygon.
    ''' </summary>
    Private m_rectangle As vp_Polygon = Nothing

    ''' <summary>
    ''' slab, column, geoCase, bondProof and m_position are copied from the position in Init and
    ''' read by every builder, and Modify reuses them. geoCase is copied as a number, so a new
    ''' UnitCase is picked up only at the next Init, while the properties of slab and column are
    ''' read again on every build.
    ''' </summary>
    Private slab As SOLRITO.Project.Slab
    Private column As SOLRITO.Project.Column

    ''' <summary>
    ''' Unit case number that picks the geometry branch in each builder. The Select Case blocks
    ''' handle 1 to 10, and any other value matches none of their branches.
    ''' </summary>
    Private geoCase As Integer

    ''' <summary>
    ''' Straight lines along the column sides flagged by IsEdgeLeft, IsEdgeRight, IsEdgeUp and
    ''' IsEdgeDown. A line is created when its flag is set and is removed and set to Nothing when
    ''' the flag is clear.
    ''' </summary>
    Private lineLeft As vp_Line
    Private lineRight As vp_Line
    Private lineUp As vp_Line
    Private lineBottom As vp_Line
    ''' <summary>
    ''' Four dotted axis lines, indexes 0 to 3. They are created on first need and stay in the array
    ''' when they are taken out of the collection.
    ''' </summary>
    Private axis(3) As vp_Line
    ''' <summary>
    ''' Four joint rectangles, indexes 0 to 3. In the plain interior case, 0 and 1 lie in the bands
    ''' left and right of the column and 2 and 3 in the bands below and above it. Each pair shares
    ''' one visibility flag.
    ''' </summary>
    Private joint(3) As vp_Rectangle

    Private bondProof As BondProof

    Private m_position As HDBPosition

    ''' <summary>
    ''' Fetched once in the constructor. It is indexed with the key "uSlab" to get the perimeter
    ''' whose Gross point lists drive the perimeter-based outline and edge lines.
    ''' </summary>
    Private perimeterService As IPerimeterService = Nothing
#End Region

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
        MyBase.New(_Viewport, serviceContainer)
        perimeterService = serviceContainer.GetService(Of IPerimeterService)()
    End Sub


    ''' <summary>
    ''' Clear runs first so graphics left from a previous position are dropped and the outline
    ''' polygon is rebuilt. The position's values are then copied, and the builders run in the order
    ''' the later steps depend on.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As SOLRITO.Project.HDBPosition)
        ' Clear sets m_rectangle to Nothing, so initRectangle below creates a new polygon and adds
        ' it to the collection.
        Call Clear()

        slab = position.Geometry.Slab
        column = position.Geometry.Column
        geoCase = position.Common.UnitCase
        bondProof = position.LatticeBeam

        m_position = position

        ' The outline must exist before SetLines, because its closed-form path reads the outline's
        ' first, last and second-last points.
        Call initRectangle(geoCase)
        Call SetLines()
        ' The lattice-beam orientation decides whether each axis pair runs along y or along x.
        Call SetAxis(geoCase, bondProof.LatticeGriderOrientation)
        Call SetPririraJoint(geoCase)

        ' Runs after the builders so that the graphics they added are already in the collection
        ' when colours and bindings are assigned.
        setColorsAndBindings()
    End Sub

    ''' <summary>
    ''' A single-foundation slab keeps its screen appearance. For other slabs the outline gets a
    ''' transparent fill and a grey line and is hidden, and then the colour pass runs again.
    ''' </summary>
    Public Overrides Sub InitPrinting(specification As String)
        If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then Exit Sub
        m_rectangle.FillColor = Color.Transparent
        m_rectangle.LineColor = Color.Gray
        m_rectangle.Visible = False
        setColorsAndBindings()
    End Sub


    ''' <summary>
    ''' Rebuilds everything from the state copied in Init, without calling Clear. The existing
    ''' polygon, lines, axes and joints are reused and updated in place.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        Call initRectangle(geoCase)
        Call SetLines()
        Call SetAxis(geoCase, bondProof.LatticeGriderOrientation)
        Call SetPririraJoint(geoCase)

        setColorsAndBindings()
    End Sub


    ''' <summary>
    ''' Dropping the reference makes the next outline build create and add a new polygon. The line,
    ''' axis and joint fields keep their objects, and the builders re-add any of them that are no
    ''' longer in the collection.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        m_rectangle = Nothing
    End Sub


    ''' <summary>
    ''' Chooses the outline source. The closed-form builder handles single foundations, unit cases
    ''' 1, 5, 8, 9 and 10, and any case without a uSlab perimeter or with no point lists. Cases 2,
    ''' 3, 4, 6 and 7 that have a perimeter use the perimeter builder. SetLines repeats this same
    ''' test, so the outline and the edge lines always come from the same source.
    ''' </summary>
    Private Sub initRectangle(geoCase As Integer)

        ' If the service returns Nothing for "uSlab", u stays Nothing and the closed-form path is
        ' taken below.
        Dim u As IPerimeterLineArcs = Nothing
        If perimeterService("uSlab") IsNot Nothing Then
            u = perimeterService("uSlab").Gross
        End If

        If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation OrElse
          geoCase = 1 OrElse
          geoCase = 5 OrElse
          geoCase = 8 OrElse
          geoCase = 9 OrElse
          geoCase = 10 OrElse
          u Is Nothing OrElse u.PointsLists.Count = 0 Then
            Call initRectangle_Classic(geoCase)
        Else
            Call initRectangle_From_uSlab(geoCase, u)
        End If


    End Sub


    ''' <summary>
    ''' Builds the outline from column sizes alone, with the column centre at the origin. Each case
    ''' places a start point and then passes offsets and curve arguments (hm, an angle and a segment
    ''' count) around the boundary. Some cases afterwards pass the shape to Drive or Mirror
    ''' according to the column's edge side. Worked case: dm 20, a 30, b 40 give hm 120, a_2 15 and
    ''' b_2 20.
    ''' </summary>
    Private Sub initRectangle_Classic(geoCase As Integer)
        ' The polygon is created and added once; later builds only clear and refill it.
        If m_rectangle Is Nothing Then
            m_rectangle = New vp_Polygon
            MyBase.Add(m_rectangle)
        End If

        ' Distance from a column face to the outline: dm = 20 gives hm = 120.
        Dim hm As Double = slab.dm.Value(measurementUnit) * hmMultiplicator
        Dim a As Double = column.a(measurementUnit)
        Dim b As Double = column.b(measurementUnit)
        Dim a_2 As Double = a / 2
        Dim b_2 As Double = b / 2
        Dim e As Double = column.e(measurementUnit)
        Dim cc As Double = column.c(measurementUnit)

        ' Points from the previous build are dropped before the new ones are added, so repeated
        ' Modify calls do not stack outlines.
        m_rectangle.Clear()
        ' The line is transparent by default. The single-foundation branches below set it to
        ' black.
        m_rectangle.LineColor = Color.Transparent

        Select Case geoCase
            Case 1

                ' A single foundation ignores the column. It draws a plain rectangle of
                ' SingleFoundationLX × SingleFoundationLY centred at the origin with a black
                ' contour, so 200 × 150 gives corners at (±100, ±75). a and b are overwritten only
                ' inside this branch.
                If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
                    a = slab.SingleFoundationLX(measurementUnit)
                    b = slab.SingleFoundationLY(measurementUnit)
                    m_rectangle.NewPoint(-a / 2, b / 2)
                    m_rectangle.NewPoint(-a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, b / 2)
                    m_rectangle.LineColor = Color.Black
                Else
                    ' Interior rectangular column. The outline starts on the right side at (a_2 +
                    ' hm, -b_2) and passes straight offsets of b, -a, -b and a, with a 90-degree
                    ' curve of 32 segments between each. With a = 30, b = 40 and hm = 120 the
                    ' start point is (135, -20).
                    m_rectangle.NewPoint(a_2 + hm, -b_2)
                    m_rectangle.NewPointDelta(0, b)
                    m_rectangle.CreateCurve(-hm, 0, 90, 32)
                    m_rectangle.NewPointDelta(-a, 0)
                    m_rectangle.CreateCurve(0, -hm, 90, 32)
                    m_rectangle.NewPointDelta(0, -b)
                    m_rectangle.CreateCurve(hm, 0, 90, 32)
                    m_rectangle.NewPointDelta(a, 0)
                    m_rectangle.CreateCurve(0, hm, 90, 32)
                End If

            Case 2
                ' Column at an upper or lower slab edge. The shape starts at (-a_2 - hm, b_2 + e)
                ' and its last offset returns to height b_2 + e, so the edge-distance side is
                ' straight and only two curves are drawn. For a bottom-edge column, Drive is
                ' called with the origin and 180.
                m_rectangle.NewPoint(-a_2 - hm, b_2 + e)
                m_rectangle.NewPointDelta(0, -b - e)
                m_rectangle.CreateCurve(hm, 0, 90, 32)
                m_rectangle.NewPointDelta(a, 0)
                m_rectangle.CreateCurve(0, hm, 90, 32)
                m_rectangle.NewPointDelta(0, b + e)
                If column.IsEdgeDown Then
                    m_rectangle.Drive(New vp_Point(), 180)
                End If


                ' A non-zero edge angle (beyond 0.001 degrees) passes the first and last outline
                ' points to DrivePoint_DEG with e_Angle. Each point's pivot lies on the y axis at
                ' that point's own height.
                If System.Math.Abs(column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 0.001 Then
                    SellaVia.ViewGraphic.Geo.DrivePoint_DEG(m_rectangle.Point(0), New vp_Point(0, m_rectangle.Point(0).Y), column.e_Angle(SellaVia.Measurement.Degree.DEG))
                    SellaVia.ViewGraphic.Geo.DrivePoint_DEG(m_rectangle.Point(m_rectangle.Count - 1), New vp_Point(0, m_rectangle.Point(m_rectangle.Count - 1).Y), column.e_Angle(SellaVia.Measurement.Degree.DEG))
                End If

            Case 3
                ' Column at a left or right edge. The straight side lies at edge distance cc, with
                ' two curves on the slab side. A right-edge column is passed to Drive with the
                ' origin and 180.
                m_rectangle.NewPoint(-a_2 - cc, -b_2 - hm)
                m_rectangle.NewPointDelta(a + cc, 0)
                m_rectangle.CreateCurve(0, hm, 90, 32)
                m_rectangle.NewPointDelta(0, b)
                m_rectangle.CreateCurve(-hm, 0, 90, 32)
                m_rectangle.NewPointDelta(-a - cc, 0)
                If column.IsEdgeRight Then
                    m_rectangle.Drive(New vp_Point(), 180)
                End If

            Case 4
                ' Corner column with one curve. The two free sides lie at distances cc and e from
                ' the column. Mirror about the origin at 90 gives the right variant and at 0 the
                ' down variant; a bottom-right corner applies both in turn.
                m_rectangle.NewPoint(-a_2 - cc, -b_2 - hm)
                m_rectangle.NewPointDelta(a + cc, 0)
                m_rectangle.CreateCurve(0, hm, 90, 32)
                m_rectangle.NewPointDelta(0, b + e)
                m_rectangle.NewPointDelta(-a - cc - hm, 0)
                If column.IsEdgeRight Then
                    m_rectangle.Mirror(New vp_Point(), 90)
                End If
                If column.IsEdgeDown Then
                    m_rectangle.Mirror(New vp_Point(), 0)
                End If

            Case 5

                If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
                    a = slab.SingleFoundationLX(measurementUnit)
                    b = slab.SingleFoundationLY(measurementUnit)
                    m_rectangle.NewPoint(-a / 2, b / 2)
                    m_rectangle.NewPoint(-a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, b / 2)
                    m_rectangle.LineColor = Color.Black
                Else

                    ' Round interior column: a single 360-degree curve of 128 segments started at
                    ' (0, -a_2 - hm). Only a is used, so a = 30 and hm = 120 give a radius of 135.
                    m_rectangle.NewPoint(0, -a_2 - hm)
                    m_rectangle.CreateCurve(0, a_2 + hm, 360, 128)
                End If

            Case 6
                ' Round column at an edge: a 180-degree curve of 64 segments on the slab side,
                ' with straight sides running to a_2 + e. Down, left and right are tested in that
                ' order, and the first match picks the Drive angle of 180, 90 or 270.
                m_rectangle.NewPoint(-a_2 - hm, a_2 + e)
                m_rectangle.NewPointDelta(0, -a_2 - e)
                m_rectangle.CreateCurve(a_2 + hm, 0, 180, 64)
                m_rectangle.NewPointDelta(0, a_2 + e)
                If column.IsEdgeDown Then
                    m_rectangle.Drive(New vp_Point(), 180)
                ElseIf column.IsEdgeLeft Then
                    m_rectangle.Drive(New vp_Point(), 90)
                ElseIf column.IsEdgeRight Then
                    m_rectangle.Drive(New vp_Point(), 270)
                End If

            Case 7
                ' Round column at a corner. The steps match case 4, but a is used for both sizes
                ' and the curve is given a_2 + hm instead of hm.
                m_rectangle.NewPoint(-a_2 - cc, -a_2 - hm)
                m_rectangle.NewPointDelta(a_2 + cc, 0)
                m_rectangle.CreateCurve(0, a_2 + hm, 90, 32)
                m_rectangle.NewPointDelta(0, a_2 + e)
                m_rectangle.NewPointDelta(-a - cc - hm, 0)
                If column.IsEdgeRight Then
                    m_rectangle.Mirror(New vp_Point(), 90)
                End If
                If column.IsEdgeDown Then
                    m_rectangle.Mirror(New vp_Point(), 0)
                End If

            Case 8
                ' Square a × a column at a corner. Unlike case 7 there is no cc or e term, so the
                ' straight sides end at the column faces.
                m_rectangle.NewPoint(-a_2, -a_2 - hm)
                m_rectangle.NewPointDelta(a, 0)
                m_rectangle.CreateCurve(0, hm, 90, 32)
                m_rectangle.NewPointDelta(0, a)
                m_rectangle.NewPointDelta(-a - hm, 0)
                If column.IsEdgeRight Then
                    m_rectangle.Mirror(New vp_Point(), 90)
                End If
                If column.IsEdgeDown Then
                    m_rectangle.Mirror(New vp_Point(), 0)
                End If

            Case 9
                ' Same steps as case 2 but without the edge distance e: the straight sides end at
                ' ±b_2. Drive is applied for down, left or right edges, tested in that order.
                m_rectangle.NewPoint(-a_2 - hm, b_2)
                m_rectangle.NewPointDelta(0, -b)
                m_rectangle.CreateCurve(hm, 0, 90, 32)
                m_rectangle.NewPointDelta(a, 0)
                m_rectangle.CreateCurve(0, hm, 90, 32)
                m_rectangle.NewPointDelta(0, b)
                If column.IsEdgeDown Then
                    m_rectangle.Drive(New vp_Point(), 180)
                ElseIf column.IsEdgeLeft Then
                    m_rectangle.Drive(New vp_Point(), 90)
                ElseIf column.IsEdgeRight Then
                    m_rectangle.Drive(New vp_Point(), 270)
                End If


            Case 10
                If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
                    a = slab.SingleFoundationLX(measurementUnit)
                    b = slab.SingleFoundationLY(measurementUnit)
                    m_rectangle.NewPoint(-a / 2, b / 2)
                    m_rectangle.NewPoint(-a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, -b / 2)
                    m_rectangle.NewPoint(a / 2, b / 2)
                    m_rectangle.LineColor = Color.Black
                Else
                    ' Oval column: d compares the two sizes. When a > b the branch uses straight
                    ' runs of length d in x; when b > a it uses runs of b - a in y. Equal sizes
                    ' fall back to the full circle of case 5. For example, a = 50 and b = 30 give
                    ' d = 20.
                    Dim d As Double = a - b
                    If d > 0 Then
                        Dim d2 As Double = a - b
                        m_rectangle.NewPoint(a_2 + hm, 0)
                        m_rectangle.CreateCurve(-hm - b_2, 0, 90, 32)
                        m_rectangle.NewPointDelta(-d2, 0)
                        m_rectangle.CreateCurve(0, -hm - b_2, 180, 64)
                        m_rectangle.NewPointDelta(d2, 0)
                        m_rectangle.CreateCurve(0, hm + b_2, 0, 90, 32)
                    ElseIf d < 0 Then
                        Dim d2 As Double = b - a
                        m_rectangle.NewPoint(a_2 + hm, 0)
                        m_rectangle.NewPointDelta(0, d2 / 2)
                        m_rectangle.CreateCurve(-hm - a_2, 0, 180, 64)
                        m_rectangle.NewPointDelta(0, -d2)
                        m_rectangle.CreateCurve(hm + a_2, 0, 180, 64)
                    Else
                        m_rectangle.NewPoint(0, -a_2 - hm)
                        m_rectangle.CreateCurve(0, a_2 + hm, 360, 128)
                    End If
                End If

        End Select



        ' Reset follows the last point change here, and MoveTo calls it again after a move.
        m_rectangle.Reset()
    End Sub


    ''' <summary>
    ''' Builds the outline from the uSlab gross perimeter. Perimeter coordinates are ten times the
    ''' drawing coordinates, so each point is divided by 10: (1350, -200) becomes (135, -20). Only
    ''' corner cases 4 and 7 add a computed point; other cases draw the perimeter points as given.
    ''' </summary>
    Private Sub initRectangle_From_uSlab(geoCase As Integer, u As IPerimeterLineArcs)
        If m_rectangle Is Nothing Then
            m_rectangle = New vp_Polygon
            MyBase.Add(m_rectangle)
        End If

        m_rectangle.Clear()
        m_rectangle.LineColor = Color.Transparent

        ' The first list is copied and the others are appended after it, so the order of the lists
        ' and of their points is kept. The caller only checks that there is at least one list.
        Dim plist As List(Of PointD) = u.PointsLists(0).ToList()
        For i = 1 To u.PointsLists.Count - 1
            plist.AddRange(u.PointsLists(i))
        Next

        Select Case geoCase
            Case 4, 7
                ' Corner cases find the outline corner as the crossing of two lines. The first
                ' passes through (0, ±(b_2 + e)) on the edge side, with direction (1, 0) turned by
                ' e_Angle. The second passes through (±(a_2 + cc), 0), with direction (0, 1)
                ' turned by c_Angle. With zero angles, a = 30, b = 40, e = 10, cc = 5 and no down
                ' or right flag, the corner is (-20, 30).
                Dim a As Double = column.a(measurementUnit)
                Dim b As Double = column.b(measurementUnit)
                ' Case 7 treats the column as a × a.
                If geoCase = 7 Then
                    b = a
                End If
                Dim a_2 As Double = a / 2
                Dim b_2 As Double = b / 2
                Dim e As Double = column.e(measurementUnit)
                Dim cc As Double = column.c(measurementUnit)

                Dim v1 As Vector2D
                If column.IsEdgeDown Then
                    v1 = New Vector2D(0, -b_2 - e)
                Else
                    v1 = New Vector2D(0, +b_2 + e)
                End If

                Dim v2 As New Vector2D(1, 0)
                v2.Rotate(column.e_Angle(SellaVia.Measurement.Degree.DEG))
                ' After the addition, v2 is a second point on the first line rather than a
                ' direction; v4 is built the same way for the second line.
                v2 = v2 + v1

                Dim v3 As Vector2D
                If column.IsEdgeRight Then
                    v3 = New Vector2D(a_2 + cc, 0)
                Else
                    v3 = New Vector2D(-a_2 - cc, 0)
                End If

                Dim v4 As New Vector2D(0, 1)
                v4.Rotate(column.c_Angle(SellaVia.Measurement.Degree.DEG))
                v4 = v4 + v3

                Dim x1 As Vector2D = VectorGeo.IntersectionLineLine(v1, v2, v3, v4)
                ' The corner is scaled by 10 into perimeter units before it is inserted. The
                ' insert position does not matter, because the list is then sorted by polar angle
                ' around the column centre, from -π to π. This places the corner between its
                ' angular neighbours.
                plist.Insert(1, New PointD(x1.X * 10, x1.Y * 10))
                plist = plist.OrderBy(Function(n) System.Math.Atan2(n.Y, n.X)).ToList

        End Select

        ' Each point is divided by 10 back into drawing coordinates as it is added to the polygon.
        For i As Integer = 0 To plist.Count - 1
            m_rectangle.NewPoint(plist(i).X / 10, plist(i).Y / 10)
        Next
        m_rectangle.Reset()

    End Sub


    ''' <summary>
    ''' Uses the same source test as initRectangle, so the edge lines are built from the same data
    ''' as the outline.
    ''' </summary>
    Private Sub SetLines()
        Dim u As IPerimeterLineArcs = Nothing
        If perimeterService("uSlab") IsNot Nothing Then
            u = perimeterService("uSlab").Gross
        End If

        If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation OrElse
          geoCase = 1 OrElse
          geoCase = 5 OrElse
          geoCase = 8 OrElse
          geoCase = 9 OrElse
          geoCase = 10 OrElse
          u Is Nothing OrElse u.PointsLists.Count = 0 Then
            Call SetLines_Classic()
        Else
            Call SetLines_From_uSlab(u)
        End If
    End Sub


    ''' <summary>
    ''' Closed-form edge lines. Each flagged side gets a line, and unflagged sides are removed and
    ''' released. Every flagged line is first set to the closing segment, from the last outline
    ''' point to the first. Corner cases then move the up or down line to the segment from the
    ''' second-last to the last point. Cases 8 and 9 take all four lines out of the collection but
    ''' keep them in their fields.
    ''' </summary>
    Private Sub SetLines_Classic()
        'set link line
        If column.IsEdgeLeft Then
            If lineLeft Is Nothing Then
                lineLeft = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineLeft) Then
                MyBase.Add(lineLeft)
            End If
            ' The last and first outline points are the ends of the segment that closes the
            ' polygon.
            lineLeft.SetValue(m_rectangle.Point(m_rectangle.Count - 1), m_rectangle.Point(0))
        Else
            MyBase.Remove(lineLeft)
            lineLeft = Nothing
        End If
        If column.IsEdgeRight Then
            If lineRight Is Nothing Then
                lineRight = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineRight) Then
                MyBase.Add(lineRight)
            End If
            lineRight.SetValue(m_rectangle.Point(m_rectangle.Count - 1), m_rectangle.Point(0))
        Else
            MyBase.Remove(lineRight)
            lineRight = Nothing
        End If
        If column.IsEdgeDown Then
            If lineBottom Is Nothing Then
                lineBottom = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineBottom) Then
                MyBase.Add(lineBottom)
            End If
            lineBottom.SetValue(m_rectangle.Point(m_rectangle.Count - 1), m_rectangle.Point(0))
        Else
            MyBase.Remove(lineBottom)
            lineBottom = Nothing
        End If
        If column.IsEdgeUp Then
            If lineUp Is Nothing Then
                lineUp = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineUp) Then
                MyBase.Add(lineUp)
            End If
            lineUp.SetValue(m_rectangle.Point(m_rectangle.Count - 1), m_rectangle.Point(0))
        Else
            MyBase.Remove(lineUp)
            lineUp = Nothing
        End If

        Select Case geoCase
            Case 4, 7
                ' In cases 4 and 7 the outline ends with two straight sides. The segment from the
                ' second-last to the last point is the up or down edge, while the closing segment,
                ' already set on the left or right line, is the side edge.
                If column.IsEdgeUp Then
                    lineUp.SetValue(m_rectangle.Point(m_rectangle.Count - 2), m_rectangle.Point(m_rectangle.Count - 1))
                ElseIf column.IsEdgeDown Then
                    lineBottom.SetValue(m_rectangle.Point(m_rectangle.Count - 2), m_rectangle.Point(m_rectangle.Count - 1))
                End If

            Case 8, 9
                If lineLeft IsNot Nothing Then
                    MyBase.Remove(lineLeft)

                End If
                If lineRight IsNot Nothing Then
                    MyBase.Remove(lineRight)

                End If
                If lineBottom IsNot Nothing Then
                    MyBase.Remove(lineBottom)

                End If
                If lineUp IsNot Nothing Then
                    MyBase.Remove(lineUp)

                End If

        End Select

        ' Bounds are recomputed after the lines change; SetAxis and SetPririraJoint do the same
        ' after their changes.
        Call SetBounds()
    End Sub


    ''' <summary>
    ''' Perimeter-based edge lines. A direction point on the edge side is added to the perimeter
    ''' points and the list is sorted by angle. The two points on either side of it become the ends
    ''' of the edge line. Angle markers for a non-zero edge or side angle are rebuilt from scratch
    ''' on every call.
    ''' </summary>
    Private Sub SetLines_From_uSlab(u As IPerimeterLineArcs)
        'set link line
        If column.IsEdgeLeft Then
            If lineLeft Is Nothing Then
                lineLeft = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineLeft) Then
                MyBase.Add(lineLeft)
            End If
        Else
            MyBase.Remove(lineLeft)
            lineLeft = Nothing
        End If

        If column.IsEdgeRight Then
            If lineRight Is Nothing Then
                lineRight = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineRight) Then
                MyBase.Add(lineRight)
            End If
        Else
            MyBase.Remove(lineRight)
            lineRight = Nothing
        End If

        If column.IsEdgeDown Then
            If lineBottom Is Nothing Then
                lineBottom = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineBottom) Then
                MyBase.Add(lineBottom)
            End If
        Else
            MyBase.Remove(lineBottom)
            lineBottom = Nothing
        End If
        If column.IsEdgeUp Then
            If lineUp Is Nothing Then
                lineUp = New vp_Line
            End If
            If Not MyBase.Collection.Contains(lineUp) Then
                MyBase.Add(lineUp)
            End If
        Else
            MyBase.Remove(lineUp)
            lineUp = Nothing
        End If

        ' OfType is lazy over the collection, so it is read again at each ElementAtOrDefault. The
        ' upper bound of the For loop is evaluated once. Removing from the last index down keeps
        ' the lower indexes valid after each removal.
        Dim segments As IEnumerable(Of vp_AngleSegment) = MyBase.Collection.OfType(Of vp_AngleSegment)()
        For n As Integer = segments.Count - 1 To 0 Step -1
            MyBase.Collection.Remove(segments.ElementAtOrDefault(n))
        Next

        ' The lists are joined the same way as in initRectangle_From_uSlab.
        Dim plist As List(Of PointD) = u.PointsLists(0).ToList()
        For i = 1 To u.PointsLists.Count - 1
            plist.AddRange(u.PointsLists(i))
        Next

        Dim a As Double = column.a(measurementUnit)
        Dim b As Double = column.b(measurementUnit)
        ' Case 7 treats the column as a × a, matching the outline builder.
        If geoCase = 7 Then
            b = a
        End If
        Dim a_2 As Double = a / 2
        Dim b_2 As Double = b / 2
        Dim e As Double = column.e(measurementUnit)
        Dim cc As Double = column.c(measurementUnit)

        Select Case geoCase
            ' Straight top or bottom edge. The line chosen matches the edge side, and if it is
            ' Nothing the method leaves before any angle marker is added.
            Case 2, 6
                Dim l As vp_Line = lineUp
                If column.IsEdgeDown Then
                    l = lineBottom
                End If
                If l Is Nothing Then Exit Sub
                Dim v1 As Vector2D
                If column.IsEdgeDown Then
                    v1 = New Vector2D(0, -b_2 - e)
                Else
                    v1 = New Vector2D(0, +b_2 + e)
                End If

                ' Only this point's angle is used, to sort it and find its neighbours, so it is
                ' left unscaled. Rotating it by e_Angle turns its direction with the edge angle.
                v1.Rotate(column.e_Angle(SellaVia.Measurement.Degree.DEG))
                Dim v2 As New PointD(v1.X, v1.Y)
                plist.Add(v2)
                plist = plist.OrderBy(Function(n) System.Math.Atan2(n.Y, n.X)).ToList
                Dim index As Integer = plist.IndexOf(v2)
                ' Neighbours wrap around the list. With 6 points and the added one sorted to index
                ' 0, index1 = (6 - 1) Mod 6 = 5 and index2 = 1, so a point sorted first still
                ' pairs with the last.
                Dim index1 As Integer = (plist.Count + (index - 1)) Mod plist.Count
                Dim index2 As Integer = (plist.Count + (index + 1)) Mod plist.Count

                ' Neighbour points are divided by 10 to return to drawing coordinates.
                l.SetValue(plist(index1).X / 10, plist(index1).Y / 10, plist(index2).X / 10, plist(index2).Y / 10)
                ' Above 0.01 degrees, an angle marker is anchored on the y axis 10 beyond the edge
                ' line, with 0 passed as its base angle and e_Angle as its angle.
                If System.Math.Abs(column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 0.01 Then
                    If column.IsEdgeDown Then
                        Dim ef As New vp_AngleSegment(Viewport, 0, -b_2 - e - 10, 0, column.e_Angle(SellaVia.Measurement.Degree.DEG))
                        MyBase.Add(ef)
                    Else
                        Dim ef As New vp_AngleSegment(Viewport, 0, b_2 + e + 10, 0, column.e_Angle(SellaVia.Measurement.Degree.DEG))
                        MyBase.Add(ef)
                    End If

                End If

            Case 3
                ' Left or right edge: the same method as above along the x axis, using cc and
                ' c_Angle, with 90 passed as the marker's base angle.
                Dim l As vp_Line = lineLeft
                If column.IsEdgeRight Then
                    l = lineRight
                End If
                If l Is Nothing Then Exit Sub
                Dim v1 As Vector2D
                If column.IsEdgeRight Then
                    v1 = New Vector2D(a_2 + cc, 0)
                Else
                    v1 = New Vector2D(-a_2 - cc, 0)
                End If

                v1.Rotate(column.c_Angle(SellaVia.Measurement.Degree.DEG))
                Dim v2 As New PointD(v1.X, v1.Y)
                plist.Add(v2)
                plist = plist.OrderBy(Function(n) System.Math.Atan2(n.Y, n.X)).ToList
                Dim index As Integer = plist.IndexOf(v2)
                Dim index1 As Integer = (plist.Count + (index - 1)) Mod plist.Count
                Dim index2 As Integer = (plist.Count + (index + 1)) Mod plist.Count
                l.SetValue(plist(index1).X / 10, plist(index1).Y / 10, plist(index2).X / 10, plist(index2).Y / 10)

                If System.Math.Abs(column.c_Angle(SellaVia.Measurement.Degree.DEG)) > 0.01 Then
                    If column.IsEdgeLeft Then
                        Dim ac As New vp_AngleSegment(Viewport, -a_2 - cc - 10, 0, 90, column.c_Angle(SellaVia.Measurement.Degree.DEG))
                        MyBase.Add(ac)
                    Else
                        Dim ac As New vp_AngleSegment(Viewport, a_2 + cc + 10, 0, 90, column.c_Angle(SellaVia.Measurement.Degree.DEG))
                        MyBase.Add(ac)
                    End If
                End If

            ' Corner: both lines are required, and the non-short-circuit Or exits if either is
            ' missing. The corner is computed as in initRectangle_From_uSlab and scaled by 10, so
            ' it becomes a real perimeter point.
            Case 4, 7
                Dim ly As vp_Line = lineUp
                If column.IsEdgeDown Then
                    ly = lineBottom
                End If
                Dim lx As vp_Line = lineLeft
                If column.IsEdgeRight Then
                    lx = lineRight
                End If
                If ly Is Nothing Or lx Is Nothing Then Exit Sub

                Dim v1 As Vector2D
                If column.IsEdgeDown Then
                    v1 = New Vector2D(0, -b_2 - e)
                Else
                    v1 = New Vector2D(0, +b_2 + e)
                End If

                Dim v2 As New Vector2D(1, 0)
                v2.Rotate(column.e_Angle(SellaVia.Measurement.Degree.DEG))
                v2 = v2 + v1

                Dim v3 As Vector2D
                If column.IsEdgeRight Then
                    v3 = New Vector2D(a_2 + cc, 0)
                Else
                    v3 = New Vector2D(-a_2 - cc, 0)
                End If

                Dim v4 As New Vector2D(0, 1)
                v4.Rotate(column.c_Angle(SellaVia.Measurement.Degree.DEG))
                v4 = v4 + v3

                Dim x1 As Vector2D = VectorGeo.IntersectionLineLine(v1, v2, v3, v4)
                Dim x2 As New PointD(x1.X * 10, x1.Y * 10)
                plist.Insert(1, x2)
                plist = plist.OrderBy(Function(n) System.Math.Atan2(n.Y, n.X)).ToList
                Dim index As Integer = plist.IndexOf(x2)
                Dim index1 As Integer = (plist.Count + (index - 1)) Mod plist.Count
                Dim index2 As Integer = (plist.Count + (index + 1)) Mod plist.Count

                ' After sorting, the corner's next neighbour ends the up or down line and its
                ' previous neighbour starts the side line, so the two lines meet at the corner.
                ly.SetValue(x2.X / 10, x2.Y / 10, plist(index2).X / 10, plist(index2).Y / 10)
                lx.SetValue(plist(index1).X / 10, plist(index1).Y / 10, x2.X / 10, x2.Y / 10)

                ' The edge-angle and side-angle markers are tested independently, so a corner can
                ' get both, one or neither.
                If System.Math.Abs(column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 0.01 Then
                    If column.IsEdgeDown Then
                        MyBase.Add(New vp_AngleSegment(Viewport, 0, -b_2 - e - 10, 0, column.e_Angle(SellaVia.Measurement.Degree.DEG)))
                    Else
                        MyBase.Add(New vp_AngleSegment(Viewport, 0, b_2 + e + 10, 0, column.e_Angle(SellaVia.Measurement.Degree.DEG)))
                    End If
                End If

                If System.Math.Abs(column.c_Angle(SellaVia.Measurement.Degree.DEG)) > 0.01 Then
                    If column.IsEdgeLeft Then
                        MyBase.Add(New vp_AngleSegment(Viewport, -a_2 - cc - 10, 0, 90, column.c_Angle(SellaVia.Measurement.Degree.DEG)))
                    Else
                        MyBase.Add(New vp_AngleSegment(Viewport, a_2 + cc + 10, 0, 90, column.c_Angle(SellaVia.Measurement.Degree.DEG)))
                    End If
                End If

            ' Round columns and any unmatched case leave the flagged lines created above without
            ' new coordinates.
            Case 5
                Exit Sub

            Case Else
                Exit Sub
        End Select

    End Sub


    ''' <summary>
    ''' Places four dotted grey segments as pairs offset by ±axisGap. Horizontal orientation gives
    ''' pairs at x = ±1 running in y; the other orientation gives pairs at y = ±1 running in x. Each
    ''' segment spans from a column face out by hm, or by e or c on an edge side. Case 1 Horizontal
    ''' with b_2 20 and hm 120 sets Axis(0) from (-1, 140) to (-1, 20).
    ''' </summary>
    Private Sub SetAxis(geoCase As Integer, orientation As LatticeGriderOrientation)
        ' Comparison binds tighter than Not, so this reads as Not (SlabType = PrefabricatedSlab).
        ' Lattice girder axis lines are drawn only for prefabricated (element) slabs whose product
        ' is not Pririra. In every other case all four lines are taken out of the collection,
        ' though they stay in the array.
        If (Not slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab) Or m_position.Common.Product = EProduct.Pririra Then
            MyBase.Remove(Axis(0))
            MyBase.Remove(Axis(1))
            MyBase.Remove(Axis(2))
            MyBase.Remove(Axis(3))
            Exit Sub
        End If

        ' Sizes are read again on every call, so Modify picks up changed column or slab values.
        Dim hm As Double = slab.dm.Value(measurementUnit) * hmMultiplicator
        Dim a As Double = column.a(measurementUnit)
        Dim b As Double = column.b(measurementUnit)
        Dim c As Double = column.c(measurementUnit)
        Dim e As Double = column.e(measurementUnit)

        Dim a_2 As Double = a / 2
        Dim b_2 As Double = b / 2

        ' Lines are created on first need and re-added when missing, so a Remove made by an
        ' earlier case 8 or 9 pass is undone on the next call.
        If Axis(0) Is Nothing Then
            Axis(0) = New vp_Line
        End If
        If Axis(1) Is Nothing Then
            Axis(1) = New vp_Line
        End If
        If Axis(2) Is Nothing Then
            Axis(2) = New vp_Line
        End If
        If Axis(3) Is Nothing Then
            Axis(3) = New vp_Line
        End If
        If Not MyBase.Collection.Contains(Axis(0)) Then
            MyBase.Add(Axis(0))
        End If
        If Not MyBase.Collection.Contains(Axis(1)) Then
            MyBase.Add(Axis(1))
        End If
        If Not MyBase.Collection.Contains(Axis(2)) Then
            MyBase.Add(Axis(2))
        End If
        If Not MyBase.Collection.Contains(Axis(3)) Then
            MyBase.Add(Axis(3))
        End If

        Axis(0).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Axis(1).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Axis(2).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        Axis(3).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot

        Axis(0).LineColor = Color.Gray
        Axis(1).LineColor = Color.Gray
        Axis(2).LineColor = Color.Gray
        Axis(3).LineColor = Color.Gray

        Select Case geoCase

            ' Interior column: pairs above and below, or left and right, each hm long from the
            ' column face.
            Case 1
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    Axis(0).SetValue(-axisGap, b_2 + hm, -axisGap, b_2)
                    Axis(1).SetValue(axisGap, b_2 + hm, axisGap, b_2)
                    Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                    Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                Else
                    Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                    Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                    Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                    Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                End If

            ' Edge column: Vertical orientation ignores the edge side. Otherwise the segment on
            ' the edge side ends at e and the opposite one at hm. With neither up nor down set,
            ' the lines keep their previous coordinates.
            Case 2
                If orientation.Equals(LatticeGriderOrientation.Vertical) Then
                    Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                    Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                    Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                    Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                ElseIf column.IsEdgeUp Then
                    Axis(0).SetValue(-axisGap, b_2, -axisGap, b_2 + e)
                    Axis(1).SetValue(axisGap, b_2, axisGap, b_2 + e)
                    Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                    Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                ElseIf column.IsEdgeDown Then
                    Axis(0).SetValue(-axisGap, b_2, -axisGap, b_2 + hm)
                    Axis(1).SetValue(axisGap, b_2, axisGap, b_2 + hm)
                    Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - e)
                    Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - e)
                End If


            ' A left or right edge uses c on the edge side and hm on the slab side.
            Case 3
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    Axis(0).SetValue(-axisGap, b_2 + hm, -axisGap, b_2)
                    Axis(1).SetValue(axisGap, b_2 + hm, axisGap, b_2)
                    Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                    Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                ElseIf column.IsEdgeLeft Then
                    Axis(0).SetValue(a_2, axisGap, hm + a_2, axisGap)
                    Axis(1).SetValue(a_2, -axisGap, hm + a_2, -axisGap)
                    Axis(2).SetValue(-a_2, axisGap, -a_2 - c, axisGap)
                    Axis(3).SetValue(-a_2, -axisGap, -a_2 - c, -axisGap)
                ElseIf column.IsEdgeRight Then
                    Axis(0).SetValue(a_2, axisGap, a_2 + c, axisGap)
                    Axis(1).SetValue(a_2, -axisGap, a_2 + c, -axisGap)
                    Axis(2).SetValue(-a_2, axisGap, -hm - a_2, axisGap)
                    Axis(3).SetValue(-a_2, -axisGap, -hm - a_2, -axisGap)
                End If

            ' The up/down tests and the left/right tests are separate Ifs. If none matches, the
            ' coordinates set on an earlier call remain.
            Case 4
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    If column.IsEdgeDown Then
                        Axis(0).SetValue(-axisGap, b_2, -axisGap, hm + b_2)
                        Axis(1).SetValue(axisGap, b_2, axisGap, hm + b_2)
                        Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - e)
                        Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - e)
                    End If
                    If column.IsEdgeUp Then
                        Axis(0).SetValue(-axisGap, -b_2, -axisGap, -hm - b_2)
                        Axis(1).SetValue(axisGap, -b_2, axisGap, -hm - b_2)
                        Axis(2).SetValue(-axisGap, b_2, -axisGap, b_2 + e)
                        Axis(3).SetValue(axisGap, b_2, axisGap, b_2 + e)
                    End If

                Else
                    If column.IsEdgeLeft Then
                        Axis(0).SetValue(a_2, -axisGap, hm + a_2, -axisGap)
                        Axis(1).SetValue(a_2, axisGap, hm + a_2, axisGap)
                        Axis(2).SetValue(-a_2, -axisGap, -a_2 - c, -axisGap)
                        Axis(3).SetValue(-a_2, axisGap, -a_2 - c, axisGap)
                    End If
                    If column.IsEdgeRight Then
                        Axis(0).SetValue(-a_2, -axisGap, -hm - a_2, -axisGap)
                        Axis(1).SetValue(-a_2, axisGap, -hm - a_2, axisGap)
                        Axis(2).SetValue(a_2, -axisGap, a_2 + c, -axisGap)
                        Axis(3).SetValue(a_2, axisGap, a_2 + c, axisGap)
                    End If
                End If

            ' The round case uses b_2 for the y extents and a_2 for the x extents; unlike in the
            ' joint code, b is not replaced by a here.
            Case 5
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    Axis(0).SetValue(-axisGap, b_2 + hm, -axisGap, b_2)
                    Axis(1).SetValue(axisGap, b_2 + hm, axisGap, b_2)
                    Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                    Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                Else
                    Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                    Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                    Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                    Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                End If
            ' Round column at an edge: a_2 is used on both axes.
            Case 6
                If orientation.Equals(LatticeGriderOrientation.Vertical) Then
                    Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                    Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                    Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                    Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                ElseIf column.IsEdgeUp Then
                    Axis(0).SetValue(-axisGap, a_2, -axisGap, a_2 + e)
                    Axis(1).SetValue(axisGap, a_2, axisGap, a_2 + e)
                    Axis(2).SetValue(-axisGap, -a_2, -axisGap, -a_2 - hm)
                    Axis(3).SetValue(axisGap, -a_2, axisGap, -a_2 - hm)
                ElseIf column.IsEdgeDown Then
                    Axis(0).SetValue(-axisGap, a_2, -axisGap, a_2 + hm)
                    Axis(1).SetValue(axisGap, a_2, axisGap, a_2 + hm)
                    Axis(2).SetValue(-axisGap, -a_2, -axisGap, -a_2 - e)
                    Axis(3).SetValue(axisGap, -a_2, axisGap, -a_2 - e)
                End If

            Case 7
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    If column.IsEdgeDown Then
                        Axis(0).SetValue(-axisGap, a_2, -axisGap, hm + a_2)
                        Axis(1).SetValue(axisGap, a_2, axisGap, hm + a_2)
                        Axis(2).SetValue(-axisGap, -a_2, -axisGap, -a_2 - e)
                        Axis(3).SetValue(axisGap, -a_2, axisGap, -a_2 - e)
                    End If
                    If column.IsEdgeUp Then
                        Axis(0).SetValue(-axisGap, -a_2, -axisGap, -hm - a_2)
                        Axis(1).SetValue(axisGap, -a_2, axisGap, -hm - a_2)
                        Axis(2).SetValue(-axisGap, a_2, -axisGap, a_2 + e)
                        Axis(3).SetValue(axisGap, a_2, axisGap, a_2 + e)
                    End If

                Else
                    If column.IsEdgeLeft Then
                        Axis(0).SetValue(a_2, -axisGap, hm + a_2, -axisGap)
                        Axis(1).SetValue(a_2, axisGap, hm + a_2, axisGap)
                        Axis(2).SetValue(-a_2, -axisGap, -a_2 - c, -axisGap)
                        Axis(3).SetValue(-a_2, axisGap, -a_2 - c, axisGap)
                    End If
                    If column.IsEdgeRight Then
                        Axis(0).SetValue(-a_2, -axisGap, -hm - a_2, -axisGap)
                        Axis(1).SetValue(-a_2, axisGap, -hm - a_2, axisGap)
                        Axis(2).SetValue(a_2, -axisGap, a_2 + c, -axisGap)
                        Axis(3).SetValue(a_2, axisGap, a_2 + c, axisGap)
                    End If
                End If

            ' Only Axis(0) and Axis(1) are drawn; 2 and 3 leave the collection.
            Case 8
                MyBase.Remove(Axis(2))
                MyBase.Remove(Axis(3))
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    If column.IsEdgeDown Then
                        Axis(0).SetValue(-axisGap, a_2, -axisGap, hm + a_2)
                        Axis(1).SetValue(axisGap, a_2, axisGap, hm + a_2)

                    End If
                    If column.IsEdgeUp Then
                        Axis(0).SetValue(-axisGap, -a_2, -axisGap, -hm - a_2)
                        Axis(1).SetValue(axisGap, -a_2, axisGap, -hm - a_2)

                    End If

                Else
                    If column.IsEdgeLeft Then
                        Axis(0).SetValue(a_2, -axisGap, hm + a_2, -axisGap)
                        Axis(1).SetValue(a_2, axisGap, hm + a_2, axisGap)

                    End If
                    If column.IsEdgeRight Then
                        Axis(0).SetValue(-a_2, -axisGap, -hm - a_2, -axisGap)
                        Axis(1).SetValue(-a_2, axisGap, -hm - a_2, axisGap)

                    End If
                End If

            ' The left/right test runs after the up/down test and overwrites its coordinates.
            ' Axis(0) and Axis(1), once removed by the up/down branch, are not re-added here. In
            ' the vertical branch, a left or right edge keeps only Axis(0) and Axis(1).
            Case 9
                If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                    If column.IsEdgeUp Then
                        MyBase.Remove(Axis(0))
                        MyBase.Remove(Axis(1))
                        Axis(2).SetValue(-axisGap, -b_2, -axisGap, -hm - b_2)
                        Axis(3).SetValue(axisGap, -b_2, axisGap, -hm - b_2)
                    ElseIf column.IsEdgeDown Then
                        MyBase.Remove(Axis(0))
                        MyBase.Remove(Axis(1))
                        Axis(2).SetValue(-axisGap, b_2, -axisGap, hm + b_2)
                        Axis(3).SetValue(axisGap, b_2, axisGap, hm + b_2)
                    End If

                    If column.IsEdgeLeft Or column.IsEdgeRight Then
                        Axis(0).SetValue(-axisGap, -a_2, -axisGap, -hm - a_2)
                        Axis(1).SetValue(axisGap, -a_2, axisGap, -hm - a_2)
                        Axis(2).SetValue(-axisGap, a_2, -axisGap, hm + a_2)
                        Axis(3).SetValue(axisGap, a_2, axisGap, hm + a_2)
                    End If
                Else
                    If column.IsEdgeUp Or column.IsEdgeDown Then
                        Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                        Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                        Axis(2).SetValue(a_2, axisGap, hm + a_2, axisGap)
                        Axis(3).SetValue(a_2, -axisGap, hm + a_2, -axisGap)
                    End If
                    If column.IsEdgeLeft Then
                        Axis(0).SetValue(b_2, axisGap, hm + b_2, axisGap)
                        Axis(1).SetValue(b_2, -axisGap, hm + b_2, -axisGap)
                        MyBase.Remove(Axis(2))
                        MyBase.Remove(Axis(3))
                    End If
                    If column.IsEdgeRight Then
                        Axis(0).SetValue(-hm - b_2, axisGap, -b_2, axisGap)
                        Axis(1).SetValue(-hm - b_2, -axisGap, -b_2, -axisGap)
                        MyBase.Remove(Axis(2))
                        MyBase.Remove(Axis(3))
                    End If
                End If

            ' Both branches of the a = b test set the same coordinates, so oval and round columns
            ' give the same axis lines.
            Case 10
                If Not a = b Then
                    If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                        Axis(0).SetValue(-axisGap, b_2 + hm, -axisGap, b_2)
                        Axis(1).SetValue(axisGap, b_2 + hm, axisGap, b_2)
                        Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                        Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                    Else
                        Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                        Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                        Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                        Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                    End If
                Else
                    If orientation.Equals(LatticeGriderOrientation.Horizontal) Then
                        Axis(0).SetValue(-axisGap, b_2 + hm, -axisGap, b_2)
                        Axis(1).SetValue(axisGap, b_2 + hm, axisGap, b_2)
                        Axis(2).SetValue(-axisGap, -b_2, -axisGap, -b_2 - hm)
                        Axis(3).SetValue(axisGap, -b_2, axisGap, -b_2 - hm)
                    Else
                        Axis(0).SetValue(-a_2 - hm, axisGap, -a_2, axisGap)
                        Axis(1).SetValue(-a_2 - hm, -axisGap, -a_2, -axisGap)
                        Axis(2).SetValue(a_2, axisGap, a_2 + hm, axisGap)
                        Axis(3).SetValue(a_2, -axisGap, a_2 + hm, -axisGap)
                    End If
                End If

        End Select

        Call SetBounds()
    End Sub


    ''' <summary>
    ''' Positions the four joints across the slab bands. s_1 sets the x position of joints 2 and 3
    ''' and s_2 the y position of joints 0 and 1. Free alignment leaves them at 0, centred on the
    ''' column axis. Visibility for each pair is set after all geometry.
    ''' </summary>
    Private Sub SetPririraJoint(geoCase As Integer)
        ' Element joints are drawn only for prefabricated (element) slabs whose product is not
        ' Latus. This complements SetAxis, so an element slab shows either axis lines or joints
        ' depending on the product.
        If (Not slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab) Or m_position.Common.Product = EProduct.Latus Then
            MyBase.Remove(joint(0))
            MyBase.Remove(joint(1))
            MyBase.Remove(joint(2))
            MyBase.Remove(joint(3))
            Exit Sub
        End If

        Dim hm As Double = slab.dm.Value(measurementUnit) * hmMultiplicator
        Dim a As Double = column.a(measurementUnit)
        Dim b As Double = column.b(measurementUnit)
        Dim c As Double = column.c(measurementUnit)
        Dim e As Double = column.e(measurementUnit)

        Dim a_2 As Double = a / 2
        Dim b_2 As Double = b / 2

        'Abstand des Joint zur Plattenecke
        Dim s_1 As Double = 0
        '£bei geometry = 5 muss a mit b vertauschtt werden , b_2 wird zu a_2!
        Dim s_2 As Double = 0

        ' Round and square cases use a for both sizes, so the alignment offsets below use a_2 in
        ' both directions.
        Select Case geoCase
            Case 5, 6, 7, 8
                b = a
                b_2 = a_2
        End Select


        ' Right alignment with a = 30 gives s_1 = 15 - 2 = 13, a strip from 11 to 15 flush with
        ' the right face.
        Select Case m_position.Pririra.JointHorizontalAlignment
            Case EJointHorizontalAlignment.Left
                s_1 = -a_2 + jointWidth_2
            Case EJointHorizontalAlignment.Right
                s_1 = a_2 - jointWidth_2
            Case EJointHorizontalAlignment.Free

        End Select
        Select Case m_position.Pririra.JointVerticalAlignment
            Case EJointVerticalAlignment.Top
                s_2 = b_2 - jointWidth_2
            Case EJointVerticalAlignment.Bottom
                s_2 = -b_2 + jointWidth_2
            Case EJointVerticalAlignment.Free

        End Select


        ' Joints are created and re-added in the same way as the axis lines, which undoes a Remove
        ' made by an earlier case 8 or 9 pass.
        If joint(0) Is Nothing Then
            joint(0) = New vp_Rectangle
        End If
        If joint(1) Is Nothing Then
            joint(1) = New vp_Rectangle
        End If
        If joint(2) Is Nothing Then
            joint(2) = New vp_Rectangle
        End If
        If joint(3) Is Nothing Then
            joint(3) = New vp_Rectangle
        End If

        If Not MyBase.Collection.Contains(joint(0)) Then
            MyBase.Add(joint(0))
        End If
        If Not MyBase.Collection.Contains(joint(1)) Then
            MyBase.Add(joint(1))
        End If
        If Not MyBase.Collection.Contains(joint(2)) Then
            MyBase.Add(joint(2))
        End If
        If Not MyBase.Collection.Contains(joint(3)) Then
            MyBase.Add(joint(3))
        End If

        joint(0).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        joint(1).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        joint(2).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
        joint(3).LineStyle = System.Drawing.Drawing2D.DashStyle.Dot

        joint(0).LineColor = Color.Gray
        joint(1).LineColor = Color.Gray
        joint(2).LineColor = Color.Gray
        joint(3).LineColor = Color.Gray

        joint(0).FillColor = Color.LightGray
        joint(1).FillColor = Color.LightGray
        joint(2).FillColor = Color.LightGray
        joint(3).FillColor = Color.LightGray


        Select Case geoCase

            ' Joints 0 and 1 run across the left and right bands from the column face out by hm,
            ' at height s_2; joints 2 and 3 run across the lower and upper bands at x = s_1. With
            ' a_2 15, hm 120 and s_2 0, joint(0) spans (-135, -2) to (-15, 2).
            Case 1
                joint(0).SetValue(-a_2 - hm, s_2 - jointWidth_2, -a_2, s_2 + jointWidth_2)
                joint(1).SetValue(a_2, s_2 - jointWidth_2, a_2 + hm, s_2 + jointWidth_2)
                joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, -b_2 - hm)
                joint(3).SetValue(s_1 - jointWidth_2, b_2 + hm, s_1 + jointWidth_2, b_2)

            ' The joint on the edge side stops at e instead of running out by hm.
            Case 2
                joint(0).SetValue(-a_2 - hm, s_2 - jointWidth_2, -a_2, s_2 + jointWidth_2)
                joint(1).SetValue(a_2, s_2 - jointWidth_2, a_2 + hm, s_2 + jointWidth_2)
                If column.IsEdgeUp Then
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, -b_2 - hm)
                    joint(3).SetValue(s_1 - jointWidth_2, b_2 + e, s_1 + jointWidth_2, b_2)
                ElseIf column.IsEdgeDown Then
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, -b_2 - e)
                    joint(3).SetValue(s_1 - jointWidth_2, b_2 + hm, s_1 + jointWidth_2, b_2)
                End If

            ' For a left edge the y positions of joints 0 and 1 are shifted by +hm, and for a
            ' right edge by -hm. Joints 2 and 3 cover y spans of length hm next to the faces.
            Case 3
                If column.IsEdgeLeft Then
                    joint(0).SetValue(a_2, s_2 + hm - jointWidth_2, hm + a_2, s_2 + hm + jointWidth_2)
                    joint(1).SetValue(-a_2, s_2 + hm - jointWidth_2, -a_2 - c, s_2 + hm + jointWidth_2)
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, hm - b_2)
                    joint(3).SetValue(s_1 - jointWidth_2, hm + b_2, s_1 + jointWidth_2, 2 * hm + b_2)
                ElseIf column.IsEdgeRight Then
                    joint(0).SetValue(a_2, s_2 - hm - jointWidth_2, a_2 + c, s_2 - hm + jointWidth_2)
                    joint(1).SetValue(-a_2, s_2 - hm - jointWidth_2, -hm - a_2, s_2 - hm + jointWidth_2)
                    joint(2).SetValue(s_1 - jointWidth_2, b_2, s_1 + jointWidth_2, -hm + b_2)
                    joint(3).SetValue(s_1 - jointWidth_2, -hm - b_2, s_1 + jointWidth_2, 2 * -hm - b_2)
                End If

            ' Each of the four combined edge tests sets joints 0 and 1 for one corner. Joints 2
            ' and 3 run out by hm and then to e on the edge side.
            Case 4
                If column.IsEdgeDown And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2, s_2 - hm - jointWidth_2, hm + a_2, s_2 - hm + jointWidth_2)
                    joint(1).SetValue(-a_2, s_2 - hm - jointWidth_2, -a_2 - c, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeDown And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2, s_2 - hm - jointWidth_2, -hm - a_2, s_2 - hm + jointWidth_2)
                    joint(1).SetValue(a_2, s_2 - hm - jointWidth_2, a_2 + c, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2, s_2 + hm - jointWidth_2, hm + a_2, s_2 + hm + jointWidth_2)
                    joint(1).SetValue(-a_2, s_2 + hm - jointWidth_2, -a_2 - c, s_2 + hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2, s_2 + hm - jointWidth_2, -hm - a_2, s_2 + hm + jointWidth_2)
                    joint(1).SetValue(a_2, s_2 + hm - jointWidth_2, a_2 + c, s_2 + hm + jointWidth_2)
                End If
                If column.IsEdgeDown Then
                    joint(2).SetValue(s_1 - jointWidth_2, b_2, s_1 + jointWidth_2, -hm + b_2)
                    joint(3).SetValue(s_1 - jointWidth_2, -hm - b_2, s_1 + jointWidth_2, -hm - b_2 - e)
                End If
                If column.IsEdgeUp Then
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, hm - b_2)
                    joint(3).SetValue(s_1 - jointWidth_2, hm + b_2, s_1 + jointWidth_2, hm + b_2 + e)
                End If

            ' Round column. When an alignment is set, the joints are trimmed where they meet the
            ' circle of radius b_2 + hm, and the inner end runs to the centre line.
            Case 5
                Dim f As Double = 0
                Dim s As Double = 0
                Dim f_1 As Double = 0
                If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                    f = b_2
                    ' s is the angle at which a line at height b_2 - jointWidth_2 meets a circle
                    ' of radius R = b_2 + hm. f_1 = R(1 - cos s) is how far that meeting point
                    ' lies inside the circle's extreme. With b_2 15 and hm 120, s = asin(13/135) ≈
                    ' 0.0964 and f_1 ≈ 0.63.
                    s = System.Math.Asin((b_2 - jointWidth_2) / (b_2 + hm))
                    f_1 = (b_2 + hm) * (1 - System.Math.Cos(s))
                End If
                ' Positions here are measured from the circle's left and bottom extremes rather
                ' than the centre, so x runs from 0 to a + 2hm. With Free alignment, joint(0)
                ' spans 0 to hm, from the outer extreme to the column face.
                joint(0).SetValue(f_1, s_2 + hm + b_2 - jointWidth_2, hm + f, s_2 + hm + b_2 + jointWidth_2)
                joint(1).SetValue(hm + a - f, s_2 + hm + b_2 - jointWidth_2, a + 2 * hm - f_1, s_2 + hm + b_2 + jointWidth_2)
                f = 0
                s = 0
                f_1 = 0
                If (m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free) Then
                    f = b_2
                    s = System.Math.Asin((b_2 - jointWidth_2) / (b_2 + hm))
                    f_1 = (b_2 + hm) * (1 - System.Math.Cos(s))
                End If
                joint(2).SetValue(s_1 + hm + b_2 - jointWidth_2, f_1, s_1 + hm + b_2 + jointWidth_2, hm + f)
                joint(3).SetValue(s_1 + hm + b_2 - jointWidth_2, a + hm - f, s_1 + hm + b_2 + jointWidth_2, 2 * hm + a - f_1)

            ' Round edge column. The arc trim f_1 applies only when the alignment is opposite the
            ' edge (Top with a down edge, or Bottom with an up edge), which is the side where the
            ' classic outline places the half circle.
            Case 6
                Dim f As Double = 0

                Dim s As Double = 0

                Dim f_1 As Double = 0
                If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                    f = a_2

                    s = System.Math.Asin((b_2 - jointWidth_2) / (a_2 + hm))
                    If (m_position.Pririra.JointVerticalAlignment = EJointVerticalAlignment.Top And column.IsEdgeDown) Or
                (m_position.Pririra.JointVerticalAlignment = EJointVerticalAlignment.Bottom And column.IsEdgeUp) Then

                        f_1 = (a_2 + hm) * (1 - System.Math.Cos(s))

                    End If

                End If
                If column.IsEdgeUp Then
                    joint(0).SetValue(-a_2 - hm + f_1, s_2 - jointWidth_2, -a_2 + f, s_2 + jointWidth_2)
                    joint(1).SetValue(a_2 - f, s_2 - jointWidth_2, a_2 + hm - f_1, s_2 + jointWidth_2)
                End If
                If column.IsEdgeDown Then
                    joint(0).SetValue(-hm - a_2 + f_1, s_2 - jointWidth_2, -a_2 + f, s_2 + jointWidth_2)
                    joint(1).SetValue(a_2 - f, s_2 - jointWidth_2, a_2 + hm - f_1, s_2 + jointWidth_2)
                End If
                f = 0
                s = 0
                f_1 = 0
                If (m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free) Then
                    f = a_2

                    s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                    f_1 = (a_2 + hm) * (1 - System.Math.Cos(s))

                End If
                ' Joints 2 and 3: the edge-side one runs to e, and the other is trimmed by f_1 at
                ' the arc.
                If column.IsEdgeUp Then
                    joint(2).SetValue(s_1 - jointWidth_2, a_2 - f, s_1 + jointWidth_2, a_2 + e)
                    joint(3).SetValue(s_1 - jointWidth_2, -a_2 + f, s_1 + jointWidth_2, -a_2 - hm + f_1)
                ElseIf column.IsEdgeDown Then
                    joint(2).SetValue(s_1 - jointWidth_2, -a_2 + f, s_1 + jointWidth_2, -a_2 - e)
                    joint(3).SetValue(s_1 - jointWidth_2, a_2 - f, s_1 + jointWidth_2, a_2 + hm - f_1)
                End If

            ' Round corner column. Vertical and horizontal trims are computed separately, each
            ' applied only when the alignment points away from the edge. f and f2 move the inner
            ' ends by a_2 whenever an alignment is set.
            Case 7
                Dim f As Double = 0

                Dim s As Double = 0

                Dim f_1 As Double = 0

                If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                    f = a_2
                    s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                    If m_position.Pririra.JointVerticalAlignment = EJointVerticalAlignment.Top And column.IsEdgeDown Or
                        m_position.Pririra.JointVerticalAlignment = EJointVerticalAlignment.Bottom And column.IsEdgeUp Then

                        f_1 = (a_2 + hm) * (1 - System.Math.Cos(s))
                    End If
                End If
                If column.IsEdgeDown And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2 - f, s_2 - hm - jointWidth_2, hm + a_2 - f_1, s_2 - hm + jointWidth_2)
                    joint(1).SetValue(-a_2 + f, s_2 - hm - jointWidth_2, -a_2 - c, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeDown And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2 + f, s_2 - hm - jointWidth_2, -hm - a_2 + f_1, s_2 - hm + jointWidth_2)
                    joint(1).SetValue(a_2 - f, s_2 - hm - jointWidth_2, a_2 + c, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2 - f, s_2 + hm - jointWidth_2, hm + a_2 - f_1, s_2 + hm + jointWidth_2)
                    joint(1).SetValue(-a_2 + f, s_2 + hm - jointWidth_2, -a_2 - c, s_2 + hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2 + f, s_2 + hm - jointWidth_2, -hm - a_2 + f_1, s_2 + hm + jointWidth_2)
                    joint(1).SetValue(a_2 - f, s_2 + hm - jointWidth_2, a_2 + c, s_2 + hm + jointWidth_2)
                End If

                Dim f2 As Double = 0

                s = 0

                Dim f3 As Double = 0

                If (m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free) Then
                    f2 = a_2
                    s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                    If m_position.Pririra.JointHorizontalAlignment = EJointHorizontalAlignment.Right And column.IsEdgeLeft Or
                        m_position.Pririra.JointHorizontalAlignment = EJointHorizontalAlignment.Left And column.IsEdgeRight Then

                        f3 = (a_2 + hm) * (1 - System.Math.Cos(s))

                    End If
                End If
                If column.IsEdgeDown Then
                    joint(2).SetValue(s_1 - jointWidth_2, b_2 - f3, s_1 + jointWidth_2, -hm + b_2 - f2)
                    joint(3).SetValue(s_1 - jointWidth_2, -a_2 - hm + f2, s_1 + jointWidth_2, -a_2 - hm - e)
                End If
                If column.IsEdgeUp Then
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2 + f3, s_1 + jointWidth_2, hm - b_2 + f2)
                    joint(3).SetValue(s_1 - jointWidth_2, hm + a_2 - f2, s_1 + jointWidth_2, a_2 + hm + e)
                End If

            ' Only joints 0 and 2 are drawn; 1 and 3 leave the collection.
            Case 8
                MyBase.Remove(joint(1))
                MyBase.Remove(joint(3))
                If column.IsEdgeDown And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2, s_2 - hm - jointWidth_2, hm + a_2, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeDown And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2, s_2 - hm - jointWidth_2, -hm - a_2, s_2 - hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeLeft Then
                    joint(0).SetValue(a_2, s_2 + hm - jointWidth_2, hm + a_2, s_2 + hm + jointWidth_2)
                End If
                If column.IsEdgeUp And column.IsEdgeRight Then
                    joint(0).SetValue(-a_2, s_2 + hm - jointWidth_2, -hm - a_2, s_2 + hm + jointWidth_2)
                End If
                If column.IsEdgeDown Then
                    joint(2).SetValue(s_1 - jointWidth_2, a_2, s_1 + jointWidth_2, -hm + a_2)
                End If
                If column.IsEdgeUp Then
                    joint(2).SetValue(s_1 - jointWidth_2, -a_2, s_1 + jointWidth_2, hm - a_2)
                End If

            ' Joints 0 and 1 are set only for up or down edges; for left or right edges they keep
            ' earlier coordinates. For up and down edges joint 3 is removed and joint 2 lies on
            ' the slab side.
            Case 9
                If column.IsEdgeUp Or column.IsEdgeDown Then
                    joint(0).SetValue(-a_2 - hm, s_2 - jointWidth_2, -a_2, s_2 + jointWidth_2)
                    joint(1).SetValue(a_2, s_2 - jointWidth_2, hm + a_2, s_2 + jointWidth_2)

                End If
                If column.IsEdgeUp Then
                    MyBase.Remove(joint(3))
                    joint(2).SetValue(s_1 - jointWidth_2, -b_2, s_1 + jointWidth_2, -hm - b_2)

                ElseIf column.IsEdgeDown Then
                    MyBase.Remove(joint(3))
                    joint(2).SetValue(s_1 - jointWidth_2, b_2, s_1 + jointWidth_2, hm + b_2)

                End If

            ' Oval column. When a ≠ b, the trim uses the smaller half-size (b_2 when a > b,
            ' otherwise a_2). When a = b, it uses the circular layout of case 5 with a_2.
            Case 10
                Dim f As Double = 0
                Dim s As Double = 0
                Dim f_1 As Double = 0
                If Not a = b Then
                    If a > b Then
                        Dim f0 As Double = 0

                        s = 0
                        Dim f1 As Double = 0
                        If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                            f0 = b_2
                            s = System.Math.Asin((b_2 - jointWidth_2) / (b_2 + hm))
                            f1 = (b_2 + hm) * (1 - System.Math.Cos(s))
                        End If

                        joint(0).SetValue(-a_2 - hm + f1, s_2 - jointWidth_2, -a_2 + f0, s_2 + jointWidth_2)
                        joint(1).SetValue(a_2 - f0, s_2 - jointWidth_2, a_2 + hm - f1, s_2 + jointWidth_2)

                    Else
                        Dim f0 As Double = 0
                        s = 0
                        Dim f1 As Double = 0
                        If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                            f0 = a_2
                            s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                            f1 = (a_2 + hm) * (1 - System.Math.Cos(s))
                        End If

                        joint(0).SetValue(-a_2 - hm + f1, s_2 - jointWidth_2, -a_2 + f0, s_2 + jointWidth_2)
                        joint(1).SetValue(a_2 - f0, s_2 - jointWidth_2, a_2 + hm - f1, s_2 + jointWidth_2)

                    End If

                    If a > b Then
                        Dim f2 As Double = 0

                        s = 0
                        Dim f3 As Double = 0
                        If (m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free) Then
                            f2 = b_2
                            s = System.Math.Asin((b_2 - jointWidth_2) / (b_2 + hm))
                            f3 = (b_2 + hm) * (1 - System.Math.Cos(s))
                        End If

                        joint(2).SetValue(s_1 - jointWidth_2, b_2 + hm - f3, s_1 + jointWidth_2, b_2 - f2)
                        joint(3).SetValue(s_1 - jointWidth_2, -b_2 + f2, s_1 + jointWidth_2, -b_2 - hm + f3)
                    Else
                        Dim f2 As Double = 0

                        s = 0
                        Dim f3 As Double = 0
                        If (m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free) Then
                            f2 = a_2
                            s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                            f3 = (a_2 + hm) * (1 - System.Math.Cos(s))
                        End If

                        joint(2).SetValue(s_1 - jointWidth_2, b_2 + hm - f3, s_1 + jointWidth_2, b_2 - f2)
                        joint(3).SetValue(s_1 - jointWidth_2, -b_2 + f2, s_1 + jointWidth_2, -b_2 - hm + f3)
                    End If

                Else
                    f = 0
                    s = 0
                    f_1 = 0
                    If (m_position.Pririra.JointVerticalAlignment <> EJointVerticalAlignment.Free) Then
                        f = a_2

                        s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                        f_1 = (a_2 + hm) * (1 - System.Math.Cos(s))
                    End If
                    joint(0).SetValue(f_1, s_2 + hm + a_2 - jointWidth_2, hm + f, s_2 + hm + a_2 + jointWidth_2)
                    joint(1).SetValue(hm + a - f, s_2 + hm + a_2 - jointWidth_2, a + 2 * hm - f_1, s_2 + hm + a_2 + jointWidth_2)
                    f = 0
                    f_1 = 0
                    If m_position.Pririra.JointHorizontalAlignment <> EJointHorizontalAlignment.Free Then
                        f = a_2

                        s = System.Math.Asin((a_2 - jointWidth_2) / (a_2 + hm))
                        f_1 = (a_2 + hm) * (1 - System.Math.Cos(s))
                    End If

                    joint(2).SetValue(s_1 + hm + a_2 - jointWidth_2, f_1, s_1 + hm + a_2 + jointWidth_2, hm + f)
                    joint(3).SetValue(s_1 + hm + a_2 - jointWidth_2, hm + a - f, s_1 + hm + a_2 + jointWidth_2, 2 * hm + a - f_1)
                End If
        End Select

        ' Joints 0 and 1 show when DirectionOfFDB is Parallel with JointParallelToFDB, or
        ' Perpendicular with JointPerpendicularToFDB; joints 2 and 3 take the opposite pairing. So
        ' with both flags set both pairs show, and with neither flag set none do.
        joint(0).Visible = (m_position.Pririra.DirectionOfFDB = ELatticeGirderDirection.Parallel And m_position.Pririra.JointParallelToFDB) Or (m_position.Pririra.DirectionOfFDB = ELatticeGirderDirection.Perpendicular And m_position.Pririra.JointPerpendicularToFDB)
        joint(1).Visible = joint(0).Visible

        joint(2).Visible = (m_position.Pririra.DirectionOfFDB = ELatticeGirderDirection.Perpendicular And m_position.Pririra.JointParallelToFDB) Or (m_position.Pririra.DirectionOfFDB = ELatticeGirderDirection.Parallel And m_position.Pririra.JointPerpendicularToFDB)
        joint(3).Visible = joint(2).Visible

        ' Bounds are recomputed after the joints change.
        Call SetBounds()
    End Sub


    ''' <summary>
    ''' Walks the collection once. Dimension lines get DimensionLineColor and the outline gets
    ''' SlabColor for both fill and line. One-way bindings then carry later changes on the
    ''' controller onto those properties. Edge lines, axes and joints are not touched here and keep
    ''' the colours the builders gave them. A null controller throws before the loop.
    ''' </summary>
    Protected Overrides Sub setColorsAndBindings(colorController As ColorProxyController)
        GuardExtensions.ThrowIfNull(colorController, "colorController")
        For n As Integer = 0 To MyBase.Collection.Count - 1
            Dim graphic As vp_ViewBase = MyBase.Collection.Item(n)
            '****** DimensionLines setzen *******
            If GetType(vp_Dimensional_Line).IsAssignableFrom(graphic.GetType) Then
                Dim line As vp_Dimensional_Line = CType(graphic, vp_Dimensional_Line)
                line.LineColor = colorController.DimensionLineColor
                m_bindings.AddOneWay(Function() colorController.DimensionLineColor, Function() line.LineColor, Nothing)
                '********** Slab setzen **********
            ElseIf graphic Is m_rectangle Then
                m_rectangle.FillColor = colorController.SlabColor
                m_rectangle.LineColor = colorController.SlabColor
                m_bindings.AddOneWay(Function() colorController.SlabColor, Function() m_rectangle.FillColor, Nothing)
                m_bindings.AddOneWay(Function() colorController.SlabColor, Function() m_rectangle.LineColor, Nothing)
            End If
        Next

    End Sub


    ''' <summary>
    ''' After the base move, the outline is reset so its cached state follows the moved points.
    ''' </summary>
    Public Overrides Sub MoveTo(x As Double, y As Double)
        MyBase.MoveTo(x, y)
        m_rectangle.Reset()
    End Sub


    ''' <summary>
    ''' The outline polygon; it is Nothing after Clear until the next build.
    ''' </summary>
    Public ReadOnly Property Rectangle As vp_Polygon
        Get
            Return m_rectangle
        End Get
    End Property


    ''' <summary>
    ''' Works on the current polygon, so an outline build must already have run. The fill is changed
    ''' through Brush rather than through FillColor, the property the colour binding targets.
    ''' </summary>
    Public Sub SetSlabContourBlackAndFillTransparent()
        m_rectangle.Brush = Brushes.Transparent
        m_rectangle.LineColor = Color.Black
    End Sub
End Class
