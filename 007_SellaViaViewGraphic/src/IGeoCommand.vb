' Defines the drawable shapes of a viewport: a line, a circle, and a point-list polygon from which
' a rectangle and an open polyline derive. Each shape keeps its model coordinates in vp_Point
' objects it holds. Every editing call (SetValue, Move, Drive, Mirror, Scaling) changes those
' points in place and then calls SetMinMax. While the shape is Visible, SetMinMax hands its
' extreme points to Viewport.MinMaxXY and recomputes mBounds through SetBounds. Draw maps model
' points to screen positions with Viewport.TransformPoint and paints them with GDI+, and
' IsMouseOver tests the cursor against the XDraw/YDraw values left by that mapping, so a hit test
' reflects the last Draw. DXF exports the model coordinates through DXFFormat.Obj after passing
' each value through Viewport.LConv.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms
Imports SellaVia.Math
Imports SellaVia.Windows
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports SellaVia.Common
Imports SellaVia.Windows.Forms


#Region "Basis ViewPort"

''' <summary>
''' A straight segment held as two point objects owned by the instance; every transform changes
''' these two points in place and then refreshes extents and bounds.
''' </summary>
<Serializable()> Public Class vp_Line
    Inherits vp_LineBase

    ''' <summary>
    ''' StartPoint and EndPoint return these objects themselves, so a caller changing X or Y through
    ''' them moves the line without SetMinMax running, and mBounds stays stale until the next
    ''' editing call or Reset.
    ''' </summary>
    Private mStartPoint As New vp_Point(0, 0)
    ReadOnly Property StartPoint() As vp_Point
        Get
            Return mStartPoint
        End Get
    End Property

    Private mEndPoint As New vp_Point(0, 0)
    ReadOnly Property EndPoint() As vp_Point
        Get
            Return mEndPoint
        End Get
    End Property

    ''' <summary>
    ''' Hit tolerance for IsMouseOver in screen units: the cursor counts as on the line when its
    ''' perpendicular distance is strictly below 3.
    ''' </summary>
    Private maxAbstLine As Double = 3

#Region "Konstruktoren"
    Public Sub New()
        'nothing
    End Sub

    ''' <summary>
    ''' The viewport given here is used by Draw, DXF and SetMinMax; an instance built with the
    ''' parameterless constructor needs Viewport assigned before it is drawn, exported or edited
    ''' while Visible.
    ''' </summary>
    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyClass.New()

        Viewport = _Viewport
    End Sub
#End Region

#Region "SetValue"
    ''' <summary>
    ''' Copies the coordinates into the line's own points rather than keeping the passed objects, so
    ''' later changes to startPoint or endPoint do not reach the line.
    ''' </summary>
    Public Overloads Sub SetValue(ByVal startPoint As vp_Point, ByVal endPoint As vp_Point)
        Call SetValue(startPoint.X, startPoint.Y, startPoint.Z, endPoint.X, endPoint.Y, endPoint.Z)
    End Sub

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double)
        Call SetValue(AX, AY, 0, EX, EY, 0)
    End Sub

    ''' <summary>
    ''' All six coordinates are written before SetMinMax runs once, so extents and bounds are
    ''' computed from the complete new line.
    ''' </summary>
    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal AZ As Double, ByVal EX As Double, ByVal EY As Double, ByVal EZ As Double)
        mStartPoint.X = AX
        mStartPoint.Y = AY
        mStartPoint.Z = AZ

        mEndPoint.X = EX
        mEndPoint.Y = EY
        mEndPoint.Z = EZ

        SetMinMax()
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Builds a pen whose alpha comes from Transparent and whose width is CurrentLineWith, maps
    ''' both ends to screen coordinates and draws between them; the pen is disposed after use.
    ''' </summary>
    Public Overrides Sub Draw(ByRef objG As Graphics)
        Dim mPen As New Pen(Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        mPen.DashStyle = LineStyle
        ' An empty pattern array leaves the DashStyle from LineStyle in effect; a non-empty one
        ' replaces it, since assigning DashPattern switches a GDI+ pen to a custom dash style.
        If LineDashPattern.Length > 0 Then mPen.DashPattern = LineDashPattern

        ' Both ends must be transformed before their XDraw/YDraw are read below; these screen
        ' values are also what IsMouseOver measures against afterwards.
        Viewport.TransformPoint(mStartPoint)
        Viewport.TransformPoint(mEndPoint)

        'Linie zeichnen
        objG.DrawLine(mPen, mStartPoint.XDraw, mStartPoint.YDraw, mEndPoint.XDraw, mEndPoint.YDraw)
        mPen.Dispose()
    End Sub
#End Region

#Region "DXF"
    ''' <summary>
    ''' Writes one DXF line from the model coordinates, not the screen ones, with each coordinate
    ''' passed through Viewport.LConv.
    ''' </summary>
    Public Overrides Sub DXF()
        With Viewport
            DXFFormat.Obj.DXF_Line(Me.DXFLayer, Me.DXFColor, _
                                    .LConv(mStartPoint.X), .LConv(mStartPoint.Y), .LConv(mStartPoint.Z), _
                                    .LConv(mEndPoint.X), .LConv(mEndPoint.Y), .LConv(mEndPoint.Z))
        End With

    End Sub
#End Region

#Region "Move"
    ''' <summary>
    ''' Both ends shift by the same offset, so length and direction stay unchanged; (0,0)-(4,0)
    ''' moved by (1,2,0) becomes (1,2)-(5,2).
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        'verschiebt Linie um "dx", "dy" und "dz"
        mStartPoint.X += dx
        mStartPoint.Y += dy
        mStartPoint.Z += dz
        mEndPoint.X += dx
        mEndPoint.Y += dy
        mEndPoint.Z += dz
        SetMinMax()
    End Sub

#End Region

#Region "Drive"
    ''' <summary>
    ''' Both ends go through Geo.DrivePoint_DEG with the same pivot and angle, so they move
    ''' together; extents are refreshed once afterwards.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        '------------------------------------
        'Dreht die Koordinatenpunkte um den
        'Drivepunkt um den Winkel "Angle"
        '(im GRAD-Maß)
        '------------------------------------
        Geo.DrivePoint_DEG(mStartPoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mEndPoint, DrivePoint, Angle)
        SetMinMax()
    End Sub
#End Region

#Region "Mirror"
    ''' <summary>
    ''' Both ends go to Geo.Mirror with the same base point and angle, then extents and bounds are
    ''' refreshed.
    ''' </summary>
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mStartPoint, BasisPoint, Angle)
        Geo.Mirror(mEndPoint, BasisPoint, Angle)
        SetMinMax()
    End Sub
