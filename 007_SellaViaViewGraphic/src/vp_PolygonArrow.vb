' Draws an arrow as one filled outline polygon held as a part of this picture. SetValue lays out
' eight points in local coordinates, with the tip at the origin and the shank running along +x to
' the tail. It then passes the picture through Drive with the angle and shifts it by Move to the
' anchor. Point 0 (the tip) is StartPoint, and point 4 (the tail centre) is EndPoint. MoveTo
' shifts everything so the tip lands on a given point.
Imports System.Drawing
<Serializable()>
Public Class vp_PolygonArrow
    Inherits vp_PartPicture
    '****** Ein Pfeil aus einem Polygon 
    Protected outline As vp_Polygon
    '.. Groesse des Pfeils relativ zur Breite der Axt.
    Dim _headFactor As Double = 0.1
    Dim _shankWidth As Double '.. Breite der Achse Absolute Groesse

    Public Property LineColor() As Color
        Get
            LineColor = outline.LineColor
        End Get
        Set(ByVal Value As Color)
            ' Outline and fill share one colour, so the arrow is drawn solid.
            outline.LineColor = Value
            outline.FillColor = Value
        End Set
    End Property

    Public ReadOnly Property StartPoint() As vp_Point
        Get
            StartPoint = outline(0)
        End Get
    End Property

    Public ReadOnly Property EndPoint() As vp_Point
        Get
            EndPoint = outline(4)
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

    Public ReadOnly Property ShankWidth() As Double
        Get
            ShankWidth = _shankWidth
        End Get
    End Property

    Public Sub New(ByRef viewport As vp_Viewport)
        MyBase.New(viewport)
        outline = New vp_Polygon
        Me.Add(outline)
        LineColor = Color.Blue
        outline.DXFColor = 5
    End Sub

    Overrides Sub Clear()
        MyBase.Clear()
        outline.Clear()
    End Sub

    Sub SetValue(ax As Double, ay As Double, length As Double, angle As Double)
        ' Shank width defaults to 5% of |length| and the head factor to 0.1, overwriting any
        ' HeadFactor set earlier; length 10 gives shank width 0.5.
        SetValue(ax, ay, length, 0.05 * System.Math.Abs(length), 0.1, angle)
    End Sub

    Sub SetValue(ax As Double, ay As Double, length As Double, shankWidth As Double, headFactor As Double, angle As Double)
        'length==> wenn die L<ast Negativ ist wird um die Eigene Länge nach hinten gefahren
        '                        2
        '                        |\
        '                        | \          
        '                        |  \
        '       0/4           3  |   \ 1
        '         *------------
        '         |            |   /
        '         *------------
        '         6            5  |   /7
        '                        |  /    
        ' AX/AY                  | /
        '                        |/               Polygon ist im Uhrzeigersinn ausgerichtet.
        '
        Dim absLength As Double = System.Math.Abs(length)
        _headFactor = headFactor
        Dim xHead As Double = absLength * _headFactor
        _shankWidth = shankWidth
        Dim wellyHalf As Double = _shankWidth / 2
        ' After Clear the outline may no longer be in List, so it is added back before reuse.
        If Not Me.List.Contains(outline) Then Me.Add(outline)
        ' Head length is 2·xHead and its half-width is xHead plus half the shank. With length 10,
        ' factor 0.1 and width 0.5, xHead is 1 and the points are (0,0), (2,-1.25), (2,-0.25),
        ' (10,-0.25), (10,0), (10,0.25), (2,0.25), (2,1.25).
        outline.NewPoint(0, 0)
        outline.NewPoint(2 * xHead, -xHead - wellyHalf)
        outline.NewPoint(2 * xHead, -wellyHalf)
        outline.NewPoint(absLength, -wellyHalf)
        outline.NewPoint(absLength, 0)
        outline.NewPoint(absLength, +wellyHalf)
        outline.NewPoint(2 * xHead, wellyHalf)
        outline.NewPoint(2 * xHead, xHead + wellyHalf)
        '.. Um das Polygon herum drehen
        '*** Diese Grafikoperationen heben sich immer auf,
        '*** wen man mit Länge =0 gerufen wird, nix movem
        '.Winkel etc..
        If length < 0 Then
            ' Negative length: a 180-degree Drive about the tip and a Move by absLength along x
            ' come first, and the angle Drive then uses point 4 instead of the tip.
            Me.Drive(outline(0), 180.0)
            Me.Move(absLength, 0)
            Me.Drive(outline(4), angle)
        Else
            Me.Drive(outline(0), angle)
        End If
        Me.Move(ax, ay)
    End Sub

    Protected Overrides Sub MoveTo(x As Double, y As Double, z As Double)
        ' Moves by the difference from StartPoint; a tip at (2,3,0) with MoveTo(5,5,0) calls
        ' Move(3,2,0).
        Me.Move(x - StartPoint.X, y - StartPoint.Y, z - StartPoint.Z)
    End Sub
End Class
