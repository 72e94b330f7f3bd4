' Models a circular arc by its center, a start point, an end point and a radius, and derives the
' start and end angles from the points relative to the center. The sweep angle depends on
' Rotation, which every constructor sets to Positive, and the arc length is derived from that
' sweep. Changing Rotation, either point or the center therefore changes both Angle and length.
' The angle-based constructor turns angles into points, while the point-based one stores the given
' vectors as they are.
Imports System.ComponentModel
Imports SellaVia.Math

''' <summary>
''' Repräsentiert ein Kreissegment, ohne Absolute Koordinaten, sondern mit Mittelpunkt, Start- bzw. Endwinkel und Radius.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter)), DebuggerDisplay("Center = {CenterVector}; StartVector = {StartVector}; EndVector = {EndVector}; StartAngle = {StartAngle}°; EndAngle = {EndAngle}°; Radius = {Radius}")>
Friend Class ArcSection
    Implements IArcSection


    Public Sub New()
        StartVector = New Vector2D()
        EndVector = New Vector2D()
        CenterVector = New Vector2D()
        Radius = 0.0
        Me.Rotation = EMathDirection.Positive
    End Sub


    ''' <summary>
    ''' Builds each end point by taking a vector of length r along the positive x axis, shifting it
    ''' onto the center and rotating it about the center by the given angle, so both points lie on
    ''' the circle.
    ''' </summary>
    Public Sub New(mX As[Double], mY As[Double], r As[Double], startAngle As[Double], endAngle As[Double])
        CenterVector = New Vector2D(mX, mY)
        Radius = r

        StartVector = New Vector2D(r, 0)
        StartVector += CenterVector
        StartVector.RotateAt(startAngle, CenterVector)

        EndVector = New Vector2D(r, 0)
        EndVector += CenterVector
        EndVector.RotateAt(endAngle, CenterVector)
        Me.Rotation = EMathDirection.Positive
    End Sub

    Public Sub New(center As Vector2D, startVector As Vector2D, endVector As Vector2D, r As Double)
        CenterVector = center
        Radius = r
        Me.StartVector = startVector
        Me.EndVector = endVector
        Me.Rotation = EMathDirection.Positive
    End Sub

    Public ReadOnly Property Angle() As Double Implements IArcSection.Angle
        Get
            ' Gives the sweep in degrees, measured in the rotation direction and wrapping past 360
            ' when needed. Positive with start 350 and end 10 gives (10 + 360 - 350) Mod 360 = 20,
            ' and Negative with start 10 and end 350 gives 20 the same way. Equal start and end
            ' angles give 0, so a full circle cannot be expressed.
            Select Case Me.Rotation
                Case EMathDirection.Positive
                    If Me.StartAngle <= Me.EndAngle Then Return Math.Abs(Me.EndAngle - Me.StartAngle) Mod 360
                    Return Math.Abs(Me.EndAngle + 360 - Me.StartAngle) Mod 360
                Case EMathDirection.Negative
                    If Me.EndAngle <= Me.StartAngle Then Return Math.Abs(Me.StartAngle - Me.EndAngle) Mod 360
                    Return Math.Abs(Me.StartAngle + 360 - Me.EndAngle) Mod 360
                Case Else
                    Return Math.Abs(Me.EndAngle - Me.StartAngle) Mod 360
            End Select
        End Get
    End Property

    Public Property CenterVector As Vector2D Implements IArcSection.CenterVector
    Public Property StartVector As Vector2D

    Public Property EndVector As Vector2D

    Public ReadOnly Property length() As[Double] Implements ISection.length
        Get
            ' Multiplies the circumference by the fraction of the circle swept: radius 2 and Angle
            ' 90 give 4π · 90 / 360 = π.
            Return (Math.PI * (2 * Radius)) * Angle / 360.0
        End Get
    End Property

    Public Property Radius As Double Implements IArcSection.Radius
    Public Property Rotation As EMathDirection Implements IArcSection.Rotation

    Public ReadOnly Property StartAngle() As Double Implements IArcSection.StartAngle
        Get
            ' Angle of the start point as seen from the center; EndAngle does the same for the end
            ' point.
            Return (Me.StartVector - Me.CenterVector).Angle
        End Get
    End Property

    Public ReadOnly Property EndAngle() As Double Implements IArcSection.EndAngle
        Get
            Return (Me.EndVector - Me.CenterVector).Angle
        End Get
    End Property
End Class