#End Region

#Region "Reset"
    ''' <summary>
    ''' Recomputes extents and bounds from the current points when the line is Visible; a hidden
    ''' line is left as it is.
    ''' </summary>
    Public Overrides Sub Reset()
        If Visible Then SetMinMax()
    End Sub
#End Region

#Region "SetBounds"
    ''' <summary>
    ''' Axis-aligned box of the two ends in model units, Z ignored; ends (5,1) and (2,4) give X = 2,
    ''' Y = 1, Width = 3, Height = 3, so Width and Height are never negative.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        mBounds.X = System.Math.Min(mStartPoint.X, mEndPoint.X)
        mBounds.Y = System.Math.Min(mStartPoint.Y, mEndPoint.Y)
        mBounds.Width = System.Math.Max(mStartPoint.X, mEndPoint.X) - mBounds.X
        mBounds.Height = System.Math.Max(mStartPoint.Y, mEndPoint.Y) - mBounds.Y
    End Sub
#End Region

#Region "SetMinMax"
    ''' <summary>
    ''' Runs only while Visible: a hidden line neither widens the viewport's extents nor updates
    ''' mBounds, so its bounds can be out of date until Reset is called after it becomes visible.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        If Visible Then
            'Rahmen aufziehen
            Viewport.MinMaxXY(mStartPoint)
            Viewport.MinMaxXY(mEndPoint)
            SetBounds()
        End If
    End Sub
#End Region

#Region "IsMouseOver"
    ''' <summary>
    ''' Treats start, end and cursor as a triangle in screen coordinates: x is the cursor's
    ''' projection onto the segment measured from the start, and h is its perpendicular distance.
    ''' Start (0,0), end (10,0) and cursor (4,2) give len = 10, lenA² = 20, lenB² = 40, x = (20 - 40
    ''' + 100) / 20 = 4 and h = √(20 - 16) = 2, which is below 3, so the result is True.
    ''' </summary>
    Public Overrides Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim len As Double = Geo.Distance(mStartPoint.XDraw, mStartPoint.YDraw, _
                                       mEndPoint.XDraw, mEndPoint.YDraw)
        Dim lenA As Double = Geo.Distance(mStartPoint.XDraw, mStartPoint.YDraw, _
                                        e.X, e.Y)
        Dim lenB As Double = Geo.Distance(mEndPoint.XDraw, mEndPoint.YDraw, _
                                        e.X, e.Y)
        ' A segment whose ends fall on the same screen point is never hit, and returning here
        ' keeps the division by 2 * len below from dividing by zero.
        If len = 0 Then Return False
        Dim x As Double = (lenA ^ 2 - lenB ^ 2 + len ^ 2) / (2 * len)
        ' A projection before the start or past the end means the cursor lies beside the extended
        ' line, not the segment, so it is not a hit even when close.
        If x < 0 Or x > len Then Return False
        Dim h As Double = System.Math.Sqrt(lenA ^ 2 - x ^ 2)
        If h < maxAbstLine Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Scaling"
    ''' <summary>
    ''' Scales about the model origin, not about the line's own middle: (1,1)-(3,1) with factors 2,
    ''' 2, 1 becomes (2,2)-(6,2).
    ''' </summary>
    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'skaliert Linie mit den Faktoren "X", "Y" und "Z"
        mStartPoint.X *= x
        mStartPoint.Y *= y
        mStartPoint.Z *= z
        mEndPoint.X *= x
        mEndPoint.Y *= y
        mEndPoint.Z *= z
        SetMinMax()
    End Sub

#End Region

#Region "MoveTo"
    ''' <summary>
    ''' Works out the offset that brings the start point onto (x, y, z) and hands it to Move, so the
    ''' end point keeps its position relative to the start.
    ''' </summary>
    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'verschiebt Linie so, daß der Startpunkt auf den
        'Punkt "X", "Y" zu liegen kommt.

        Move(x - mStartPoint.X, y - mStartPoint.Y, z - mStartPoint.Z)
    End Sub
#End Region

    ''' <summary>
    ''' Both ends go through Geo.DrivePointXYZ_DEG with the same pivot and three angles, then
    ''' extents and bounds are refreshed.
    ''' </summary>
    Public Overrides Sub DriveXYZ(DrivePoint As vp_Point, angleX As Double, angleY As Double, angleZ As Double)
        Geo.DrivePointXYZ_DEG(mStartPoint, DrivePoint, angleX, angleY, angleZ)
        Geo.DrivePointXYZ_DEG(mEndPoint, DrivePoint, angleX, angleY, angleZ)
        SetMinMax()
    End Sub
End Class

''' <summary>
''' A rectangle kept as a four-point polygon built from one corner plus extents, so the polygon's
''' drawing, filling, hit testing and transforms apply to it unchanged.
''' </summary>
<Serializable()> Public Class vp_RectangleP
    Inherits vp_Polygon

#Region "Konstruktor"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Viewport = _Viewport
    End Sub
#End Region

    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal EX As Double, ByVal EY As Double)
        Call SetValue(AX, AY, 0, EX, EY, 0)
    End Sub

    ''' <summary>
    ''' Turns two opposite corners into a corner plus extents; corners (1,1) and (4,3) give cx = 3
    ''' and cy = 2.
    ''' </summary>
    Public Overloads Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal AZ As Double, ByVal EX As Double, ByVal EY As Double, ByVal EZ As Double)
        SetValueC(AX, AY, AZ, EX - AX, EY - AY, EZ - AZ)
    End Sub


    Public Overloads Sub SetValueC(ByVal AX As Double, ByVal AY As Double, ByVal cx As Double, ByVal cy As Double)
        Call SetValueC(AX, AY, 0, cx, cy, 0)
    End Sub


    ''' <summary>
    ''' The four points are created only when the list is empty; later calls rewrite points 0 to 3.
    ''' Each delta is taken from the point set just before it, so corner (1,1) with cx = 3 and cy =
    ''' 2 yields (1,1), (4,1), (4,3), (1,3).
    ''' </summary>
    Public Overloads Sub SetValueC(ByVal AX As Double, ByVal AY As Double, ByVal AZ As Double, ByVal cx As Double, ByVal cy As Double, ByVal cz As Double)
        '------------------------------
        'Anfangswerte werden gesetzt.
        'X1/Y1 = Anfangspunkt
        'X2/Y2 = Weiterer Punkt
        'X3/Y3 = Weiterer Punkt
        'X4/Y4 = Weiterer Punkt
        '------------------------------
        If Count = 0 Then CreatePoints(4)

        ' This has to come first: SetPoint sets LastPoint to point 0, and SetPointDelta does
        ' nothing while LastPoint is Nothing, so the three delta steps below depend on it.
        SetPoint(0, AX, AY, AZ)
        SetPointDelta(1, cx, 0) 'X2/Y2
        ' Only this step carries cz, so the third point and, through the chain, the fourth point
        ' sit cz away from the first two in Z.
        SetPointDelta(2, 0, cy, cz)  'X3/Y3
        SetPointDelta(3, -cx, 0)  'X4/Y4
    End Sub
End Class

''' <summary>
''' Adds nothing to vp_RectangleP; it is built and edited through the same SetValue and SetValueC
''' calls.
''' </summary>
<Serializable()> Public Class vp_Rectangle
    Inherits vp_RectangleP

#Region "Konstruktor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

End Class


''' <summary>
''' Polygonpunkte werden in einer Liste verwaltet.
''' Innerhalb der Liste wird nach Funktion "Point" die Punkte einzeln adressiert.
''' Mit "Count" kann die Anzahl der zur Zeit gefüllten Punkte abgerufen werden.
''' Mit "NewPoint" und "NewPointDelta" können neue Punkte der Liste hinzugefügt werden.
''' Mit "SetPoint" bzw. "SetPointDelta" kann die Koordinaten eines bestimmten Eintrages bestimmt werden.
'''
''' <example>
''' Dim P as New vp_Polygon
''' P.NewPoint(x1, y1)
''' P.NewPointDelta(dx, dy)
'''
''' P.SetPoint(2, x3, y3)
''' P.SetPointDelta(3, dx3, dy3)
''' </example>
'''
''' </summary>
<Serializable> Public Class vp_Polygon
    Inherits vp_AreaBasis

