' Models one straight perimeter segment by its start and end points, with its length taken from
' their distance. SetValues writes into the existing point objects, while the StartPoint and
' EndPoint setters replace them, so a point handed in stays shared with the caller. Translate,
' RotateAt and Mirror change both points in place.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SellaVia.Math.Geo

<Serializable>
Public Class PerimeterLine
    Implements IPerimeterLine, ITransform

    Private _StartPoint As New PointD
    Private _EndPoint As New PointD

    Public Property EndPoint As PointD Implements IPerimeterLine.EndPoint
        Get
            Return _EndPoint
        End Get
        Set(value As PointD)
            _EndPoint = value
        End Set
    End Property

    Public ReadOnly Property length(unit As MeasurementUnit(Of Linear)) As Double Implements IPerimeterLine.Length
        Get
            If _StartPoint IsNot Nothing And _EndPoint IsNot Nothing Then
                ' Coordinates are treated as mm and converted to the requested unit, and -1
                ' signals that a point is missing.
                Return Linear.Convert(Distance(_StartPoint, _EndPoint), Linear.mm, unit)
            End If
            Return -1
        End Get
    End Property

    Public Property StartPoint As PointD Implements IPerimeterLine.StartPoint
        Get
            Return _StartPoint
        End Get
        Set(value As PointD)
            _StartPoint = value
        End Set
    End Property

    Public Sub SetValues(xA As Double, yA As Double, xE As Double, yE As Double)
        _StartPoint.X = xA
        _StartPoint.Y = yA

        _EndPoint.X = xE
        _EndPoint.Y = yE
    End Sub

    Public Sub Translate(dx As Double, dy As Double) Implements ITransform.Translate
        _StartPoint.X += dx
        _StartPoint.Y += dy

        _EndPoint.X += dx
        _EndPoint.Y += dy
    End Sub

    Public Sub Rotate(angle As Double) Implements ITransform.Rotate
        ' Rotate pivots about a newly constructed PointD, and RotateAt applies DrivePoint_DEG with
        ' the same pivot and angle to both ends.
        RotateAt(angle, New PointD)
    End Sub

    Public Sub RotateAt(angle As Double, point As PointD) Implements ITransform.RotateAt
        DrivePoint_DEG(_StartPoint, point, angle)
        DrivePoint_DEG(_EndPoint, point, angle)
    End Sub

    Public Sub Mirror(mirrorLineBasePoint As PointD, mirrorLineAngle As Double) Implements ITransform.Mirror
        Geo.Mirror(_StartPoint, mirrorLineBasePoint, mirrorLineAngle)
        Geo.Mirror(_EndPoint, mirrorLineBasePoint, mirrorLineAngle)
    End Sub

End Class
