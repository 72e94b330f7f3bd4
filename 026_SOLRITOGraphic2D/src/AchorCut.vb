' Builds 2D cut views of a stud rail. AnchorCut turns one anchor's millimetre dimensions into a
' centimetre outline: a 12-point polygon plus separator lines. BarCut draws the rail rectangle and
' creates one AnchorCut per anchor of the rail. BarCut's constructor stores the position before
' InitGraphic reads its site, which decides whether anchors hang on the top or bottom side. MoveTo
' walks the anchors, adding each one's Distance to a running offset, then places the position
' marking at the bar's midpoint. Fill colours come from an optional ColorProxyController and are
' kept in step through one-way bindings.
Imports System.Drawing

Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project

Imports SellaVia.ViewGraphic
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SellaVia.Core
Imports SellaVia.ExceptionHandle


Imports ASFrame.Bindings
Imports ASFrame.Extensions

Imports SOLRITO.Contracts

Public Class AnchorCut : Inherits vp_PartPicture


    ''' <summary>
    ''' Heights of the head end and of the tapered neck between head and shaft. Each anchor end uses
    ''' one of each, 0.25 cm and 0.5 cm once converted.
    ''' </summary>
    Private Shared ReadOnly m_hEnd As Linear = Linear.Create(2.5, Linear.mm)
    Private Shared ReadOnly m_hPin As Linear = Linear.Create(5, Linear.mm)

    ''' <summary>
    ''' Output unit for all drawing coordinates. Source dimensions arrive in millimetres and are
    ''' converted through ConvertLinear.
    ''' </summary>
    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    Private m_topEnd As New vp_Line
    Private m_topCyl As New vp_Line
    Private m_polygon As New vp_Polygon
    Private m_bottomCyl As New vp_Line
    Private m_bottomEnd As New vp_Line


    Private m_fillColor As Color

    Private m_h As Double
    Private m_d0k As Double
    Private m_d0A As Double
    Private m_rCyl As Double
    Private m_rPin As Double
    ''' <summary>
    ''' Spacing in cm from the previous anchor, or from the bar start for the first one. BarCut sums
    ''' these values to place the anchors.
    ''' </summary>
    Private m_distance As Double = 0
    Private m_isRISSAnchor As Boolean = False


    Public Sub New(ByRef anchor As IAnchor, ByVal _Viewport As vp_Viewport, ByVal fillColor As Color)
        MyBase.New(_Viewport)
        Me.FillColor = fillColor

        ' LANLADEX_RISS_31 anchors get only the top lines, and only one end-plus-neck pair is
        ' subtracted from their length.
        m_isRISSAnchor = isRISS(anchor.Type)

        MyBase.Add(m_polygon)
        MyBase.Add(m_topEnd)
        MyBase.Add(m_topCyl)

        If (Not m_isRISSAnchor) Then
            MyBase.Add(m_bottomCyl)
            MyBase.Add(m_bottomEnd)
        End If

        m_d0k = ConvertLinear(anchor.dk).Value(measurementUnit)
        m_d0A = ConvertLinear(anchor.da).Value(measurementUnit)
        ' Shaft length is the total length minus one (RISS) or two end-plus-neck pairs. Example:
        ' ha = 100 mm gives 10 − 2 × 0.75 = 8.5 cm, or 9.25 cm for RISS.
        m_h = ConvertLinear(anchor.ha).Value(measurementUnit) - CInt(IIf(m_isRISSAnchor, 1, 2)) * (m_hEnd.Value(measurementUnit) + m_hPin.Value(measurementUnit))

        m_rCyl = m_d0k / 2
        m_rPin = m_d0A / 2

        ' The outline is traced from the top-left corner of the head downwards, and each point
        ' after the first is a delta from the previous one. With ha = 100 mm and dk = 25 mm the
        ' start is (−1.25, 5), since (8.5 + 0.5 + 1) / 2 = 5.
        m_polygon.CreatePoints(12)
        m_polygon.SetPoint(0, -m_rCyl, (m_h + 2 * m_hEnd.Value(measurementUnit) + 2 * m_hPin.Value(measurementUnit)) / 2)
        m_polygon.SetPointDelta(1, 0, -m_hEnd.Value(measurementUnit))
        m_polygon.SetPointDelta(2, m_rCyl - m_rPin, -m_hPin.Value(measurementUnit))

        m_polygon.SetPointDelta(3, 0, -m_h)
        ' RISS has no lower head, so the shaft bottom is crossed straight. Points 5 to 8 repeat
        ' that position with zero deltas, keeping the point count at 12 for both shapes.
        If m_isRISSAnchor Then
            m_polygon.SetPointDelta(4, 2 * m_rPin, 0)
            m_polygon.SetPointDelta(5, 0, 0)
            m_polygon.SetPointDelta(6, 0, 0)
            m_polygon.SetPointDelta(7, 0, 0)
            m_polygon.SetPointDelta(8, 0, 0)
        Else
            ' The lower neck flares back out to the head radius, the bottom head is crossed by its
            ' full diameter, and then the mirrored neck returns to the shaft.
            m_polygon.SetPointDelta(4, -m_rCyl + m_rPin, -m_hPin.Value(measurementUnit))
            m_polygon.SetPointDelta(5, 0, -m_hEnd.Value(measurementUnit))
            m_polygon.SetPointDelta(6, m_d0k, 0)
            m_polygon.SetPointDelta(7, 0, +m_hEnd.Value(measurementUnit))
            m_polygon.SetPointDelta(8, m_rPin - m_rCyl, +m_hPin.Value(measurementUnit))
        End If

        ' Climbs the right side of the shaft, neck and head back to the top height of point 0.
        m_polygon.SetPointDelta(9, 0, m_h)
        m_polygon.SetPointDelta(10, m_rCyl - m_rPin, m_hPin.Value(measurementUnit))
        m_polygon.SetPointDelta(11, 0, +m_hEnd.Value(measurementUnit))

        ' Separator lines lie at the heights of polygon points 1 and 2, and at their mirror at the
        ' bottom, marking where head end, neck and shaft meet. In the example they sit at 4.75 and
        ' 4.25.
        m_topEnd.SetValue(-m_rCyl, m_h / 2 + m_hPin.Value(measurementUnit), m_rCyl, m_h / 2 + m_hPin.Value(measurementUnit))

        m_topCyl.SetValue(-m_rPin, m_h / 2, m_rPin, m_h / 2)

        If (Not m_isRISSAnchor) Then
            m_bottomCyl.SetValue(-m_rPin, -m_h / 2, m_rPin, -m_h / 2)

            m_bottomEnd.SetValue(-m_rCyl, -m_h / 2 - m_hPin.Value(measurementUnit), m_rCyl, -m_h / 2 - m_hPin.Value(measurementUnit))
        End If

        Reset()

    End Sub

    Private Function isRISS(ByVal art As HDBArt) As Boolean
        Return art = HDBArt.LANLADEX_RISS_31
    End Function

    Private Function ConvertLinear(ByVal arg As Double) As Linear
        Return Linear.Create(arg, Linear.mm)
    End Function

    ''' <summary>
    ''' Subtracts the head radius from x before delegating, so the position passed in is shifted
    ''' left by half the head diameter.
    ''' </summary>
    Public Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double)
        MyBase.MoveTo(x - m_rCyl, y)
    End Sub

    Public Property FillColor As Drawing.Color
        Get
            Return Me.m_fillColor
        End Get
        Set(ByVal value As Drawing.Color)
            ' Only a changed value reaches the polygon. The field starts as an empty colour, so
            ' passing Color.Empty to the constructor leaves the polygon's fill untouched.
            If value <> Me.m_fillColor Then
                Me.m_fillColor = value

                m_polygon.FillColor = Me.m_fillColor
            End If
        End Set
    End Property

    Public ReadOnly Property Height As Double
        Get
            ' Adds back the ends removed in the constructor, so for either anchor kind this equals
            ' ha in cm (10 for ha = 100 mm).
            Return m_h + CInt(IIf(m_isRISSAnchor, 1, 2)) * (m_hEnd.Value(measurementUnit) + m_hPin.Value(measurementUnit))
        End Get
    End Property


    Public Property Distance As Double
        Get
            Return m_distance
        End Get
        Set(ByVal value As Double)
            m_distance = value
        End Set
    End Property