#Region "Member"
    ''' <summary>
    ''' Ordered vertex list; the order is the drawing order, and Draw and IsMouseOver close the
    ''' outline from the last point back to the first.
    ''' </summary>
    Protected mPoint As New List(Of vp_Point)

    ''' <summary>
    ''' Cursor for the relative-adding methods. It refers to a point object in the list (or the
    ''' object passed to NewPoint), not a copy, so the next relative step starts from that point's
    ''' current coordinates.
    ''' </summary>
    Private _LastPoint As vp_Point = Nothing

    ''' <summary>
    ''' Marked NonSerialized, so the brush is not part of a serialized polygon; after
    ''' deserialization it is Nothing and Draw falls back to the fill colour.
    ''' </summary>
    <NonSerialized> Private _brush As Brush = Nothing

#End Region

#Region "Properties"
    ''' <summary>
    ''' When set, Draw fills with this brush instead of the fill colour. Draw does not dispose it,
    ''' so the caller keeps ownership.
    ''' </summary>
    Public Property Brush As Brush
        Get
            Return _brush
        End Get
        Set(value As Brush)
            _brush = value
        End Set
    End Property
    ''' <summary>
    ''' Index is zero-based into mPoint; an index outside 0 to Count - 1 raises the List's
    ''' out-of-range exception.
    ''' </summary>
    Default ReadOnly Property Point(ByVal Index As Integer) As vp_Point
        Get
            Point = mPoint(Index)
        End Get
    End Property

    ReadOnly Property LastPoint() As vp_Point
        Get
            Return _LastPoint
        End Get
    End Property

    ReadOnly Property Count() As Integer
        Get
            Count = mPoint.Count
        End Get
    End Property

#End Region

#Region "Sub/Function"
#Region "Konstruktoren"
    ''' <summary>
    ''' <P><b>Polygon Construktor</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Sub New()
        mPoint.Clear()
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()

        Viewport = _Viewport
    End Sub

#End Region

#Region "Erzeuge n Polygon-Punkte"
    ''' <summary>
    ''' <P><b>Erzeugt "n" neue Polygonpunkte</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' <p>Polygonpunkte werden immer über die interne Liste "mPoint" verwaltet.</p>
    ''' <p>Die Mit "Point" angesprochene Koordinatendaten werden in Relaltion zur "Liste" gesetzt.</p>
    ''' </summary>
    ''' <remarks>
    ''' <P>Hier wird zunächst der Speicher für die Liste erzeugt. Für die Inhalte selbst, 
    ''' werden nun noch vp_Point Klassen erzeugt.</P>
    ''' </remarks>
    Public Sub CreatePoints(ByVal n As Integer)
        ' Appends n points at the origin without clearing what is already there, so two calls with
        ' 4 leave 8 points; n below 1 adds none. LastPoint and extents are not touched, which is
        ' why callers follow with SetPoint.
        For i = 1 To n
            mPoint.Add(New vp_Point(0, 0, 0))
        Next
    End Sub
#End Region

#Region "Setzt absolute Koordinaten für Punkt"
    ''' <summary>
    ''' <P><b>Setzt absolute Koordinaten für Punkt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub SetPoint(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double)
        SetPoint(Index, X, Y, 0)
    End Sub
    ''' <summary>
    ''' <P><b>Setzt absolute Koordinaten für Punkt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub SetPoint(ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' The point at Index must already exist (from CreatePoints or NewPoint). After writing,
        ' LastPoint moves to this point so a following SetPointDelta is measured from it.
        Point(Index).X = X
        Point(Index).Y = Y
        Point(Index).Z = Z

        SetMinMax()
        _LastPoint = Point(Index)
    End Sub
#End Region

#Region "Setzt relative Koordinaten für Punkt"
    ''' <summary>
    ''' <P><b>Setzt relative Koordinaten für Punkt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub SetPointDelta(ByVal Index As Integer, ByVal dx As Double, ByVal dy As Double)
        SetPointDelta(Index, dx, dy, 0)
    End Sub
    ''' <summary>
    ''' <P><b>Setzt relative Koordinaten für Punkt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub SetPointDelta(ByVal Index As Integer, ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        ' Relative to LastPoint, and silently ignored while LastPoint is Nothing. With LastPoint
        ' at (2,2), SetPointDelta(1, 3, 0) puts point 1 at (5,2) and makes it the new LastPoint.
        If _LastPoint IsNot Nothing Then
            Point(Index).X = _LastPoint.X + dx
            Point(Index).Y = _LastPoint.Y + dy
            Point(Index).Z = _LastPoint.Z + dz
            SetMinMax()
            _LastPoint = Point(Index)
        End If
    End Sub
#End Region

#Region "Neuer relativer Punkt wird hinzugefügt"
    ''' <summary>
    ''' <P><b>Neuer relativer Punkt wird hinzugefügt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub NewPointDelta(ByVal dx As Double, ByVal dy As Double)
        NewPointDelta(dx, dy, 0)
    End Sub
    ''' <summary>
    ''' <P><b>Neuer relativer Punkt wird hinzugefügt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub NewPointDelta(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        ' Appends a point offset from LastPoint; with no LastPoint the delta is taken from the
        ' origin, so NewPointDelta(1,2) then NewPointDelta(3,0) gives (1,2) and (4,2).
        If _LastPoint IsNot Nothing Then
            _LastPoint = New vp_Point(_LastPoint.X + dx, _LastPoint.Y + dy, _LastPoint.Z + dz)
        Else
            _LastPoint = New vp_Point(dx, dy, dz)
        End If
        mPoint.Add(_LastPoint)
        SetMinMax()
    End Sub
#End Region

#Region "Neuer relativer Punkt wird hinzugefügt, jedoch in Abhängigkeit einer TransformationsMatrix"

    Public Overloads Sub NewPointDelta(ByVal dx As Double, ByVal dy As Double, ByVal TMatrix As Matrix)
        NewPointDelta(dx, dy, 0, TMatrix)
    End Sub

    ''' <summary>
    ''' Applies the delta in the space of TMatrix: LastPoint is mapped forward, the X/Y delta is
    ''' added there, and the sum is mapped back with the inverse, while dz is added to Z directly.
    ''' With a matrix from Rotate(90), LastPoint (0,0) and delta (1,0), the forward point becomes
    ''' (1,0) and maps back to (0,-1). Without LastPoint the origin is the start.
    ''' </summary>
    Public Overloads Sub NewPointDelta(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double, ByVal TMatrix As Matrix)
        'wichtig: TMatrix.Order = MatrixOrder.Append
        If _LastPoint Is Nothing Then
            _LastPoint = New vp_Point(0, 0, 0)
        End If
        ' Cloned because Invert changes a matrix in place; inverting TMatrix itself would alter
        ' the caller's matrix and the forward mapping below.
        Dim _tmpMatrix = TMatrix.Clone
        _tmpMatrix.Invert()

        ' The round trip goes through Single, so the new X and Y carry only Single precision.
        Dim P() As PointF = {New PointF(Convert.ToSingle(_LastPoint.X), Convert.ToSingle(_LastPoint.Y))}
        TMatrix.TransformPoints(P)
        P(0).X += CSng(dx) : P(0).Y += CSng(dy)
        _tmpMatrix.TransformPoints(P)
        _LastPoint = New vp_Point(P(0).X, P(0).Y, _LastPoint.Z + dz)

        mPoint.Add(_LastPoint)
        SetMinMax()
    End Sub

#End Region

#Region "Neuer absoluter Punkt wird hinzugefügt"
    ''' <summary>
    ''' <P><b>Neuer absoluter Punkt wird hinzugefügt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub NewPoint(ByVal P As vp_Point)
        ' Stores the passed object itself, not a copy: later changes the caller makes to P move
        ' this vertex, and transforms of the polygon change the caller's object.
        mPoint.Add(P)
        _LastPoint = P
        SetMinMax()
    End Sub
    ''' <summary>
    ''' <P><b>Neuer absoluter Punkt wird hinzugefügt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub NewPoint(ByVal X As Double, ByVal Y As Double)
        NewPoint(X, Y, 0)
    End Sub
    ''' <summary>
    ''' <P><b>Neuer absoluter Punkt wird hinzugefügt</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' </summary>
    Public Overloads Sub NewPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        _LastPoint = New vp_Point(X, Y, Z)
        mPoint.Add(_LastPoint)
        SetMinMax()
    End Sub

#End Region

#Region "CreateCurve (x,y,z,Winkel,Anzahl)"
    Public Overloads Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal Alfa As Double, ByVal nRad As Integer)
        CreateCurve(x, y, 0, Alfa, nRad)
    End Sub

    ''' <summary>
    ''' Appends nRad points along an arc: the start is LastPoint, the centre is LastPoint offset by
    ''' (x, y, z), and point i is the start turned about the centre by Alfa / nRad * i. LastPoint
    ''' (0,0), offset (1,0), Alfa 180 and nRad 2 give a point one unit from (1,0) at 90 and then
    ''' (2,0). LastPoint must be set; nRad below 1 adds no points.
    ''' </summary>
    Public Overloads Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal Alfa As Double, ByVal nRad As Integer)
        'erzeugt Radiusteil
        Dim mP1 As vp_Point = LastPoint.Clone
        Dim mP2 As vp_Point = LastPoint.Clone
        Dim tmpP As vp_Point
        Dim dAlfa As Double = Alfa / nRad

        mP1.X += x
        mP1.Y += y
        mP1.Z += z
        For i As Integer = 1 To nRad
            ' Each step turns a fresh clone of the unchanged start by the total angle so far, so
            ' every point depends only on the start and its own angle, and each appended point is
            ' a separate object.
            tmpP = mP2.Clone
            Geo.DrivePoint_DEG(tmpP, mP1, dAlfa * i)
            NewPoint(tmpP)
        Next
    End Sub
#End Region

#Region "CreateCurve (x,y,TMatrix)"
    Public Overloads Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal Alfa As Double, ByVal nRad As Integer, ByVal TMatrix As Matrix)
        CreateCurve(x, y, 0, Alfa, nRad, TMatrix)
    End Sub

    ''' <summary>
    ''' Same arc as the plain overload, computed in the space of TMatrix: start and centre are
    ''' mapped forward, the offset is added to the centre there, each turned point is mapped back
    ''' with the inverse, and centre and start both take z as their Z rather than adding it.
    ''' </summary>
    Public Overloads Sub CreateCurve(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal Alfa As Double, ByVal nRad As Integer, ByVal TMatrix As Matrix)
        'erzeugt Radiusteil
        Dim mP1 As vp_Point = LastPoint.Clone
        Dim mP2 As vp_Point = LastPoint.Clone
        Dim tmpP As vp_Point
        Dim dAlfa As Double = Alfa / nRad

        Dim _tmpMatrix = TMatrix.Clone
        _tmpMatrix.Invert()

        Dim P() As PointF = {New PointF(Convert.ToSingle(mP1.X), Convert.ToSingle(mP1.Y)), New PointF(Convert.ToSingle(mP2.X), Convert.ToSingle(mP2.Y))}
        TMatrix.TransformPoints(P)
        ' The offset is added after the forward mapping, so (x, y) is measured in transformed
        ' space, not model space.
        mP1.X = P(0).X + x : mP1.Y = P(0).Y + y : mP1.Z = z
        mP2.X = P(1).X : mP2.Y = P(1).Y : mP2.Z = z

        For i As Integer = 1 To nRad
            tmpP = mP2.Clone
            Geo.DrivePoint_DEG(tmpP, mP1, dAlfa * i)
            ' P(0) is reused as scratch for the back-mapping; the centre it held is no longer
            ' needed once mP1 has been filled.
            P(0).X = Convert.ToSingle(tmpP.X) : P(0).Y = Convert.ToSingle(tmpP.Y)
            _tmpMatrix.TransformPoints(P)
            tmpP.X = P(0).X : tmpP.Y = P(0).Y
            NewPoint(tmpP)
        Next

    End Sub
#End Region

#Region "Erzeuge Bezier-Kurve"
    ''' <summary>
    ''' Approximates a cubic Bezier from LastPoint (or the origin when there is none) through
    ''' controls cp1 and cp2 to endPoint with n straight pieces: n - 1 interior points at t = i / n,
    ''' then endPoint itself as the last vertex. Start (0,0), cp1 (0,1), cp2 (1,1), end (1,0) and n
    ''' = 2 give t = 0.5, x = 0.375 + 0.125 = 0.5 and y = 0.375 + 0.375 = 0.75, so (0.5, 0.75) then
    ''' (1,0). Any Nothing argument or n = 0 leaves the polygon unchanged.
    ''' </summary>
    Public Sub CreateBezierSegment(ByVal cp1 As vp_Point, ByVal cp2 As vp_Point, ByVal endPoint As vp_Point, n As Integer)
        'Funktion erzeugt automatisch einen, als Linienfolge dargestellten, Bezier-Kurve mit "n" Segmenten
        'ausgehend vom aktuellen LastPoint hin zum obig angegebenen "endPoint"

        If cp1 Is Nothing Or cp2 Is Nothing Or endPoint Is Nothing Or n = 0 Then Exit Sub

        'sichern, falls vor Flip-Aufruf neuer LastPoint gesetzt wurde (Mittelpunkt z:b:)
        Dim tmpPoint As vp_Point
        ' The start is captured before the loop because each NewPoint below replaces _LastPoint;
        ' reading _LastPoint inside the formula would move the start on every step.
        If _LastPoint IsNot Nothing Then
            tmpPoint = _LastPoint
        Else
            tmpPoint = New vp_Point()
        End If

        'delta bestimmen
        Dim dt As Double = 1 / n

        ' The start itself is not added again, and NewPoint(x, y) gives each interior point Z = 0
        ' whatever the Z of start and end.
        For i = 1 To n - 1
            Dim t As Double = i * dt
            'x(t) = (1-t)^3 *x1 + 3t*(1-t)^2*v1 + 3t^2*(1-t)*v2 + t^3x2
            'y(t) = (1-t)^3 *y1 + 3t*(1-t)^2*v1 + 3t^2*(1-t)*v2 + t^3y2
            Dim x As Double = (1 - t) ^ 3 * tmpPoint.X + 3 * t * (1 - t) ^ 2 * cp1.X + 3 * t ^ 2 * (1 - t) * cp2.X + t ^ 3 * endPoint.X
            Dim y As Double = (1 - t) ^ 3 * tmpPoint.Y + 3 * t * (1 - t) ^ 2 * cp1.Y + 3 * t ^ 2 * (1 - t) * cp2.Y + t ^ 3 * endPoint.Y

            NewPoint(x, y)
        Next

        'letzen Punkt setzen
        NewPoint(endPoint)
    End Sub
#End Region

#Region "Draw"
    ''' <summary>
    ''' Needs at least three points; with fewer nothing is drawn. Every point is mapped to screen
    ''' first, then the area is filled and the outline drawn on top, with DrawPolygon joining the
    ''' last point back to the first.
    ''' </summary>
    Public Overrides Sub Draw(ByRef objG As Graphics)
        'XCount must be > 1
        Dim tmpPen As New Pen(Color.FromArgb(Transparent, LineColor), CurrentLineWith)

        Dim mPoints(mPoint.Count - 1) As PointF
        If mPoints.GetUpperBound(0) >= 2 Then
            tmpPen.DashStyle = LineStyle
            If LineDashPattern.Length > 0 Then tmpPen.DashPattern = LineDashPattern
            For i As Integer = 0 To mPoints.GetUpperBound(0)
                Viewport.TransformPoint(Point(i))
                mPoints(i) = New PointF(Point(i).XDraw, Point(i).YDraw)
            Next

            If _brush IsNot Nothing Then
                objG.FillPolygon(_brush, mPoints)
            Else
                Dim Fill As Color = GetFillColor
                ' Without an explicit Brush the fill alpha is Transparent scaled by the fill
                ' colour's own alpha: Transparent 128 with alpha 255 gives 128, with alpha 100
                ' about 50. A fill colour equal to Color.Transparent is not painted.
                Using tmpBrush = New SolidBrush(Color.FromArgb(Transparent / 255 * Fill.A, Fill))
                    If Fill <> Color.Transparent Then objG.FillPolygon(tmpBrush, mPoints)
                    tmpBrush.Dispose()
                End Using
            End If

            objG.DrawPolygon(tmpPen, mPoints)
        End If
        tmpPen.Dispose()
    End Sub
#End Region

#Region "Move"
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        'verschiebt alle Punkte um "dx", "dy" und "dz"
        For i = 0 To mPoint.Count - 1
            Point(i).X += dx
            Point(i).Y += dy
            Point(i).Z += dz
        Next
        SetMinMax()
    End Sub
#End Region

#Region "DXF"
    ''' <summary>
    ''' Exports one closed DXF polyline (the True flag) with a vertex per point in list order;
    ''' vp_PolyLine exports the same vertices as open.
    ''' </summary>
    Public Overrides Sub DXF()
        Dim i As Integer
        DXFFormat.Obj.DXF_Polyline_Start(Me.DXFLayer, Me.DXFColor, True)
        With Viewport
            For i = 0 To mPoint.Count - 1
                DXFFormat.Obj.DXF_Polyline_InsertPunkt(Me.DXFLayer, Me.DXFColor, .LConv(Point(i).X), .LConv(Point(i).Y), .LConv(Point(i).Z))
            Next
        End With
        DXFFormat.Obj.DXF_Polyline_Ende(Me.DXFLayer)
    End Sub
#End Region

#Region "FreeObject"
    ''' <summary>
    ''' Drops all points before letting the base class release the rest.
    ''' </summary>
    Public Overrides Sub FreeObject()
        mPoint.Clear()
        MyBase.FreeObject()
    End Sub
#End Region

#Region "Drive"
    ''' <summary>
    ''' Every vertex goes through Geo.DrivePoint_DEG with the same pivot and angle, then extents are
    ''' refreshed once for the whole set.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        '------------------------------------
        'Dreht die Koordinatenpunkte um den
        'Drivepunkt um den Winkel "Angle"
        '(im GRAD-Maß)
        '------------------------------------
        For i = 0 To mPoint.Count - 1
            Geo.DrivePoint_DEG(Point(i), DrivePoint, Angle)
        Next
        SetMinMax()
    End Sub
#End Region

    Public Overrides Sub DriveXYZ(ByVal DrivePoint As vp_Point, ByVal angleX As Double, ByVal angleY As Double, ByVal angleZ As Double)
        For i = 0 To mPoint.Count - 1
            Geo.DrivePointXYZ_DEG(Point(i), DrivePoint, angleX, angleY, angleZ)
        Next
        SetMinMax()
    End Sub
#Region "Mirror"
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        For i = 0 To mPoint.Count - 1
            Geo.Mirror(Point(i), BasisPoint, Angle)
        Next
        SetMinMax()
    End Sub
#End Region

#Region "Reset"
    Public Overrides Sub Reset()
        If Visible Then SetMinMax()
    End Sub
#End Region

#Region "SetBounds"
    ''' <summary>
    ''' Box over all vertices in X and Y; an empty list leaves the previous bounds in place. Values
    ''' pass through PointF, so bounds have Single precision; vertices (0,0), (4,1), (2,5) give X =
    ''' 0, Y = 0, Width = 4, Height = 5.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        If mPoint.Count = 0 Then Exit Sub

        ' The MaxValue/MinValue starts are overwritten by the first vertex right below, which is
        ' why the loop begins at index 1.
        Dim xMin As New PointF(Single.MaxValue, Single.MaxValue)
        Dim xMax As New PointF(Single.MinValue, Single.MinValue)

        xMin.X = Point(0).X
        xMin.Y = Point(0).Y
        xMax.X = Point(0).X
        xMax.Y = Point(0).Y

        For i = 1 To mPoint.Count - 1
            With xMin
                xMin.X = System.Math.Min(.X, Point(i).X)
                xMax.X = System.Math.Max(xMax.X, Point(i).X)
                xMin.Y = System.Math.Min(.Y, Point(i).Y)
                xMax.Y = System.Math.Max(xMax.Y, Point(i).Y)
            End With
        Next
        mBounds.X = xMin.X : mBounds.Y = xMin.Y
        mBounds.Width = xMax.X - xMin.X : mBounds.Height = xMax.Y - xMin.Y
    End Sub
#End Region

#Region "SetMinMax"
    ''' <summary>
    ''' Only while Visible: every vertex is passed to Viewport.MinMaxXY, then bounds are recomputed.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        If Visible Then
            'Rahmen aufziehen
            For i = 0 To mPoint.Count - 1
                Viewport.MinMaxXY(Point(i))
            Next
            SetBounds()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' <P><b>Clear</b></P>
    ''' <P>----------------------------------------------------------</P>
    ''' <p>löscht die Daten der internen Liste!</p>
    ''' </summary>
    Public Overrides Sub Clear()
        ' Empties the point list but leaves LastPoint, so a following NewPointDelta continues from
        ' the old cursor rather than the origin.
        mPoint.Clear()
    End Sub

#Region "IsMouseOver"
    ''' <summary>
    ''' Ray test in screen coordinates from the last Draw: a horizontal ray from the cursor to just
    ''' right of the rightmost vertex is checked against every edge, including the closing one, and
    ''' an odd crossing count means inside. Square (0,0), (10,0), (10,10), (0,10) with the cursor at
    ''' (5,5): the ray to x = 20 crosses only the right edge, 1 is odd, so True. The final parity
    ''' check yields True for 1 or 3 and False for 0 or 2.
    ''' </summary>
    Public Overrides Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        If mPoint.Count = 0 Then Return False
        'suche xMax
        Dim xmax As Double = mPoint(0).XDraw
        For i = 1 To mPoint.Count - 1
            If mPoint(i).XDraw > xmax Then
                xmax = mPoint(i).XDraw
            End If
        Next
        ' Pushing the ray end 10 units past the rightmost vertex keeps it beyond every edge.
        xmax += 10
        Dim anzCut As Integer = 0
        For i = 0 To mPoint.Count - 2
            If Geo.CutLines(e.X, e.Y, xmax, e.Y, mPoint(i).XDraw, mPoint(i).YDraw, mPoint(i + 1).XDraw, mPoint(i + 1).YDraw, True, True) IsNot Nothing Then anzCut += 1
        Next
        If Geo.CutLines(e.X, e.Y, xmax, e.Y, _
                            mPoint(0).XDraw, mPoint(0).YDraw, _
                            mPoint(mPoint.Count - 1).XDraw, mPoint(mPoint.Count - 1).YDraw, True, True) IsNot Nothing Then anzCut += 1
        ' A vertex lying on the ray may be reported by both edges that meet there, so one crossing
        ' is taken off for each such vertex.
        For i = 0 To mPoint.Count - 1
            If Geo.IsPointOfLine(e.X, e.Y, xmax, e.Y, mPoint(i).XDraw, mPoint(i).YDraw) Then anzCut -= 1
        Next
        'ungerade Anzahl an Schnitten ist innerhalb!
        Return System.Math.Abs(Int(anzCut / 2) - anzCut / 2) > 0.000001
    End Function
#End Region

#Region "Scaling"
    ''' <summary>
    ''' Scales every vertex about the model origin, not about the polygon's centre, then refreshes
    ''' extents once.
    ''' </summary>
    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'skaliert Polygon mit den Faktoren "X", "Y" und "Z"
        For i = 0 To mPoint.Count - 1
            Point(i).X *= x
            Point(i).Y *= y
            Point(i).Z *= z
        Next
        SetMinMax()
    End Sub

#End Region

#Region "MoveTo"
    ''' <summary>
    ''' The offset from the first vertex to (x, y, z) is applied to all vertices; the polygon needs
    ''' at least one point, otherwise mPoint(0) raises.
    ''' </summary>
    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'verschiebt Polygon so, daß der erste Punkt des Polygons auf den
        'Punkt "X", "Y" zu liegen kommt.

        Move(x - mPoint(0).X, y - mPoint(0).Y, z - mPoint(0).Z)
    End Sub
#End Region
#End Region

End Class

''' <summary>
''' Open polyline: the same point list as vp_Polygon, but drawn and exported without the closing
''' edge and without any fill.
''' </summary>
<Serializable()> Public Class vp_PolyLine
    Inherits vp_Polygon

#Region "Konstruktoren"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Füllfläche"
    ''' <summary>
    ''' Inside this class FillColor resolves to this empty property, whose getter returns
    ''' Color.Empty; code outside cannot see a Private member and still reaches the inherited
    ''' FillColor.
    ''' </summary>
    Private Shadows Property FillColor() As Color
        Get

        End Get
        Set(ByVal Value As Color)

        End Set
    End Property
#End Region

#Region "Draw"
    ''' <summary>
    ''' Needs at least two points. Every point is mapped to screen, then two points are joined with
    ''' DrawLine and three or more with DrawLines, which leaves the last and first points
    ''' unconnected.
    ''' </summary>
    Public Overrides Sub Draw(ByRef objG As Graphics)
        'XCount must be > 1
        Dim tmpPen As New Pen(Color.FromArgb(Transparent, LineColor), CurrentLineWith)
        Dim tmpBrush As New SolidBrush(Color.FromArgb(Transparent, GetFillColor))

        Dim mPoints(mPoint.Count - 1) As PointF
        If mPoints.GetUpperBound(0) >= 1 Then
            tmpPen.DashStyle = LineStyle
            If LineDashPattern.Length > 0 Then tmpPen.DashPattern = LineDashPattern
            For i As Integer = 0 To mPoints.GetUpperBound(0)
                Viewport.TransformPoint(Point(i))
                mPoints(i) = New PointF(Point(i).XDraw, Point(i).YDraw)
            Next

            If mPoints.GetUpperBound(0) > 1 Then
                objG.DrawLines(tmpPen, mPoints)
            Else
                objG.DrawLine(tmpPen, mPoints(0), mPoints(1))
            End If
        End If
        tmpPen.Dispose()
        tmpBrush.Dispose()
    End Sub
#End Region

#Region "DXF"
    ''' <summary>
    ''' Exports one open DXF polyline (the False flag) with a vertex per point in list order.
    ''' </summary>
    Public Overrides Sub DXF()
        Dim i As Integer
        DXFFormat.Obj.DXF_Polyline_Start(Me.DXFLayer, Me.DXFColor, False)
        With Viewport
            For i = 0 To mPoint.Count - 1
                DXFFormat.Obj.DXF_Polyline_InsertPunkt(Me.DXFLayer, Me.DXFColor, .LConv(Point(i).X), .LConv(Point(i).Y), .LConv(Point(i).Z))
            Next
        End With
        DXFFormat.Obj.DXF_Polyline_Ende(Me.DXFLayer)
    End Sub
#End Region

End Class

''' <summary>
''' A circle kept as centre and radius in model units; mRadiusPoint is a work point for turning the
''' radius into extents, screen size and DXF output.
''' </summary>
<Serializable()> Public NotInheritable Class vp_Circle
    Inherits vp_AreaBasis

#Region "Member"
    ''' <summary>
    ''' MPoint returns this object itself, so changes made through the property skip SetMinMax.
    ''' </summary>
    Private mMPoint As New vp_Point(0, 0)
    ReadOnly Property MPoint() As vp_Point
        Get
            Return mMPoint
        End Get
    End Property

    ''' <summary>
    ''' Scratch point: Draw, DXF, SetMinMax and Scaling each set its coordinates before use, so its
    ''' value between calls carries no meaning.
    ''' </summary>
    Private mRadiusPoint As New vp_Point(1, 0)

    Private _Radius As Double
    ReadOnly Property Radius() As Double
        Get
            Return _Radius
        End Get
    End Property
#End Region

#Region "Konstruktoren"
    Public Sub New()
        'nothing
    End Sub

    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyClass.New()

        Viewport = _Viewport
    End Sub
#End Region

#Region "SetValue"
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal r As Double)
        SetValue(X, Y, 0, r)
    End Sub

    ''' <summary>
    ''' Stores centre and radius as given and refreshes extents and bounds.
    ''' </summary>
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal r As Double)
        mMPoint.X = X
        mMPoint.Y = Y
        mMPoint.Z = Z
        _Radius = r

        SetMinMax()
    End Sub


#End Region

#Region "Draw"
    ''' <summary>
    ''' Screen size comes from mapping the centre and the point one radius above it and doubling
    ''' their distance; the ellipse is drawn in the square of that side centred on the screen
    ''' centre. A centre at screen (100,100) and top at (100,80) give length 40 and the rectangle
    ''' (80,80,40,40).
    ''' </summary>
    Public Overrides Sub Draw(ByRef objG As Graphics)
        Dim tmpPen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(Me.Transparent, LineColor), CurrentLineWith)
        Dim tmpBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(Me.Transparent, GetFillColor))


        tmpPen.DashStyle = LineStyle
        If LineDashPattern.Length > 0 Then tmpPen.DashPattern = LineDashPattern
        mRadiusPoint.X = mMPoint.X
        mRadiusPoint.Y = mMPoint.Y + _Radius

        Viewport.TransformPoint(mMPoint)
        Viewport.TransformPoint(mRadiusPoint)

        Dim length As Single = System.Math.Sqrt((mMPoint.XDraw - mRadiusPoint.XDraw) ^ 2 + _
                                      (mMPoint.YDraw - mRadiusPoint.YDraw) ^ 2) * 2

        Dim objRect As New RectangleF(mMPoint.XDraw - length / 2, _
                                    mMPoint.YDraw - length / 2, _
                                    length, length)

        ' The fill is painted before the outline so the outline stays on top.
        If FillColor <> Color.Transparent Then
            objG.FillEllipse(tmpBrush, objRect)
        End If
        'Kreis zeichnen
        objG.DrawEllipse(tmpPen, objRect)
        tmpPen.Dispose()
        tmpBrush.Dispose()
    End Sub
#End Region

#Region "DXF"
    ''' <summary>
    ''' The radius is written as the Y distance between the top point and the centre, which equals
    ''' the absolute value of _Radius, passed through LConv along with the centre's three
    ''' coordinates.
    ''' </summary>
    Public Overrides Sub DXF()
        mRadiusPoint.X = mMPoint.X
        mRadiusPoint.Y = mMPoint.Y + _Radius
        mRadiusPoint.Z = mMPoint.Z

        With Viewport
            DXFFormat.Obj.DXF_Circle(Me.DXFLayer, Me.DXFColor, .LConv(mMPoint.X), .LConv(mMPoint.Y), .LConv(mMPoint.Z), .LConv(System.Math.Abs(mRadiusPoint.Y - mMPoint.Y)))
        End With
    End Sub
