' Models a circular arc by its centre, radius and start and end angles, and keeps its start and
' end points in step with them. SetValues builds all of these from mm and degree values.
' Translate, RotateAt and Mirror move the centre and both points together and then adjust the
' stored angles, so that length and Angle, which read only radius and angles, match the points.
' Angles run from start to end, wrapping past 360° when the end is smaller.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SellaVia.Math.Geo

<Serializable>
Public Class PerimeterArc
    Implements IPerimeterArc, ITransform

    Private _MPoint As New PointD
    Private _Radius As Linear = Linear.Create
    Private _StartAngle As Degree = Degree.Create
    Private _EndAngle As Degree = Degree.Create

    Private _StartPoint As New PointD
    Private _EndPoint As New PointD

    Public Property EndAngle(unit As MeasurementUnit(Of Degree)) As Double Implements IPerimeterArc.EndAngle
        Get
            Return _EndAngle.Value(unit)
        End Get
        Set(value As Double)
            _EndAngle.Value(unit) = value
        End Set
    End Property

    Public ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeterArc.Length
        Get
            ' The sweep is measured from start to end in degrees, and when end is below start, 360
            ' is added. So start 350° and end 10° give 20°, and a radius of 100 mm then gives
            ' 2π·100·20/360 ≈ 34.9 mm.
            Dim deg2 As Double = _EndAngle.Value(Degree.DEG)
            Dim deg1 As Double = _StartAngle.Value(Degree.DEG)
            If deg2 < deg1 Then
                deg2 = deg2 + 360.0
            End If

            Return 2.0 * Math.PI * Radius(unit) * (deg2 - deg1) / 360.0
        End Get
    End Property

    Public Property MPoint As PointD Implements IPerimeterArc.MPoint
        Get
            Return _MPoint
        End Get
        Set(value As PointD)
            _MPoint = value
        End Set
    End Property

    Public Property Radius(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeterArc.Radius
        Get
            Return _Radius.Value(unit)
        End Get
        Set(value As Double)
            _Radius.Value(unit) = value
        End Set
    End Property

    Public Property StartAngle(unit As MeasurementUnit(Of Degree)) As Double Implements IPerimeterArc.StartAngle
        Get
            Return _StartAngle.Value(unit)
        End Get
        Set(value As Double)
            _StartAngle.Value(unit) = value
        End Set
    End Property

    Public ReadOnly Property StartPoint As PointD Implements IPerimeterArc.StartPoint
        Get
            Return _StartPoint
        End Get
    End Property

    Public ReadOnly Property EndPoint As PointD Implements IPerimeterArc.EndPoint
        Get
            Return _EndPoint
        End Get
    End Property

    Public Sub SetValues(mX As Double, mY As Double, r As Double, startAngle As Double, endAngle As Double)
        _MPoint.X = mX
        _MPoint.Y = mY

        _Radius.Value(Linear.mm) = r
        _StartAngle.Value(Degree.DEG) = startAngle
        _EndAngle.Value(Degree.DEG) = endAngle

        ' Each endpoint begins at (r, 0), is shifted by the centre, and DrivePoint_DEG with the
        ' centre and its angle then places it on the circle.
        _StartPoint.X = r
        _StartPoint.Y = 0.0
        _StartPoint.Y = 0.0
        Move(_StartPoint, mX, mY)
        DrivePoint_DEG(_StartPoint, _MPoint, startAngle)

        _EndPoint.X = r
        _EndPoint.Y = 0.0
        _EndPoint.Y = 0.0
        Move(_EndPoint, mX, mY)
        DrivePoint_DEG(_EndPoint, _MPoint, endAngle)
    End Sub

    Public Sub Translate(dx As Double, dy As Double) Implements ITransform.Translate
        _MPoint.X += dx
        _MPoint.Y += dy

        _StartPoint.X += dx
        _StartPoint.Y += dy

        _EndPoint.X += dx
        _EndPoint.Y += dy
    End Sub

    Public Sub Rotate(angle As Double) Implements ITransform.Rotate
        RotateAt(angle, New PointD)
    End Sub

    Public Sub RotateAt(angle As Double, point As PointD) Implements ITransform.RotateAt
        DrivePoint_DEG(_MPoint, point, angle)
        DrivePoint_DEG(_StartPoint, point, angle)
        DrivePoint_DEG(_EndPoint, point, angle)

        ' VB's Mod keeps the sign of the left operand, so a negative rotation can leave a negative
        ' stored angle; for example, 10° + (-30°) stays -20°. The difference between end and start
        ' still carries the same sweep.
        _StartAngle.Value(Degree.DEG) = (_StartAngle.Value(Degree.DEG) + angle) Mod 360.0
        _EndAngle.Value(Degree.DEG) = (_EndAngle.Value(Degree.DEG) + angle) Mod 360.0
    End Sub

    Public Sub Mirror(mirrorLineBasePoint As PointD, mirrorLineAngle As Double) Implements ITransform.Mirror
        Geo.Mirror(_MPoint, mirrorLineBasePoint, mirrorLineAngle)
        Geo.Mirror(_StartPoint, mirrorLineBasePoint, mirrorLineAngle)
        Geo.Mirror(_EndPoint, mirrorLineBasePoint, mirrorLineAngle)

        ' A reflection reverses the direction of travel, so start and end are swapped to keep the
        ' sweep running from start to end. The angles are then recomputed from the mirrored points
        ' rather than transformed.
        Dim tp = StartPoint
        _StartPoint = _EndPoint
        _EndPoint = tp
        ' Adding 360 before Mod maps the -180..180 result of Atan2 to 0..360; for example, a point
        ' straight below the centre gives -90° and is stored as 270°.
        _StartAngle.Value(Degree.DEG) = (Math.Atan2(_StartPoint.Y - _MPoint.Y, _StartPoint.X - _MPoint.X) * 180.0 / Math.PI + 360.0) Mod 360.0
        _EndAngle.Value(Degree.DEG) = (Math.Atan2(_EndPoint.Y - _MPoint.Y, _EndPoint.X - _MPoint.X) * 180.0 / Math.PI + 360.0) Mod 360.0
    End Sub

    Public ReadOnly Property Angle(unit As MeasurementUnit(Of Degree)) As Double Implements IPerimeterArc.Angle
        Get
            Dim deg2 As Double = _EndAngle.Value(Degree.DEG)
            Dim deg1 As Double = _StartAngle.Value(Degree.DEG)

            If deg2 < deg1 Then
                deg2 += 360.0
            End If

            ' Uses the same wrapped sweep as length, converted from degrees to the requested unit.
            Return Degree.Convert(deg2 - deg1, Degree.DEG, unit)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return $"M {MPoint}; SP {StartPoint}; EP {EndPoint}; StartWinkel {StartAngle(Degree.DEG)}°; Endwinkel {EndAngle(Degree.DEG)}°, Winkel {Angle(Degree.DEG)}°"
    End Function

End Class