End Class

<Serializable()>
Public Class BarCut : Inherits AbstractBindingPartPicture

    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    Private m_position As HDBPosition

    Private m_isDown As Boolean = False
    Public ReadOnly Property isDown As Boolean
        Get
            Return m_isDown
        End Get
    End Property


    Private m_Rail As New vp_Rectangle
    Private m_markingNumber As Integer
    Private m_description As String
    Private m_marking As New PositionMarking
    Public ReadOnly Property Marking As PositionMarking
        Get
            Return m_marking
        End Get
    End Property

    ''' <summary>
    ''' Anchor views kept in rail order. Order matters because each Distance is measured from the
    ''' anchor before it.
    ''' </summary>
    Private m_anchorList As New List(Of AnchorCut)

    Private m_distance As Double = 0
    Public Property Distance As Double
        Get
            Return m_distance
        End Get
        Set(ByVal value As Double)
            m_distance = value
        End Set
    End Property


    Private m_width As Double = 0
    Public ReadOnly Property Width As Double
        Get
            Return m_width
        End Get
    End Property

    ''' <summary>
    ''' Span left after the last anchor: the width minus every anchor's Distance. Example: width 100
    ''' with distances 10, 30 and 30 gives 30.
    ''' </summary>
    Public ReadOnly Property LastDistance As Double
        Get
            Dim result = m_width
            For Each cut As AnchorCut In m_anchorList
                result -= cut.Distance
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Indexes straight into the anchor list, so an index outside 0 to Count − 1 throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As AnchorCut
        Get
            Return m_anchorList(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_anchorList.Count
        End Get
    End Property


    ''' <summary>
    ''' Bar thickness is 4 mm by default and becomes 15 mm as soon as any anchor of the rail is
    ''' RISS.
    ''' </summary>
    Private m_barHeight As Linear = Linear.Create(4, Linear.mm)

    Private m_railList As IStudRailElement = Nothing


    Public Sub New(ByVal _Viewport As vp_Viewport, ByRef position As HDBPosition, ByRef railList As IStudRailElement,
                   ByVal markingNumber As Integer, ByVal serviceContainer As IApplicationService)
        MyBase.New(_Viewport, serviceContainer)

        MyBase.Add(m_marking)

        m_markingNumber = markingNumber
        m_railList = railList

        Init(position)
        InitGraphic(railList)

    End Sub

    Public Sub Init(ByRef position As HDBPosition)
        m_position = position
    End Sub

    Private Function ConvertLinear(ByVal arg As Double) As Linear
        Return Linear.Create(arg, Linear.mm)
    End Function


    Public Sub InitGraphic(ByRef railList As IStudRailElement)

        MyBase.Add(m_Rail)


        m_width = ConvertLinear(railList.Length).Value(measurementUnit)
        m_description = railList.Marking

        ' Compares the enum names as strings, so any site other than DOWN puts the anchors on the
        ' top side.
        m_isDown = String.Equals(m_position.Arrangement.Combinations.Site.ToString(), EElementPlacing.DOWN.ToString())

        Dim anchors As List(Of IAnchor) = railList.Anchors

        ' When this is Nothing, anchors get Color.Empty and no colour bindings are registered.
        Dim serviceController = m_serviceProvider.GetService(Of ColorProxyController)()

        ' Anchors are created only while the list is empty, so a later InitGraphic call recomputes
        ' width and rail size but keeps the existing anchor views.
        If m_anchorList.Count = 0 Then


            For Each anchorData As IAnchor In anchors
                Dim anchorGraphic = New AnchorCut(anchorData, Viewport, If(Object.ReferenceEquals(serviceController, Nothing), Color.Empty, serviceController.StudRailAnchorColor))
                MyBase.Add(anchorGraphic)

                If Not Object.ReferenceEquals(serviceController, Nothing) Then
                    ' The one-way binding keeps each anchor's fill following the controller's
                    ' anchor colour after construction.
                    m_bindings.AddOneWay(Function() serviceController.StudRailAnchorColor, Function() anchorGraphic.FillColor, Nothing)
                End If
                m_anchorList.Add(anchorGraphic)

                If isRISS(anchorData.Type) Then
                    m_barHeight = Linear.Create(15, Linear.mm)

                    ' On top-side rails, RISS anchors are passed to Drive with a new vp_Point and
                    ' 180, so only bottom-side rails keep the shape as built.
                    If Not m_isDown Then
                        anchorGraphic.Drive(New vp_Point, 180)
                    End If
                End If


                anchorGraphic.Distance = ConvertLinear(anchorData.Distance).Value(measurementUnit)

            Next

        End If

        ' The rail rectangle starts at the local origin and is 0.5 cm shorter than the rail
        ' length.
        m_Rail.SetValue(0, 0, m_width - 0.5, m_barHeight.Value(measurementUnit))

        If Not Object.ReferenceEquals(serviceController, Nothing) Then
            m_Rail.FillColor = serviceController.StudRailBarColor

            m_bindings.AddOneWay(Function() serviceController.StudRailBarColor, Function() m_Rail.FillColor, Nothing)
        End If


        SetBounds()


    End Sub


    ''' <summary>
    ''' The side the anchors go on follows isDown, which InitGraphic fixes.
    ''' </summary>
    Public Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double)
        If isDown Then
            Me.MoveToBottom(x, y)
        Else
            Me.MoveToTop(x, y)
        End If
    End Sub

    Public Sub MoveToTop(ByVal x As Double, ByVal y As Double)

        ' When drawing right to left, the rail is shifted left by its own width so that x stays
        ' its right end. Each Distance is negated so the anchors run leftwards.
        m_Rail.MoveTo(x + CDbl(IIf(FromLeftToRight, 0, -m_Rail.Bounds.Width)), y)

        Dim sumDistance As Double = 0
        For Each cut As AnchorCut In m_anchorList
            sumDistance += CDbl(IIf(FromLeftToRight, cut.Distance, -cut.Distance))
            ' Anchors end at y and extend Height below it, while the rail starts at y.
            ' MoveToBottom swaps these two sides around the same edge.
            cut.MoveTo(x + sumDistance, y - cut.Height)
        Next

        ' p0 sits at the horizontal middle of the bar, half its thickness in. p1 starts 10 to the
        ' right of p0 and is turned 90 degrees about it (−90 in MoveToBottom) to give the
        ' marking's direction.
        Dim p0 = New vp_Point(x + CDbl(IIf(FromLeftToRight, Width, -Width)) / 2, y + BarHeight / 2)
        Dim p1 = p0.Clone()

        SellaVia.ViewGraphic.Geo.Move(p1, 10, 0)
        SellaVia.ViewGraphic.Geo.DrivePoint_DEG(p1, p0, 90)

        Marking.SetValues(p1, p0, m_markingNumber)
    End Sub

    Public Sub MoveToBottom(ByVal x As Double, ByVal y As Double)

        ' Here the rail spans y − BarHeight to y, so anchors placed at y extend on the opposite
        ' side from MoveToTop.
        m_Rail.MoveTo(x + CDbl(IIf(FromLeftToRight, 0, -m_Rail.Bounds.Width)), y - BarHeight)

        Dim sumDistance As Double = 0
        For Each cut As AnchorCut In m_anchorList
            sumDistance += CDbl(IIf(FromLeftToRight, cut.Distance, -cut.Distance))
            cut.MoveTo(x + sumDistance, y)
        Next

        Dim p0 = New vp_Point(x + CDbl(IIf(FromLeftToRight, Width, -Width)) / 2, y - BarHeight / 2)
        Dim p1 = p0.Clone()

        SellaVia.ViewGraphic.Geo.Move(p1, 10, 0)
        SellaVia.ViewGraphic.Geo.DrivePoint_DEG(p1, p0, -90)

        Marking.SetValues(p1, p0, m_markingNumber)
    End Sub


    Public Property FromLeftToRight As Boolean = True

    Private Function isRISS(ByVal art As HDBArt) As Boolean
        Return art = HDBArt.LANLADEX_RISS_31
    End Function

    Public ReadOnly Property Height As Double
        Get
            ' Bar thickness plus the first anchor's height only, rounded to five decimals.
            Return System.Math.Round(Me.BarHeight + Me.AnchorHeigth, 5)
        End Get
    End Property
    Public ReadOnly Property BarHeight As Double
        Get
            Return m_barHeight.Value(measurementUnit)
        End Get
    End Property
    Public ReadOnly Property AnchorHeigth As Double
        Get
            ' An empty rail has no anchor height, so Height is then just BarHeight.
            If m_anchorList.Count > 0 Then
                Return System.Math.Round(m_anchorList(0).Height, 5)
            End If

            Return 0
        End Get
    End Property
End Class
