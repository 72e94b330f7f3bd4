' Represents a circular arc in a viewport drawing by its centre, its radius, and three points on
' the circle at the start, middle and end of the arc. SetValue builds those points by turning a
' point at angle zero about the centre. After that, Move, Drive, Mirror and Scaling transform the
' points directly, and Draw and DXF work out the start and end angles again from the points with
' Atan2. Each of these methods ends in SetMinMax, which feeds the arc's points into the viewport
' extents and then updates the bounds. SetValue must come before drawing, because the default
' radius is zero.
Option Explicit On 

Imports System.Drawing
Imports SellaVia.Common

''' <summary>
''' Kreisbogen in der Ansicht
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public NotInheritable Class vp_Arc
    Inherits vp_LineBase


    ''' <summary>
    ''' Centre of the circle; SetValue and the transforms move it together with the three arc
    ''' points.
    ''' </summary>
    Private mMPoint As vp_Point

    ''' <summary>
    ''' Helper point directly above the centre at radius distance. Draw and Scaling rebuild it from
    ''' the centre before use, so Move, Drive and Mirror leave it alone.
    ''' </summary>
    Private mRadiusPoint As vp_Point
    ''' <summary>
    ''' Start, middle and end points lie on the circle. The middle one tells Geo.IsPointOnArc in
    ''' SetMinMax which of the two arcs between start and end is meant, and SetBounds spans these
    ''' three.
    ''' </summary>
    Private mStartAnglePoint As vp_Point
    Private mMidAnglePoint As vp_Point
    Private mEndAnglePoint As vp_Point
    ''' <summary>
    ''' Mittelpunkt des Kreisbogens
    ''' </summary>
    Public ReadOnly Property MPoint() As vp_Point
        Get
            Return mMPoint
        End Get
    End Property


    ''' <summary>
    ''' Startpunkt des Kreisbogens
    ''' </summary>
    Public ReadOnly Property StartPoint() As vp_Point
        Get
            Return mStartAnglePoint
        End Get
    End Property
    ''' <summary>
    ''' Endpunkt des Kreisbogens
    ''' </summary>
    Public ReadOnly Property EndPoint() As vp_Point
        Get
            Return mEndAnglePoint
        End Get
    End Property

    ''' <summary>
    ''' Mittelpunkt des Kreisbogens
    ''' </summary>
    Public ReadOnly Property MidPoint() As vp_Point
        Get
            Return mMidAnglePoint
        End Get
    End Property

    ''' <summary>
    ''' Set by SetValue; only the radius changes afterwards, in Scaling. The two angles are not read
    ''' again in this class, because Draw and DXF take their angles from the points.
    ''' </summary>
    Private _Radius As Double
    Private _StartAngle As Double
    Private _EndAngle As Double
    Public ReadOnly Property Radius() As Double
        Get
            Return _Radius
        End Get
    End Property

    ''' <summary>
    ''' The default arc has radius zero, so Draw skips it until SetValue is called.
    ''' </summary>
    Public Sub New()
        mMPoint = New vp_Point(0, 0)

        mRadiusPoint = New vp_Point(1, 0)
        mStartAnglePoint = New SellaVia.ViewGraphic.vp_Point(1, 0)
        mMidAnglePoint = New vp_Point(1, 1)
        mEndAnglePoint = New SellaVia.ViewGraphic.vp_Point(0, 1)
    End Sub
    Public Sub New(ByRef _Viewport As vp_Viewport)
        Me.New()
        Me.Viewport = _Viewport
    End Sub
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, _
        ByVal r As Double, ByVal StartAngle As Double, ByVal EndAngle As Double)
        Me.SetValue(X, Y, 0, r, StartAngle, EndAngle)
    End Sub
    ''' <summary>
    ''' Each arc point starts at angle zero, (X + r, Y, Z), and is turned about the centre by its
    ''' angle with Geo.DrivePoint_DEG.
    ''' </summary>
    Public Sub SetValue(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
        ByVal r As Double, ByVal StartAngle As Double, ByVal EndAngle As Double)

        mMPoint.X = X
        mMPoint.Y = Y
        mMPoint.Z = Z

        _Radius = r
        _StartAngle = StartAngle
        _EndAngle = EndAngle


        mStartAnglePoint = New vp_Point(X + r, Y, Z)
        Geo.DrivePoint_DEG(mStartAnglePoint, mMPoint, StartAngle)

        mMidAnglePoint = New vp_Point(X + r, Y, Z)
        ' When start exceeds end the arc crosses zero, so 360 is added before averaging: start 350
        ' and end 10 give (350 + 10 + 360) / 2 = 360, the zero direction, while start 30 and end
        ' 90 give 60.
        If StartAngle > EndAngle Then
            Geo.DrivePoint_DEG(mMidAnglePoint, mMPoint, ((StartAngle Mod 360) + (EndAngle Mod 360) + 360) / 2)
        Else
            Geo.DrivePoint_DEG(mMidAnglePoint, mMPoint, ((StartAngle) + (EndAngle)) / 2)
        End If

        mEndAnglePoint = New vp_Point(X + r, Y, Z)
        Geo.DrivePoint_DEG(mEndAnglePoint, mMPoint, EndAngle)

        SetMinMax()
    End Sub


    Public Overrides Sub Draw(ByRef objG As System.Drawing.Graphics)

        ' A zero or negative radius draws nothing.
        If _Radius > 0 Then

            Dim myPen As New Pen(System.Drawing.Color.FromArgb(Transparent, LineColor), CurrentLineWith)
            myPen.DashStyle = LineStyle
            If LineDashPattern.Length > 0 Then myPen.DashPattern = LineDashPattern

            mRadiusPoint.X = mMPoint.X
            mRadiusPoint.Y = mMPoint.Y + _Radius
            mRadiusPoint.Z = mMPoint.Z

            ' These locals hide the fields of the same name. The angles come from the current
            ' points, so they stay right after Drive or Mirror, and they are negated because
            ' DrawArc measures angles clockwise.
            Dim _StartAngle As Double = -CSng(System.Math.Atan2(mStartAnglePoint.Y - MPoint.Y, mStartAnglePoint.X - MPoint.X) * 180 / System.Math.PI)
            Dim _EndAngle As Double = -CSng(System.Math.Atan2(mEndAnglePoint.Y - MPoint.Y, mEndAnglePoint.X - MPoint.X) * 180 / System.Math.PI)

            ' Both angles are brought into (-360, 0], and start is raised by 360 when end is
            ' greater, so the sweep end - start is never positive. For a world arc from 90 to 0
            ' degrees: start -90, end 0, start becomes 270, sweep -270.
            If _StartAngle > 0 Then _StartAngle -= 360
            If _EndAngle > 0 Then _EndAngle -= 360
            If _EndAngle > _StartAngle Then _StartAngle += 360

            Viewport.TransformPoint(mMPoint)
            Viewport.TransformPoint(mRadiusPoint)

            Viewport.TransformPoint(mStartAnglePoint)
            Viewport.TransformPoint(mEndAnglePoint)
            Viewport.TransformPoint(mMidAnglePoint)

            ' The on-screen radius is the vertical distance between the transformed centre and
            ' radius point. The rectangle is the square of that half-side around the centre, and
            ' DrawArc is skipped when it has no area.
            Dim helpRec As RectangleF = New RectangleF(mMPoint.XDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), _
                                                        mMPoint.YDraw - (mMPoint.YDraw - mRadiusPoint.YDraw), _
                                                        2 * (mMPoint.YDraw - mRadiusPoint.YDraw), _
                                                         2 * (mMPoint.YDraw - mRadiusPoint.YDraw))
            If helpRec.Height > 0 And helpRec.Width > 0 Then objG.DrawArc(myPen, helpRec, CSng(_StartAngle), CSng(_EndAngle - _StartAngle))

            myPen.Dispose()

        End If

    End Sub


    Public Overrides Sub DXF()

        ' Angles are taken counter-clockwise from the points and moved into [0, 360). When end is
        ' below start, start is lowered by 360 so it comes first, e.g. 350 and 10 become -10 and
        ' 10. Centre and radius pass through LConv; the angles do not.
        Dim StartAngle As Single = CSng(System.Math.Atan2(mStartAnglePoint.Y - MPoint.Y, mStartAnglePoint.X - MPoint.X) * 180 / System.Math.PI)
        Dim EndAngle As Single = CSng(System.Math.Atan2(mEndAnglePoint.Y - MPoint.Y, mEndAnglePoint.X - MPoint.X) * 180 / System.Math.PI)

        'Negative Winkel Positieren
        If StartAngle < 0 Then StartAngle += 360
        If EndAngle < 0 Then EndAngle += 360


        'Bogen rückwärts muss spiegelkehrt
        If EndAngle < StartAngle Then StartAngle = StartAngle - 360

        With Viewport
            DXFFormat.Obj.DXFARC(DXFLayer, Me.DXFColor, .LConv(mMPoint.X), .LConv(mMPoint.Y), .LConv(mMPoint.Z), .LConv(_Radius), StartAngle, EndAngle)
        End With


    End Sub
    ''' <summary>
    ''' Shifts the centre and the three arc points. The radius is unchanged, and the radius point is
    ''' rebuilt from the centre where it is used.
    ''' </summary>
    Public Overrides Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        mMPoint.X += dx
        mMPoint.Y += dy

        mStartAnglePoint.X += dx
        mStartAnglePoint.Y += dy
        mStartAnglePoint.Z += dz

        mMidAnglePoint.X += dx
        mMidAnglePoint.Y += dy
        mMidAnglePoint.Z += dz

        mEndAnglePoint.X += dx
        mEndAnglePoint.Y += dy
        mEndAnglePoint.Z += dz

        SetMinMax()
    End Sub
    ''' <summary>
    ''' Rotating the centre and the arc points about DrivePoint keeps their distances, so the radius
    ''' stays valid without being recomputed.
    ''' </summary>
    Public Overrides Sub Drive(ByVal DrivePoint As vp_Point, ByVal Angle As Double)
        Geo.DrivePoint_DEG(mMPoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mStartAnglePoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mMidAnglePoint, DrivePoint, Angle)
        Geo.DrivePoint_DEG(mEndAnglePoint, DrivePoint, Angle)
        SetMinMax()
    End Sub
    Public Overrides Sub Mirror(ByVal BasisPoint As vp_Point, ByVal Angle As Double)
        Geo.Mirror(mMPoint, BasisPoint, Angle)
        Geo.Mirror(mStartAnglePoint, BasisPoint, Angle)
        Geo.Mirror(mMidAnglePoint, BasisPoint, Angle)
        Geo.Mirror(mEndAnglePoint, BasisPoint, Angle)
        ' A mirror turns the sense of rotation, so start and end change places to keep the arc
        ' running counter-clockwise over the same points.
        Dim startPoint As vp_Point = mStartAnglePoint
        mStartAnglePoint = mEndAnglePoint
        mEndAnglePoint = startPoint
        SetMinMax()
    End Sub
    Public Overrides Sub Reset()
        If Me.Visible = True Then
            Me.SetMinMax()
        End If
    End Sub
    ''' <summary>
    ''' The box spans only the start, middle and end points. The viewport extents in SetMinMax also
    ''' take in the axis extreme points that lie on the arc.
    ''' </summary>
    Protected Overrides Sub SetBounds()

        Dim Xmin As Double = mStartAnglePoint.X
        Dim Xmax As Double = mStartAnglePoint.X
        Dim Ymin As Double = mStartAnglePoint.Y
        Dim Ymax As Double = mStartAnglePoint.Y
        '
        Xmin = System.Math.Min(Xmin, mMidAnglePoint.X)      'MidendpunktX
        Xmax = System.Math.Max(Xmax, mMidAnglePoint.X)      'MidendpunktX
        Ymin = System.Math.Min(Ymin, mMidAnglePoint.Y)      'MidendpunktY
        Ymax = System.Math.Max(Ymax, mMidAnglePoint.Y)      'MidendpunktY
        '
        Xmin = System.Math.Min(Xmin, mEndAnglePoint.X)      'End/DrehpunktX
        Xmax = System.Math.Max(Xmax, mEndAnglePoint.X)      'End/DrehpunktX
        Ymin = System.Math.Min(Ymin, mEndAnglePoint.Y)      'End/DrehpunktY
        Ymax = System.Math.Max(Ymax, mEndAnglePoint.Y)      'End/DrehpunktY

        mBounds.X = CSng(Xmin)
        mBounds.Y = CSng(Ymin)
        mBounds.Height = CSng(Ymax - Ymin)
        mBounds.Width = CSng(Xmax - Xmin)

    End Sub
    ''' <summary>
    ''' Nothing is reported while hidden. The points at 0, 90, 180 and 270 degrees on the full
    ''' circle are each tested and added only if they lie on the arc, so an arc from 350 to 10
    ''' degrees adds (X + r, Y) as its rightmost point.
    ''' </summary>
    Protected Overrides Sub SetMinMax()
        If Visible Then
            Viewport.MinMaxXY(mStartAnglePoint)
            Viewport.MinMaxXY(mMidAnglePoint)
            Viewport.MinMaxXY(mEndAnglePoint)

            Dim MinMaxPoint As New vp_Point(0, 0)
            MinMaxPoint.X = mMPoint.X + _Radius
            MinMaxPoint.Y = mMPoint.Y
            MinMaxPoint.Z = mMPoint.Z
            If Geo.IsPointOnArc(mMPoint, mStartAnglePoint, mMidAnglePoint, mEndAnglePoint, MinMaxPoint) Then
                Viewport.MinMaxXY(MinMaxPoint)
            End If

            MinMaxPoint.X = mMPoint.X
            MinMaxPoint.Y = mMPoint.Y + _Radius
            MinMaxPoint.Z = mMPoint.Z
            If Geo.IsPointOnArc(mMPoint, mStartAnglePoint, mMidAnglePoint, mEndAnglePoint, MinMaxPoint) Then
                Viewport.MinMaxXY(MinMaxPoint)
            End If

            MinMaxPoint.X = mMPoint.X - _Radius
            MinMaxPoint.Y = mMPoint.Y
            MinMaxPoint.Z = mMPoint.Z
            If Geo.IsPointOnArc(mMPoint, mStartAnglePoint, mMidAnglePoint, mEndAnglePoint, MinMaxPoint) Then
                Viewport.MinMaxXY(MinMaxPoint)
            End If

            MinMaxPoint.X = mMPoint.X
            MinMaxPoint.Y = mMPoint.Y - _Radius
            MinMaxPoint.Z = mMPoint.Z
            If Geo.IsPointOnArc(mMPoint, mStartAnglePoint, mMidAnglePoint, mEndAnglePoint, MinMaxPoint) Then
                Viewport.MinMaxXY(MinMaxPoint)
            End If

            SetBounds()
        End If
    End Sub
    ''' <summary>
    ''' Scaling is about the origin. The radius is recomputed from the scaled centre and radius
    ''' point, which differ only in Y, so it becomes r times the absolute Y factor: r = 2 with y = 3
    ''' gives 6.
    ''' </summary>
    Public Overrides Sub Scaling(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        mRadiusPoint.X = mMPoint.X
        mRadiusPoint.Y = mMPoint.Y + _Radius
        mRadiusPoint.Z = mMPoint.Z

        mMPoint.X *= x
        mMPoint.Y *= y
        mMPoint.Z *= z

        mRadiusPoint.X *= x
        mRadiusPoint.Y *= y
        mRadiusPoint.Z *= z
        _Radius = System.Math.Sqrt((mMPoint.X - mRadiusPoint.X) ^ 2 + (mMPoint.Y - mRadiusPoint.Y) ^ 2 + (mMPoint.Z - mRadiusPoint.Z) ^ 2)


        mStartAnglePoint.X *= x
        mStartAnglePoint.Y *= y
        mStartAnglePoint.Z *= z
        '
        mMidAnglePoint.X *= x
        mMidAnglePoint.Y *= y
        mMidAnglePoint.Z *= z
        '
        mEndAnglePoint.X *= x
        mEndAnglePoint.Y *= y
        mEndAnglePoint.Z *= z
        '
        SetMinMax()

    End Sub
    ''' <summary>
    ''' Translates by the difference so the centre ends up at (x, y, z).
    ''' </summary>
    Protected Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Move(x - mMPoint.X, y - mMPoint.Y, z - mMPoint.Z)
    End Sub
End Class