#End Region

#Region "Move"
    ''' <summary>
    ''' Only the centre moves; the radius is unaffected.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        'verschiebt Kreis um "dx", "dy" und "dz"
        mMPoint.X += dx
        mMPoint.Y += dy
        mMPoint.Z += dz
        SetMinMax()
    End Sub

#End Region

#Region "Drive"
    ''' <summary>
    ''' Only the centre goes through Geo.DrivePoint_DEG; the radius is not touched, so the circle
    ''' keeps its size and only its position changes.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        '------------------------------------
        'Dreht den Mittelpunkt um den
        'Drivepunkt um den Winkel "Angle"
        '(im GRAD-Maß)
        '------------------------------------
        Geo.DrivePoint_DEG(mMPoint, DrivePoint, Angle)
        SetMinMax()
    End Sub
#End Region

#Region "Mirror"
    ''' <summary>
    ''' Only the centre is mirrored; the radius is not touched.
    ''' </summary>
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mMPoint, BasisPoint, Angle)
        SetMinMax()
    End Sub
#End Region

#Region "Reset"
    Public Overrides Sub Reset()
        If Me.Visible Then SetMinMax()
    End Sub
#End Region

#Region "SetBounds"
    ''' <summary>
    ''' Square of side 2 * radius around the centre: centre (5,5) and radius 2 give (3,3) with width
    ''' and height 4.
    ''' </summary>
    Protected Overrides Sub SetBounds()
        mBounds.X = mMPoint.X - _Radius
        mBounds.Y = mMPoint.Y - _Radius
        mBounds.Height = 2 * _Radius
        mBounds.Width = mBounds.Height
    End Sub
