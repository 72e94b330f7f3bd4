' Computes the angular sector an opening covers as seen from the origin (0,0). Berechnen reads the
' opening's centre, size and bounds and fills every public field: the bounding angles Alpha1
' (upper) and Alpha2 (lower), their width deltaAlpha, the boundary points before enlargement
' (x01..y02), and the points x1..y2 moved out onto one common radius. A private routine, given a
' margin DL, can widen a narrow rectangle sector starting from the stored unextended points. Clone
' copies all fields so that a caller can hold an independent sector.
Imports SellaVia.Math
Imports System.Math

Public Class clsSOLRITO_Schnittwinkel

    ''' <summary>
    ''' Once Berechnen has finished, this holds the sector width in degrees; in the circle branch it
    ''' holds, for a moment, the half angle in radians used for the rotations.
    ''' </summary>
    Public deltaAlpha As Double

    ''' <summary>
    ''' At the end both angles lie in 0..360, except that Alpha1 gets an extra 360 when the sector
    ''' crosses 0°, so Alpha1 can exceed 360.
    ''' </summary>
    Public Alpha1 As Double
    Public Alpha2 As Double
    ''' <summary>
    ''' After Berechnen, x1/y1 and x2/y2 lie on a common enlarged radius at Alpha1 and Alpha2.
    ''' </summary>
    Public x1 As Double
    Public y1 As Double
    Public x2 As Double
    Public y2 As Double
    ''' <summary>
    ''' These keep the boundary points from before the enlargement: the extreme corners for a
    ''' rectangle, or the rotated centre points for a circle.
    ''' </summary>
    Public x01 As Double
    Public y01 As Double
    Public x02 As Double
    Public y02 As Double

    ''' <summary>
    ''' Both branches read the opening's centre and bounds, so these must be set before the call; On
    ''' Error Resume Next carries on with the next statement after any run-time error.
    ''' </summary>
    Public Sub Berechnen(Öffnung As clsSOLRITO_Öffnung)
        Dim zaehler As Byte
        Dim r As Double
        Dim c As Double
        Dim Winkel(3) As Double
        On Error Resume Next

        With Öffnung
            If .Lochform = EnumDictionary.eLochform.eKreis Then
                ' Alpha1 als mittigen Schnittwinkel berechnet
                Alpha1 = ATN2(Öffnung.xM, .yM)
                ' r is the tangent length from the origin (centre distance and radius by
                ' Pythagoras) and c is the radius; if the origin lies inside the circle the
                ' radicand is negative and Sqrt returns NaN, which then spreads to the later
                ' results.
                r = Sqrt(.yM ^ 2 + .xM ^ 2 - (.dx / 2) ^ 2)
                c = .dx / 2
                ' Example, taking arguments as (x, y) like the centre call: centre (0,100) and dx
                ' 100 give r ≈ 86.6 and c = 50, a half angle of 30°, so Alpha1 is the centre angle
                ' + 30 and Alpha2 is the centre angle − 30.
                Alpha1 = Alpha1 + ATN2(r, c)
                ' Alpha2 als Schnittwinkel rechts
                Alpha2 = Alpha1 - 2 * ATN2(r, c)
                ' Rotating the centre vector by ±deltaAlpha gives one point on each tangent
                ' direction, placed at the centre's distance rather than at the tangent point.
                deltaAlpha = (Alpha1 - Alpha2) * PI / 180 / 2

                x1 = .xM * Cos(deltaAlpha) - .yM * Sin(deltaAlpha)
                y1 = .xM * Sin(deltaAlpha) + .yM * Cos(deltaAlpha)
                x2 = .xM * Cos(-deltaAlpha) - .yM * Sin(-deltaAlpha)
                y2 = .xM * Sin(-deltaAlpha) + .yM * Cos(-deltaAlpha)
            Else       'Rechteck
                ' Corner indices are 0 (MinX,MinY), 1 (maxX,MinY), 2 (maxX,MaxY) and 3
                ' (MinX,MaxY); the loop below picks coordinates by this index.
                Winkel(0) = ATN2(.MinX, .MinY)
                Winkel(1) = ATN2(.maxX, .MinY)
                Winkel(2) = ATN2(.maxX, .MaxY)
                Winkel(3) = ATN2(.MinX, .MaxY)
                ' If both lower corners lie above 270° while the upper ones do not wrap, the
                ' rectangle straddles the positive x axis; shifting the lower corners by −360
                ' makes the angles contiguous, e.g. 350, 355, 10, 5 become −10, −5, 10, 5.
                If Winkel(0) > 270 And Winkel(1) > 270 And Winkel(2) >= 0 And Winkel(3) >= 0 Then
                    Winkel(0) = Winkel(0) - 360
                    Winkel(1) = Winkel(1) - 360
                End If

                ' Both bounds start at corner 0, then the smallest angle and its corner go to
                ' Alpha2 and the largest to Alpha1; in the example Alpha1 = 10 comes from corner 2
                ' and Alpha2 = −10 stays at corner 0.
                Alpha1 = Winkel(0)
                Alpha2 = Winkel(0)
                x1 = .MinX
                y1 = .MinY
                x2 = .MinX
                y2 = .MinY
                For zaehler = 1 To 3
                    If Winkel(zaehler) < Alpha2 Then
                        Alpha2 = Winkel(zaehler)
                        If zaehler = 1 Then
                            x2 = .maxX
                            y2 = .MinY
                        ElseIf zaehler = 2 Then
                            x2 = .maxX
                            y2 = .MaxY
                        ElseIf zaehler = 3 Then
                            x2 = .MinX
                            y2 = .MaxY
                        End If
                    End If
                    If Winkel(zaehler) > Alpha1 Then
                        Alpha1 = Winkel(zaehler)
                        If zaehler = 1 Then
                            x1 = .maxX
                            y1 = .MinY
                        ElseIf zaehler = 2 Then
                            x1 = .maxX
                            y1 = .MaxY
                        ElseIf zaehler = 3 Then
                            x1 = .MinX
                            y1 = .MaxY
                        End If
                    End If
                Next
            End If
        End With
        '**********************************************************************************
        'Spezialfall für SOLRITO: Schnittwinkel werden durch den Maßstab verfälscht (1cm = 5hm)
        'Um ein Bogenstück von 2° als Schnittwinkel zu bekommen, hier einseitiges Verlängern erzwingen
        x01 = x1
        y01 = y1
        x02 = x2
        y02 = y2

        Dim IRadius As Double
        ' The common radius is the larger of the two point distances plus 50, so both new points
        ' lie on one circle outside the opening.
        IRadius = Sqrt(x1 ^ 2 + y1 ^ 2) + 50
        If Sqrt(x2 ^ 2 + y2 ^ 2) + 50 > IRadius Then IRadius = Sqrt(x2 ^ 2 + y2 ^ 2) + 50
        x1 = IRadius * CosGrad(Alpha1)
        y1 = IRadius * SinGrad(Alpha1)
        x2 = IRadius * CosGrad(Alpha2)
        y2 = IRadius * SinGrad(Alpha2)

        ' Normalising to 0..360 and then lifting Alpha1 on wrap keeps deltaAlpha positive: 10 and
        ' −10 become 370 and 350, giving deltaAlpha 20.
        If Alpha1 < 0 Then Alpha1 = 360 + Alpha1
        If Alpha2 < 0 Then Alpha2 = 360 + Alpha2
        If Alpha1 < Alpha2 Then Alpha1 = 360 + Alpha1
        deltaAlpha = Alpha1 - Alpha2

    End Sub


    ''' <summary>
    ''' Widens a rectangle's sector when the chord it cuts is shorter than the side of a square of
    ''' equal area; it starts from the unextended points of the last Berechnen and uses DL as the
    ''' radius margin.
    ''' </summary>
    Private Sub Calculation_TangentToRectangleOpening(opening As clsSOLRITO_Öffnung, DL As Double)
        Dim TansVector1 = New PointD(x01, y01)
        Dim TansVector2 = New PointD(x02, y02)

        If TansVector1 Is Nothing Or TansVector2 Is Nothing Then Exit Sub


        Dim v1 = New Vector2D(TansVector1)
        Dim v2 = New Vector2D(TansVector2)

        Dim BisectorVector = VectorGeo.BisectorsOfAnAngle(v1, v2)

        'get pointing Pt To The rectangle opening
        Dim lPts = New List(Of Vector2D)
        lPts.Add(New Vector2D(opening.xM - opening.dx / 2, opening.yM - opening.dy / 2))
        lPts.Add(New Vector2D(opening.xM + opening.dx / 2, opening.yM - opening.dy / 2))
        lPts.Add(New Vector2D(opening.xM - opening.dx / 2, opening.yM + opening.dy / 2))
        lPts.Add(New Vector2D(opening.xM + opening.dx / 2, opening.yM + opening.dy / 2))

        ' The corners are sorted by distance from the origin, and index 1 is the second-nearest
        ' corner; the chord line passes through it, perpendicular to the angle bisector.
        Dim RechtOpPt = lPts.OrderBy(Function(v) v.Length).ToList()(1) 'toList() And index 1 -> get second point

        'Bisector Normal
        Dim BiNVector = BisectorVector.Normal

        Dim RechtOpPt_BiNVector = RechtOpPt + BiNVector

        ' Intersecting that line with the two boundary rays from the origin gives the chord ends
        ' NewPt1 and NewPt2.
        Dim NewPt1 = VectorGeo.IntersectionLineLine(New Vector2D(), v1, RechtOpPt, RechtOpPt_BiNVector)
        Dim NewPt2 = VectorGeo.IntersectionLineLine(New Vector2D(), v2, RechtOpPt, RechtOpPt_BiNVector)

        Dim NewVector = NewPt2 - NewPt1

        Dim lengthNew = NewVector.Length()
        Dim RectArea = Math.Sqrt(opening.dx * opening.dy)

        ' RectArea is √(dx·dy), which is a length: dx 40 and dy 10 give 20, so a chord of length
        ' 12 is widened by 4 at each end.
        If lengthNew < RectArea Then
            Dim iRadius = Math.Max(Math.Sqrt(x01 ^ 2 + y01 ^ 2) + DL, Math.Sqrt(x02 ^ 2 + y02 ^ 2) + DL)
            'radius für pts um die Fläche rechtwinklig oeffnung nicht kleiner werden zu lassen
            Dim incL = (RectArea - lengthNew) / 2 'prevent smaller rectangle area
            Dim incVector = New Vector2D(BiNVector)

            ' The sign follows VectorGeo.IsPointOnRightSide for v1 and v2; the two ends are then
            ' moved in opposite directions along the bisector normal.
            If Not VectorGeo.IsPointOnRightSide(New Vector2D(), v1, v2) Then
                incL *= -1
            End If

            incVector *= incL

            Dim shiftedPt2 = NewPt2 + incVector
            incVector.Negate()
            Dim shiftedPt1 = NewPt1 + incVector

            ' Both shifted ends are scaled onto the radius iRadius, and the angles are then
            ' normalised exactly as at the end of Berechnen.
            shiftedPt1.Normalize()
            shiftedPt1 *= iRadius

            shiftedPt2.Normalize()
            shiftedPt2 *= iRadius

            Alpha1 = shiftedPt1.Angle
            Alpha2 = shiftedPt2.Angle
            x1 = shiftedPt1.X
            y1 = shiftedPt1.Y
            x2 = shiftedPt2.X
            y2 = shiftedPt2.Y

            If Alpha1 < 0 Then Alpha1 = 360 + Alpha1
            If Alpha2 < 0 Then Alpha2 = 360 + Alpha2
            If Alpha1 < Alpha2 Then Alpha1 = 360 + Alpha1
            deltaAlpha = Alpha1 - Alpha2
        End If
    End Sub

    ''' <summary>
    ''' Copies all eleven public fields into a new instance; they are Doubles, so the copy shares no
    ''' state with the source.
    ''' </summary>
    Public Function Clone() As clsSOLRITO_Schnittwinkel
        Clone = New clsSOLRITO_Schnittwinkel
        Clone.deltaAlpha = deltaAlpha
        Clone.Alpha1 = Alpha1
        Clone.Alpha2 = Alpha2
        Clone.x1 = x1
        Clone.y1 = y1
        Clone.x2 = x2
        Clone.y2 = y2
        Clone.x01 = x01
        Clone.y01 = y01
        Clone.x02 = x02
        Clone.y02 = y02
    End Function

End Class
