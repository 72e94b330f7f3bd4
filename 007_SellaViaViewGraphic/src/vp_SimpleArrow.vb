' Draws an arrow from three vp_Line parts: Line(0) is the shank, and Line(1) and Line(2) are the
' head strokes, all starting at the anchor (AX, AY). SetValue places them directly in world
' coordinates, passes them through Drive about the start or end of the shank, and calls SetMinMax.
' StartPoint and EndPoint are the ends of Line(0). MoveTo shifts the picture so the start lands on
' a given point.
Imports System.Drawing
<Serializable()>
Public Class vp_SimpleArrow
    Inherits vp_PartPicture
    Protected Line(2) As vp_Line
    '..Pfeilgroesse in % der Linie
    '..      |\
    '..      |  \
    '..      |    \
    '..  AX,AY---- \ ----    Prozent deS Winkels der ankaten zur
    '..      |    / 2*HeadFactor * Lenght
    '..      |  /
    '..      |/
    Dim _headFactor As Double = 0.1

    Public Property LineColor() As Color
        Get
            ' The getter reads Line(0) only; the setter colours all three lines, and LineWidth
            ' works the same way.
            LineColor = Line(0).LineColor
        End Get
        Set(ByVal Value As Color)
            Dim i As Integer
            For i = 0 To Line.GetUpperBound(0)
                Line(i).LineColor = Value
            Next i
        End Set
    End Property

    Public Property LineWidth() As cLineWith
        Get
            LineWidth = Line(0).LineWidth
        End Get
        Set(ByVal Value As cLineWith)
            Dim i As Integer
            For i = 0 To Line.GetUpperBound(0)
                Line(i).LineWidth = Value
            Next i
        End Set
    End Property

    Public ReadOnly Property StartPoint() As vp_Point
        Get
            StartPoint = Line(0).StartPoint
        End Get
    End Property

    Public ReadOnly Property EndPoint() As vp_Point
        Get
            EndPoint = Line(0).EndPoint
        End Get
    End Property

    Public Property HeadFactor() As Double
        Get
            HeadFactor = _headFactor
        End Get
        Set(ByVal Value As Double)
            _headFactor = Value
        End Set
    End Property

    Public Sub New(ByRef _Viewport As vp_Viewport)
        MyBase.New(_Viewport)
        Dim i As Integer
        For i = 0 To 2
            Line(i) = New vp_Line
            Me.Add(Line(i))
            Line(i).LineColor = Color.Blue
            Line(i).DXFColor = 5
        Next i
    End Sub

    Overridable Sub SetValue(ByVal AX As Double, ByVal AY As Double, ByVal Lenght As Double, ByVal Angle As Double)
        'Lenght==> wenn die L<ast Negativ ist wird um die Eigene Länge nach hinten gefahren
        Dim absLenght As Double = System.Math.Abs(Lenght)
        ' With length 10 and factor 0.1, xHead is 1: the shank runs to (AX+10, AY) and the strokes
        ' to (AX+2, AY-1) and (AX+2, AY+1).
        Dim xHead As Double = absLenght * _headFactor
        '.Front
        Line(0).SetValue(AX, AY, AX + absLenght, AY)
        Line(1).SetValue(AX, AY, AX + (2 * xHead), AY - xHead)
        Line(2).SetValue(AX, AY, AX + (2 * xHead), AY + xHead)
        '*** Diese Grafikoperationen heben sich immer auf,
        '*** wen man mit Länge =0 gerufen wird, nix movem
        '.Winkel etc..
        If Lenght < 0 Then
            ' Negative length: the 180-degree Drive and the absLength Move run first, and the
            ' angle Drive then uses the end of the shank instead of its start.
            MyBase.Drive(Line(0).StartPoint, 180)
            MyBase.Move(absLenght, 0)
            MyBase.Drive(Line(0).EndPoint, Angle)
        Else
            MyBase.Drive(Line(0).StartPoint, Angle)
        End If
        SetMinMax()
    End Sub

    Protected Overrides Sub MoveTo(x As Double, y As Double, z As Double)
        ' Moves by the difference from the shank start; a start at (1,1,0) with MoveTo(4,1,0)
        ' calls Move(3,0,0).
        Me.Move(x - StartPoint.X, y - StartPoint.Y, z - StartPoint.Z)
    End Sub
End Class