#End Region

#Region "SetMinMax"
    ''' <summary>
    ''' Only while Visible, feeds the bottom, right, left and top points of the circle to
    ''' Viewport.MinMaxXY through the one scratch point; together they span its axis-aligned extent.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        If Visible Then
            'Rahmen aufziehen
            mRadiusPoint.X = mMPoint.X
            mRadiusPoint.Y = mMPoint.Y - _Radius
            mRadiusPoint.Z = mMPoint.Z
            Viewport.MinMaxXY(mRadiusPoint)
            mRadiusPoint.X = mMPoint.X + _Radius
            mRadiusPoint.Y = mMPoint.Y
            Viewport.MinMaxXY(mRadiusPoint)
            mRadiusPoint.X = mMPoint.X - _Radius
            mRadiusPoint.Y = mMPoint.Y
            Viewport.MinMaxXY(mRadiusPoint)
            mRadiusPoint.X = mMPoint.X
            mRadiusPoint.Y = mMPoint.Y + _Radius
            Viewport.MinMaxXY(mRadiusPoint)
            SetBounds()
        End If
    End Sub
#End Region

#Region "Scaling"
    ''' <summary>
    ''' Scales the centre about the model origin. The radius follows the Y factor alone: before
    ''' scaling the work point differs from the centre only in Y, so afterwards the distance is the
    ''' absolute value of radius * y, and the X and Z factors change only the centre.
    ''' </summary>
    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'skaliert Kreis mit den Faktoren "X", "Y" und "Z"
        mRadiusPoint.X = mMPoint.X
        mRadiusPoint.Y = mMPoint.Y + _Radius
        mRadiusPoint.Z = mMPoint.Z

        mMPoint.X *= x
        mMPoint.Y *= y
        mMPoint.Z *= z

        mRadiusPoint.X *= x
        mRadiusPoint.Y *= y
        mRadiusPoint.Z *= z

        ' The new radius is the distance between the scaled centre and the scaled mRadiusPoint,
        ' which is set to the top point before scaling. Centre (2,3), radius 1 and factors x =
        ' 2, y = 3 give centre (4,9), top point (4,12) and radius 3.
        _Radius = System.Math.Sqrt((mMPoint.X - mRadiusPoint.X) ^ 2 + (mMPoint.Y - mRadiusPoint.Y) ^ 2 + (mMPoint.Z - mRadiusPoint.Z) ^ 2)

        SetMinMax()
    End Sub

#End Region

#Region "MoveTo"
    ''' <summary>
    ''' Moves the centre onto (x, y, z) by passing the offset to Move; the radius stays the same.
    ''' </summary>
    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        'verschiebt Kreis so, daß der Mittelpunkt auf den
        'Punkt "X", "Y" zu liegen kommt.

        Move(x - mMPoint.X, y - mMPoint.Y, z - mMPoint.Z)
    End Sub
#End Region

End Class
#End Region
