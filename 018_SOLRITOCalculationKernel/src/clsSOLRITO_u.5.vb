' Computes correction values for a column and an opening and stores them on the opening object.
' Side sectors contribute straight-line lengths clipped to the opening's angle range, corner
' sectors contribute arc corrections, and edge columns contribute two circle parts. The entry
' methods pick the opening's plain or effective Schnittwinkel by Kennung and prepare class state
' by case: mSa/mSb, temporarily rescaled St.rx/St.ry, or mSektor, mBeta and mAlfa sector spans.
' They then call the sector or arc routines, and the arc branches write Öff.dui directly. The
' final group of functions measures how much of a segment lies in a wedge bounded by two lines,
' using line parameters t and sentinel values.
Option Explicit On
Option Strict On
Imports System.Math
Imports SellaVia.Math
Imports SellaVia.Math.EquationSolver2D
Imports ASFrame.Extensions

Partial Public Class clsSOLRITO_u

    ''' <summary>
    ''' Sums, over side sectors 1, 4, 7 and 10 whose mSektor flag is set, the length that the
    ''' opening's angle range Alpha1..Alpha2 cuts from the lines x = mSa, y = mSb, x = -mSa and y =
    ''' -mSb. Each sector is a wedge of width AlfaS or AlfaN centred on 0°, 90°, 180° or 270°. It
    ''' reads the class-level ST together with mSa and mSb, so those must be set before the call.
    ''' </summary>
    Private Function Get_deltaSektor(ByVal Öff As clsSOLRITO_Öffnung, ByVal Schnittwinkel As clsSOLRITO_Schnittwinkel, ByVal ls As Double) As Double
        Dim ErgWert As Double
        Dim u(4) As Double
        Dim PAbstand(1) As clsPoint
        Dim SX As Double
        Dim SY As Double
        Dim i As Integer
        Dim AlfaN As Double
        Dim AlfaS As Double
        Dim phiN(3) As Double
        Dim phiS(3) As Double

        For i = 0 To PAbstand.GetUpperBound(0)
            PAbstand(i) = New clsPoint  'Instanzieren
        Next

        ' u(0) must start at zero because the final loop adds into it; entries for sectors that
        ' are switched off or not cut stay zero and add nothing.
        For i = 0 To 3
            u(i) = 0
        Next

        'Es muss jeder Sektor einzeln betrachtet werden
        'Für die s-te Richtung wurden überstehende Seiten bereits mit der Umrechnung verrechnet.
        AlfaN = System.Math.Round(2 * Atan2((ST.d - ST.a1) / 2, ST.b / 2 + ls) * 180 / PI, 5)
        ' AlfaN, computed just before, and AlfaS are full wedge angles in degrees rounded to 5
        ' decimals: twice the angle whose tangent is half the uncovered column width over half the
        ' other width plus ls. Example ST.d = 40, ST.a1 = 20, ST.b = 40, ls = 10: Atan2(10, 30) =
        ' 18.435°, so AlfaN = 36.87° and sector 4 spans 71.565° to 108.435°.
        AlfaS = System.Math.Round(2 * Atan2((ST.b - ST.b1) / 2, ST.d / 2 + ls) * 180 / PI, 5) 'x-Richtung

        ' Sector 1 is written as 360 ± AlfaS/2 rather than 0 ± AlfaS/2, so both bounds stay
        ' positive and lie inside the 270..450 range tested below.
        phiS(0) = 360 - AlfaS / 2
        phiN(0) = 360 + AlfaS / 2

        phiS(1) = 90 - AlfaN / 2
        phiN(1) = 90 + AlfaN / 2

        phiS(2) = 180 - AlfaS / 2
        phiN(2) = 180 + AlfaS / 2

        phiS(3) = 270 - AlfaN / 2
        phiN(3) = 270 + AlfaN / 2

Select Case mFall
    Case "fall6", "fall7"
        SY = 0 'y
        SX = 0 'x
    Case "fall8"
        SY = ST.d 'y
        SX = ST.d 'x
    Case "fall10"
        SY = ST.d
        SX = ST.b
    Case "fall11"               'Umrechnung Sektor 1 und 4
        If PL.Rand_Links Or PL.Rand_Rechts Then
            SY = ST.d
            SX = ST.b
        Else
            SY = ST.d
            SX = ST.b
        End If
    Case Else
        SY = ST.d
        SX = ST.b
End Select

        'Sektor 1

        If mSektor(1) = True Then
            ' A sector contributes only when Schnitt_Schnittwinkel reports that its wedge and the
            ' opening's angles Alpha1/Alpha2 overlap.
            If Schnitt_Schnittwinkel(phiN(0), phiS(0), Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, False, False, 0) Then

                ' Both points lie on the vertical line x = mSa; point 0 becomes the upper and
                ' point 1 the lower end of the covered piece.
                PAbstand(0).X = mSa

                ' AlfaS is reused here as scratch: the y where the sector's upper edge phiN(0)
                ' meets the line.
                AlfaS = TanGrad(phiN(0)) * PAbstand(0).X

                ' Alpha1 is only used when it points into the right half (−90..90 or 270..450);
                ' its y is then clamped so it never rises above the sector edge, otherwise the
                ' edge itself is the end.
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, -90, 90, 270, 450) Then
                    PAbstand(0).Y = TanGrad(Schnittwinkel.Alpha1) * PAbstand(0).X
                    If PAbstand(0).Y > AlfaS Then PAbstand(0).Y = AlfaS
                Else
                    PAbstand(0).Y = AlfaS
                End If


                PAbstand(1).X = PAbstand(0).X

                ' AlfaN is reused for the y of the lower sector edge phiS(0), and the Alpha2 point
                ' is clamped so it never drops below it.
                AlfaN = TanGrad(phiS(0)) * PAbstand(1).X

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, -90, 90, 270, 450) Then
                    PAbstand(1).Y = TanGrad(Schnittwinkel.Alpha2) * PAbstand(1).X
                    If PAbstand(1).Y < AlfaN Then PAbstand(1).Y = AlfaN
                Else
                    PAbstand(1).Y = AlfaN
                End If
                ' u(1) is the vertical distance between the two clamped ends, so it cannot exceed
                ' the sector's own height on that line.
                u(1) = PAbstand(0).Y - PAbstand(1).Y 'N-Wert
            End If
        End If

        'Sektor 4

        If mSektor(4) = True Then
            If Schnitt_Schnittwinkel(phiN(1), phiS(1), Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, False, False, 0) Then

                ' Sector 4 works on the horizontal line y = mSb and measures in x; phiN(1) lies
                ' above 90°, so AlfaS becomes the left end and the Alpha1 point is clamped not to
                ' pass it.
                PAbstand(0).Y = mSb

                AlfaS = PAbstand(0).Y / TanGrad(phiN(1))

                ' Exactly 90° sets X to 0 instead of dividing by the tangent of 90°; angles
                ' outside 0..180 fall back to the sector edge.
                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 0, 180, 0, 0) Then
                    If Not Schnittwinkel.Alpha1 = 90 Then
                        PAbstand(0).X = PAbstand(0).Y / TanGrad(Schnittwinkel.Alpha1)
                    Else
                        PAbstand(0).X = 0
                    End If
                    If PAbstand(0).X < AlfaS Then PAbstand(0).X = AlfaS
                Else
                    PAbstand(0).X = AlfaS
                End If

                PAbstand(1).Y = PAbstand(0).Y

                AlfaN = PAbstand(1).Y / TanGrad(phiS(1))

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 0, 180, 0, 0) Then
                    If Not Schnittwinkel.Alpha2 = 90 Then
                        PAbstand(1).X = PAbstand(1).Y / TanGrad(Schnittwinkel.Alpha2)
                    Else
                        PAbstand(1).X = 0
                    End If
                    If PAbstand(1).X > AlfaN Then PAbstand(1).X = AlfaN
                Else
                    PAbstand(1).X = AlfaN
                End If

                ' Right end minus left end, so u(2) is the covered width of the line y = mSb
                ' within the sector.
                u(2) = PAbstand(1).X - PAbstand(0).X 'O-Wert
            End If
        End If

        'Sektor 7

        If mSektor(7) = True Then
            If Schnitt_Schnittwinkel(phiN(2), phiS(2), Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, False, False, 0) Then

                ' Sector 7 mirrors sector 1 on x = −mSa; with x negative, edge phiS(2) gives the
                ' upper y and phiN(2) the lower y, so Alpha2 and Alpha1 swap roles compared with
                ' sector 1.
                PAbstand(0).X = -mSa

                AlfaN = TanGrad(phiS(2)) * PAbstand(0).X

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 90, 270, 0, 0) Then
                    PAbstand(0).Y = TanGrad(Schnittwinkel.Alpha2) * PAbstand(0).X
                    If PAbstand(0).Y > AlfaN Then PAbstand(0).Y = AlfaN
                Else
                    PAbstand(0).Y = AlfaN
                End If

                PAbstand(1).X = PAbstand(0).X

                AlfaS = TanGrad(phiN(2)) * PAbstand(1).X

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 90, 270, 0, 0) Then
                    PAbstand(1).Y = TanGrad(Schnittwinkel.Alpha1) * PAbstand(1).X
                    If PAbstand(1).Y < AlfaS Then PAbstand(1).Y = AlfaS
                Else
                    PAbstand(1).Y = AlfaS
                End If
                u(3) = PAbstand(0).Y - PAbstand(1).Y 'S-Wert
            End If
        End If

        'Sektor 10

        If mSektor(10) = True Then
            If Schnitt_Schnittwinkel(phiN(3), phiS(3), Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, False, False, 0) Then

                ' Sector 10 mirrors sector 4 on y = −mSb: phiS(3) now gives the left end and
                ' phiN(3) the right end, and 270° is handled as 90° is above.
                PAbstand(0).Y = -mSb

                AlfaN = PAbstand(0).Y / TanGrad(phiS(3))

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha2, 180, 360, 0, 0) Then
                    If Not Schnittwinkel.Alpha2 = 270 Then
                        PAbstand(0).X = PAbstand(0).Y / TanGrad(Schnittwinkel.Alpha2)
                    Else
                        PAbstand(0).X = 0
                    End If
                    If PAbstand(0).X < AlfaN Then PAbstand(0).X = AlfaN
                Else
                    PAbstand(0).X = AlfaN
                End If

                PAbstand(1).Y = PAbstand(0).Y

                AlfaS = PAbstand(1).Y / TanGrad(phiN(3))

                If IsWinkel_im_Bereich(Schnittwinkel.Alpha1, 180, 360, 0, 0) Then
                    If Not Schnittwinkel.Alpha1 = 270 Then
                        PAbstand(1).X = PAbstand(1).Y / TanGrad(Schnittwinkel.Alpha1)
                    Else
                        PAbstand(1).X = 0
                    End If
                    If PAbstand(1).X > AlfaS Then PAbstand(1).X = AlfaS
                Else
                    PAbstand(1).X = AlfaS
                End If


                u(4) = PAbstand(1).X - PAbstand(0).X 'W-Wert

            End If
        End If

        'Berechnung des gesamten Korrekturwertes u
        For i = 1 To 4
                ' u(0) ends as the sum of the side-sector lengths only.
                u(0) = u(0) + u(i)
        Next

        'Bereinigung des Korrekturwertes
        ErgWert = u(0)
        Get_deltaSektor = ErgWert
    End Function

    ''' <summary>
    ''' Adds up the arc corrections Get_Bogen_delta_ui returns for corner sectors 2, 3, 5, 6, 8, 9,
    ''' 11 and 12 and overwrites Öff.dui with the total. Each neighbouring pair shares a centre
    ''' offset built from ±SY/2 and ±SX/2, a mode of 1 or 2 and a base angle of 0, 180 or 360. The
    ''' difference mG1(i) − mG2(i) is passed alongside both bounds.
    ''' </summary>
    Private Sub Get_CircleSektor_ui(ByVal Öff As clsSOLRITO_Öffnung, ByVal Schnittwinkel As clsSOLRITO_Schnittwinkel, ByVal ls As Double)
        '-------------------------------------------------------------------------------------------------
        'Für Zuluftöffnung
        'p is the length of the Öffnung
        'q is the width of the Öffnung
        'ls is the length of slit
        'In the case cutting point of Öffnung and the hole I need to write my own formula to determine J[i]
        'why:
        'because the formula for deltanAlfanG3 doesn't apply (in the case sektor overlap onto the hole => segment)
        '-------------------------------------------------------------------------------------------------

        Dim u(12) As Double
        Dim PAbstand(1) As clsPoint
        Dim SX As Double
        Dim SY As Double
        Dim i As Byte

        For i = 0 To 12
            u(i) = 0
        Next

' fall6/fall7 centre every arc at the origin; fall10 offsets only along SY by half of d − b (d =
' 60, b = 40 gives ±10 and 0). fall11 puts that difference on SY at a left or right slab edge and
' on SX otherwise.
Select Case mFall
    Case "fall6", "fall7"
        SY = 0
        SX = 0
    Case "fall8"
        SY = ST.d
        SX = ST.d
    Case "fall10"
        SY = ST.d - ST.b
        SX = 0
    Case "fall11"
        If PL.Rand_Links Or PL.Rand_Rechts Then
            SY = ST.d - ST.b
            SX = 0
        Else
            SY = 0
            SX = ST.d - ST.b
        End If
    Case Else
        SY = ST.d
        SX = ST.b
End Select

        ' Sign pattern of the (SY/2, SX/2) offsets: sectors 2/3 use (+,+), 5/6 (−,+), 8/9 (−,−)
        ' and 11/12 (+,−).
        u(2) = Get_Bogen_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(2) - mG2(2), mG1(2), mG2(2), 1, SY / 2, SX / 2, 0, ls)
        u(3) = Get_Bogen_delta_ui(3, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(3) - mG2(3), mG1(3), mG2(3), 1, SY / 2, SX / 2, 0, ls)

        'find value of delta u[5] BIS Delta u [11]
        u(5) = Get_Bogen_delta_ui(5, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(5) - mG2(5), mG1(5), mG2(5), 2, -SY / 2, SX / 2, 180, ls)
        u(6) = Get_Bogen_delta_ui(6, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(6) - mG2(6), mG1(6), mG2(6), 2, -SY / 2, SX / 2, 180, ls)

        u(8) = Get_Bogen_delta_ui(8, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(8) - mG2(8), mG1(8), mG2(8), 2, -SY / 2, -SX / 2, 180, ls)
        u(9) = Get_Bogen_delta_ui(9, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(9) - mG2(9), mG1(9), mG2(9), 2, -SY / 2, -SX / 2, 180, ls)

        u(11) = Get_Bogen_delta_ui(11, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(11) - mG2(11), mG1(11), mG2(11), 1, SY / 2, -SX / 2, 360, ls)
        u(12) = Get_Bogen_delta_ui(12, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, mG1(12) - mG2(12), mG1(12), mG2(12), 1, SY / 2, -SX / 2, 360, ls)

        'Bereinigung der Korrekturwerte
        For i = 1 To 12
            ' Side sectors 1, 4, 7 and 10 are never filled here, so they add zero and only the
            ' corner arcs are summed.
            u(0) = u(0) + u(i)
        Next

        Öff.dui = u(0)
    End Sub
    ''' <summary>
    ''' For the free-column cases, it sets mSa/mSb to half of the column side plus hm (d = 40, hm =
    ''' 20 gives 30) and lets Get_Sektor_ui work with ls = hm/2. Edge-column cases fall5–fall7 add
    ''' two Get_Kreis_delta_ui parts into Öff.dui. In both cases it then derives Öff.dAlfaA. The St
    ''' and PL parameters shadow the class-level ST and PL, because VB names ignore case.
    ''' </summary>
    Private Sub Get_delta_ui_ZUL(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte)
        'Du soll der Traggliedabschnitt entsprechend §11(4) < 50cm sein
        '§11(4):"Die Tragglieder dürfen zwischen Öffnugnsrand und Plattenrand, der Schnitt mit der äußeren Begrenzungslinie der wirksamen Fläche  X D sein, im Grundriss nicht mehr als 50% der Stützenabmessung d  M betragen sow

        Dim delta_uS As Double
        Dim delta_ui(2) As Double
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel

        ' Kennung must be 1 or 2; any other value leaves Schnittwinkel as Nothing before its
        ' members are read below.
        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select

        ' Other mFall values change neither mSa/mSb nor Öff.dui in this method.
        Select Case mFall
            Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                ' fall8 uses d for both half-widths; the other free cases use d for mSa and b for
                ' mSb.
                If mFall = "fall8" Then
                    mSa = (St.d + PL.hm) / 2
                    mSb = (St.d + PL.hm) / 2
                Else
                    mSa = (St.d + PL.hm) / 2
                    mSb = (St.b + PL.hm) / 2
                End If
                Get_Sektor_ui(Öff, Schnittwinkel, PL.hm / 2)
            Case "fall5", "fall6", "fall7"    'bei Stütze am Rand
                delta_ui(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, PL.hm / 2)
                delta_ui(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, PL.hm / 2)
                delta_ui(0) = delta_ui(1) + delta_ui(2)
                Öff.dui = delta_ui(0)
        End Select

        ' Only when the opening's angles overlap the range mWhS_E..mWhS_A is delta_uS taken off
        ' deltaAlpha to give dAlfaA; otherwise the full deltaAlpha is kept. delta_uS starts at 0
        ' in this method.
        If Schnitt_Schnittwinkel(mWhS_E, mWhS_A, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, False, False, delta_uS) Then
            'Winkelbereich ist eingeschränkt (0-90)
            Öff.dAlfaA = Schnittwinkel.deltaAlpha - delta_uS
        Else
            Öff.dAlfaA = Schnittwinkel.deltaAlpha
        End If

    End Sub
    ''' <summary>
    ''' Saves St.rx and St.ry, rescales them or sets up edge sectors according to St.Fall (not
    ''' mFall), and computes Öff.dui from sector or arc corrections with ls 0. It restores rx and ry
    ''' at the end, so the scaled values are seen only by the calls made in between.
    ''' </summary>
    Private Sub Get_delta_u0_BS(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim rx, ry As Double
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel
        Dim delta_ui(2) As Double

        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select

        ' Original values kept for the restore at the end of the method.
        rx = St.rx
        ry = St.ry

Select Case St.Fall
    Case "fall2" '2 getrennte freie Ränder an 1 Stützenseite
        ' fall2 scales ry by d/(12·hm), capped at d/2: d = 40, ry = 60, hm = 20 gives 40·60/240 =
        ' 10.
        St.ry = St.d * St.ry / (12 * PL.hm)
        If St.ry > St.d / 2 Then St.ry = St.d / 2
    Case "fall3" '2 getrennte freie Ränder an 1 Stützenseite
        St.rx = St.b * St.rx / (12 * PL.hm)
        If St.rx > St.b / 2 Then St.rx = St.b / 2
    Case "fall4"
        ' fall4 uses 6·hm instead of 12·hm and caps each value at the full side d or b rather than
        ' half of it.
        St.ry = St.d * St.ry / (6 * PL.hm)
        If St.ry > St.d Then St.ry = St.d
        St.rx = St.b * St.rx / (6 * PL.hm)
        If St.rx > St.b Then St.rx = St.b
    Case "fall5"
        SetValue_BS8110SOLRITO(St, PL, 0, affin)
    Case "fall6" 'B-St, A-'B
        ' fall6 (one free edge): mBeta(1) first becomes a degree angle from ry capped at 90, then
        ' 2·(90 − it), and mBeta(2) is the rest of the circle. Example d = 40, ry = 0:
        ' 20/31.416·90 = 57.30, so mBeta(1) = 65.41 and mBeta(2) = 294.59.
        mSektor(1) = True
        mSektor(2) = True
        mBeta(1) = ((PI / 2 - 1) * St.d * St.ry / (12 * PL.hm) + St.d / 2) / (PI / 4 * St.d) * 90
        If mBeta(1) > 90 Then mBeta(1) = 90
        mBeta(1) = 2 * (90 - mBeta(1))
        mBeta(2) = 360 - mBeta(1)
        ' mBeta(3) is the start angle, turned according to the free edge; if none of the four edge
        ' flags is set it keeps its earlier value.
        If PL.Rand_Oben = True Then
            mBeta(3) = 90 + mBeta(1) / 2
        ElseIf PL.Rand_Links = True Then
            mBeta(3) = 180 + mBeta(1) / 2
        ElseIf PL.Rand_Unten = True Then
            mBeta(3) = 270 + mBeta(1) / 2
        ElseIf PL.Rand_Rechts = True Then
            mBeta(3) = 0 + mBeta(1) / 2
        End If

        ' Sector 1 spans mAlfa(1) degrees from mAlfa_A(1); an end past 360 moves the overflow into
        ' sector 2 as 0..overflow. With Rand_Oben and the values above: start 122.70, end 417.30,
        ' so sector 2 gets 57.30 and sector 1 shrinks to 237.30 ending at 360.
        mAlfa(1) = mBeta(2)
        mAlfa_A(1) = mBeta(3)
        mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

        Dim i As Byte
        If mAlfa_E(1) > 360 Then
            mAlfa(2) = mAlfa_E(1) - 360
            mAlfa_A(2) = 0
            mAlfa_E(2) = mAlfa(2)
            mAlfa(1) = mAlfa(1) - mAlfa(2)
            mAlfa_E(1) = 360
            i = 3
        Else
            i = 2
        End If
        'keiner der Sektoren S[2] bis S [12 "in diesem Fall" soll auch berücksichtigt sein
        'für alle drei Operationen S.[2] bis S[12] = False
        For i = i To 12
            ' i starts at 3 after a split and at 2 otherwise, so sector 2, set True above, is
            ' switched off again when nothing overflowed; sectors 3 to 12 end up off in both
            ' cases.
            mSektor(i) = False
        Next i
    Case "fall7" 'B-St, 2 seite -B
        mSektor(1) = True
        mSektor(2) = True
        ' fall7 (corner column): mBeta(1) comes from ry and mBeta(2) from rx, each capped at 135.
        ' Example d = 40, rx = ry = 0: 20/47.12·135 = 57.30 for each.
        mBeta(1) = ((3 * PI / 4 - 1) * St.d * St.ry / (12 * PL.hm) + St.d / 2) / (3 * PI / 8 * St.d) * 135
        mBeta(2) = ((3 * PI / 4 - 1) * St.d * St.rx / (12 * PL.hm) + St.d / 2) / (3 * PI / 8 * St.d) * 135
        If mBeta(1) > 135 Then mBeta(1) = 135
        If mBeta(2) > 135 Then mBeta(2) = 135
        ' The start angle is taken from the capped per-edge values, so it has to be set before
        ' mBeta(1) and mBeta(2) are overwritten below.
        If PL.Rand_Oben = True Then
            If PL.Rand_Links = True Then
                mBeta(3) = 270 - mBeta(2)
            Else
                mBeta(3) = 180 - mBeta(1)
            End If
        Else
            If PL.Rand_Links = True Then
                mBeta(3) = 360 - mBeta(1)
            Else
                mBeta(3) = 450 - mBeta(2)
            End If
        End If
        ' In the example, mBeta(1) becomes 360 − (57.30 + 57.30 + 90) = 155.41 and mBeta(2) =
        ' 204.59. With Oben and Links the start is 212.70 and the end 417.30, so 57.30 is split
        ' off into sector 2.
        mBeta(1) = 360 - (mBeta(1) + mBeta(2) + 90)
        mBeta(2) = 360 - mBeta(1)

        mAlfa(1) = mBeta(2)
        mAlfa_A(1) = mBeta(3)
        mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

        Dim i As Byte
        If mAlfa_E(1) > 360 Then
            mAlfa(2) = mAlfa_E(1) - 360
            mAlfa_A(2) = 0
            mAlfa_E(2) = mAlfa(2)
            mAlfa(1) = mAlfa(1) - mAlfa(2)
            mAlfa_E(1) = 360
            i = 3
        Else
            i = 2
        End If
        'keiner der Sektoren S[2] bis S [12 "in diesem Fall" soll auch berücksichtigt sein
        'für alle drei Operationen S.[2] bis S[12] = False
        For i = i To 12
            mSektor(i) = False
        Next i
End Select


Select Case St.Fall
    Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9" 'freies Ecke
        ' SetValue_BS8110 runs before Get_Sektor_ui, both with ls 0, while St.rx and St.ry still
        ' hold the rescaled values.
        SetValue_BS8110(St, PL, 0, affin)
        Get_Sektor_ui(Öff, Schnittwinkel, 0)
    Case "fall5", "fall6", "fall7"    'bei Stütze am Rand
        ' fall5 reaches this branch after SetValue_BS8110SOLRITO above; fall6/fall7 use the sector
        ' spans set up there.
        delta_ui(1) = Get_Kreis_delta_ui(1, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, 0)
        delta_ui(2) = Get_Kreis_delta_ui(2, Schnittwinkel.Alpha1, Schnittwinkel.Alpha2, 0)
        delta_ui(0) = delta_ui(1) + delta_ui(2)
        Öff.dui = delta_ui(0)
End Select

        'Sicherheitshalber zuerückstellen
        St.rx = rx
        ' Restoring the saved values means the rescaling above does not persist past this call.
        St.ry = ry
    End Sub
    ''' <summary>
    ''' Follows the same order as the free-column branch of Get_delta_u0_BS, SetValue_BS8110 and
    ''' then Get_Sektor_ui, but with the caller's ls and without changing rx/ry. Kennung must be 1
    ''' or 2, or Schnittwinkel stays Nothing.
    ''' </summary>
    Private Sub Get_delta_ui_BS8110(ByVal Kennung As Byte, ByVal Öff As clsSOLRITO_Öffnung, ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)
        Dim Schnittwinkel As clsSOLRITO_Schnittwinkel

        Select Case Kennung
            Case 1
                Schnittwinkel = Öff.Schnittwinkel
            Case 2
                Schnittwinkel = Öff.effSchnittwinkel
        End Select

        SetValue_BS8110(St, PL, ls, affin)
        Get_Sektor_ui(Öff, Schnittwinkel, ls)
    End Sub

    ''' <summary>
    ''' Solves p − s = X·(p1E − s) + Y·(p2E − s), passing the X row and the Y row to
    ''' EquationSolver2D. It returns True only for a unique solution with both coefficients ≥ 0, so
    ''' p lies in the wedge at s between the two directions. Example s = (0,0), p1E = (1,0), p2E =
    ''' (0,1): p = (2,3) gives 2, 3 → True; p = (−1,1) gives −1 → False; parallel directions give no
    ''' unique solution → False.
    ''' </summary>
    Private Function PointOnPlane2D(p As PointD, s As PointD, p1E As PointD, p2E As PointD) As Boolean
        Dim LE As New EquationSolver2D(p1E.X - s.X, p2E.X - s.X, p.X - s.X, p1E.Y - s.Y, p2E.Y - s.Y, p.Y - s.Y)
        If LE.SolutionStatus = EquationSolver2D.Status.OneSolution Then
            If LE.X >= 0 And LE.Y >= 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the length of segment PA1–PE1 lying inside the wedge at PA2 spanned towards PE2 and
    ''' PE3, with its sides taken as the lines PA2–PE2 and PA3–PE3. Endpoint membership comes from
    ''' PointOnPlane2D and the crossings from Geo.CutLines. Each crossing has a parameter along its
    ''' side line (t_Cut_*) and one along the segment (t_PA1AndPE1 for the second line, t_PA1AndPE2
    ''' for the third).
    ''' </summary>
    Private Function getCutSectionLength(PA1 As PointD, PE1 As PointD, PA2 As PointD, PE2 As PointD, PA3 As PointD, PE3 As PointD) As Double
        'ab hier mit pt-Wert
        'There are 3 Situtations:
        'PA1 und PE1 provide the cutting part/section between first and second line
        'PA1 und PE1 provide another cutting part/section between first and third line
        'PA1 und PE1 provide nothing, cutting point exist neither between first and second nor between first and third line
        Dim PA1sInPA2sPE2_PE3sPlane As Boolean = PointOnPlane2D(PA1, PA2, PE2, PE3)
        Dim PE1sInPA2sPE2_PE3sPlane As Boolean = PointOnPlane2D(PE1, PA2, PE2, PE3)
        Dim pt_RSCut_firstAndSecondLine As PointD = Geo.CutLines(PA1, PE1, PA2, PE2)
        Dim pt_RSCut_firstAndThirdLine As PointD = Geo.CutLines(PA1, PE1, PA3, PE3)
        Dim t_Cut_firstAndSecondLine As Double
        Dim t_Cut_firstAndThirdLine As Double
        Dim GettedCutSectionLength As Double
        Dim t_PA1AndPE1 As Double
        Dim t_PA1AndPE2 As Double
        ' −1000000 marks a missing crossing, so the "t > 0" tests below fail for that line.
        If pt_RSCut_firstAndSecondLine Is Nothing Then
            t_Cut_firstAndSecondLine = -1000000
        Else
            t_Cut_firstAndSecondLine = detFactorT(pt_RSCut_firstAndSecondLine, PA2, PE2).Value
        End If
        If pt_RSCut_firstAndThirdLine Is Nothing Then
            t_Cut_firstAndThirdLine = -1000000
        Else
            t_Cut_firstAndThirdLine = detFactorT(pt_RSCut_firstAndThirdLine, PA3, PE3).Value
        End If
        ' With no crossing, the segment parameter becomes the ±100 sentinel from
        ' detFactorTNeg_parallel, which lies outside 0..1 and so fails the "within segment" tests.
        If pt_RSCut_firstAndSecondLine Is Nothing Then
            t_PA1AndPE1 = detFactorTNeg_parallel(PA1, PE1, PA2, PE2)
        Else
            t_PA1AndPE1 = detFactorT(pt_RSCut_firstAndSecondLine, PA1, PE1).Value
        End If
        If pt_RSCut_firstAndThirdLine Is Nothing Then
            t_PA1AndPE2 = detFactorTNeg_parallel(PA1, PE1, PA3, PE3)
        Else
            t_PA1AndPE2 = detFactorT(pt_RSCut_firstAndThirdLine, PA1, PE1).Value
        End If
        ' Example wedge PA2 = (0,0), PE2 = (1,0), PE3 = (0,1), segment (1,1)–(1,−1). PA1 is inside
        ' and PE1 outside. The cut with the x-axis is (1,0) at t = 1 on the side and 0.5 on the
        ' segment, so the length is 1.
        If PA1sInPA2sPE2_PE3sPlane Then 'Wenn ein PA1 innerhalb von Ebene liegt, d.h. auf der Linie liegt

            If PE1sInPA2sPE2_PE3sPlane Then ' auch PA2 liegt innerhalb von Ebene Seite liegend D.h. das Ergebnis ist gleich dem Abstand zwischen PA1 und PE1
                GettedCutSectionLength = Geo.Distance(PA1, PE1)
            Else    ' PE1 liegt außerhalb der Ebene

                If t_Cut_firstAndSecondLine > 0 And t_PA1AndPE1 > 0 And t_PA1AndPE1 <= 1 Then
                    GettedCutSectionLength = Geo.Distance(PA1, pt_RSCut_firstAndSecondLine)
                ElseIf t_Cut_firstAndThirdLine > 0 And t_PA1AndPE2 > 0 And t_PA1AndPE2 <= 1 Then
                    GettedCutSectionLength = Geo.Distance(PA1, pt_RSCut_firstAndThirdLine)
                ElseIf t_Cut_firstAndSecondLine < 0 And t_PA1AndPE1 > 1 Then
                    GettedCutSectionLength = Geo.Distance(PA1, pt_RSCut_firstAndThirdLine)
                ElseIf t_Cut_firstAndSecondLine = 0 And t_Cut_firstAndThirdLine = 0 Then
                    GettedCutSectionLength = Geo.Distance(PA1, pt_RSCut_firstAndThirdLine)
                Else
                    GettedCutSectionLength = 0
                End If

            End If
        ElseIf PE1sInPA2sPE2_PE3sPlane Then 'wenn ein PE1 innerhalb von Ebene liegt, d.h. auf der Linie liegt aber PA1 nicht

            'PA1sInPA2sPE2_PE3sPlane ist automatisch False
            If t_Cut_firstAndSecondLine > 0 And t_PA1AndPE1 > 0 And t_PA1AndPE1 <= 1 Then 'wenn hier end nicht included, dann suchen nach zweitem Schnittpunkt
                ' Mirror of the branch above measured from PE1; here a second-line crossing behind
                ' its start and before PA1 (t < 0) falls back to the third line's crossing.
                GettedCutSectionLength = Geo.Distance(PE1, pt_RSCut_firstAndSecondLine)
            ElseIf t_Cut_firstAndThirdLine > 0 And t_PA1AndPE2 > 0 And t_PA1AndPE2 <= 1 Then
                GettedCutSectionLength = Geo.Distance(PE1, pt_RSCut_firstAndThirdLine)
            ElseIf t_Cut_firstAndSecondLine < 0 And t_PA1AndPE1 < 0 Then
                GettedCutSectionLength = Geo.Distance(PE1, pt_RSCut_firstAndThirdLine)
            ElseIf t_Cut_firstAndSecondLine = 0 And t_Cut_firstAndThirdLine = 0 Then
                GettedCutSectionLength = Geo.Distance(PE1, pt_RSCut_firstAndThirdLine)
            Else
                GettedCutSectionLength = 0
            End If
        Else ' wenn kein Punkt innerhalb von Plane liegt

            ' With both ends outside, a piece is covered when the segment crosses both sides ahead
            ' of their start and between its ends; the distance between the crossings is then the
            ' length. The next test takes the whole segment when both segment parameters are equal
            ' (for example the same parallel sentinel) and exactly one side crossing lies at or
            ' past its start.
            If t_Cut_firstAndSecondLine > 0 And t_PA1AndPE1 > 0 And t_PA1AndPE1 <= 1 And t_Cut_firstAndThirdLine > 0 And t_PA1AndPE2 > 0 And t_PA1AndPE2 <= 1 Then
                'existieren zwei verschiedene Schnittpunkte, d.h. Abstand zwischen den beide Schnittpunkten beschreibt Durchdringungsbereich
                GettedCutSectionLength = Geo.Distance(pt_RSCut_firstAndThirdLine, pt_RSCut_firstAndSecondLine)
            ElseIf t_PA1AndPE1 = t_PA1AndPE2 And ((t_Cut_firstAndSecondLine >= 0 And t_Cut_firstAndThirdLine < 0) Or (t_Cut_firstAndSecondLine < 0 And t_Cut_firstAndThirdLine >= 0)) Then
                'existiert kein Schnittpunkt, d.h. Abstand zwischen PA1 und PE1 oder Zwischenabstand zwischen PE1 und PA1 beschreibt Durchdringungsbereich
                GettedCutSectionLength = Geo.Distance(PA1, PE1)
            Else
                ' Zero is returned whenever none of the tests above finds a covered piece.
                GettedCutSectionLength = 0
            End If
        End If
        Return GettedCutSectionLength
    End Function


    ''' <summary>
    ''' Projects both ends of the other line onto the base line PA–PE and returns −100 when its end
    ''' projects further along than its start, otherwise 100. Example base (0,0)–(1,0), other line
    ''' (0,1)–(2,1): projections 0 and 2 give −100.
    ''' </summary>
    Private Function detFactorTNeg_parallel(PA_RSLine As PointD, PE_RSLine As PointD, PA_ParLine As PointD, PE_ParLine As PointD) As Double
        Dim detFactorT_PA_ParLine_B As Double = detFactorT_LotFromAnotherPointOnThisLine(PA_ParLine, PA_RSLine, PE_RSLine)
        Dim detFactorT_PE_ParLine_B As Double = detFactorT_LotFromAnotherPointOnThisLine(PE_ParLine, PA_RSLine, PE_RSLine)
        Dim Result As Double
        If detFactorT_PE_ParLine_B > detFactorT_PA_ParLine_B Then Result = -100 Else Result = 100 'Damit eine Grenze zu hohe Wert definiert werden kann, wenn Basislinie mit Parallellinie zusammen fällt, also gleiche Wert
        Return Result
    End Function

    ''' <summary>
    ''' Returns t with PResult = PA + t·(PE − PA), comparing coordinate differences against a
    ''' tolerance of 0.00001. Example PA = (0,0), PE = (2,4): PResult (1,2) gives 0.5, while (1,3)
    ''' gives tX 0.5 and tY 0.75 and so returns Nothing.
    ''' </summary>
    Private Function detFactorT(PResult As PointD, PA As PointD, PE As PointD) As Double?
        Dim tX As Double
        Dim tY As Double

        If (PResult.X - PA.X < -0.00001 Or PResult.X - PA.X > 0.00001) And (PE.X - PA.X < -0.00001 Or PE.X - PA.X > 0.00001) Then
            tX = (PResult.X - PA.X) / (PE.X - PA.X)
        Else
            ' A point equal to PA within tolerance gives t = 0; otherwise, when the X differences
            ' are too small, t comes from Y alone.
            If Abs(PResult.X - PA.X) <= 0.00001 And Abs(PResult.Y - PA.Y) <= 0.00001 Then Return 0
            Return ((PResult.Y - PA.Y) / (PE.Y - PA.Y))
        End If

        If (PResult.Y - PA.Y < -0.00001 Or PResult.Y - PA.Y > 0.00001) And (PE.Y - PA.Y < -0.00001 Or PE.Y - PA.Y > 0.00001) Then
            tY = (PResult.Y - PA.Y) / (PE.Y - PA.Y)
        Else
            ' When the Y differences are too small, the X ratio is taken without a cross-check.
            Return tX
        End If

        ' Both ratios must agree within tolerance; otherwise the point is not on the line and
        ' Nothing is returned.
        If Abs(tX - tY) < 0.00001 Then
            Return tX
        Else
            'Kein Schnittpunkt
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Parameter of the perpendicular foot of AnotherPoint on line PA–PE: dot(PE − PA, P − PA)/|PE
    ''' − PA|². Example PA = (0,0), PE = (4,0), P = (1,3) gives 4/16 = 0.25; PA equal to PE gives
    ''' 0/0 = NaN.
    ''' </summary>
    Private Function detFactorT_LotFromAnotherPointOnThisLine(AnotherPoint As PointD, PA As PointD, PE As PointD) As Double
        Dim Numerator As Double = (PE.X - PA.X) * (AnotherPoint.X - PA.X) + (PE.Y - PA.Y) * (AnotherPoint.Y - PA.Y)
        Dim Denominator As Double = Pow((PE.X - PA.X), 2) + Pow((PE.Y - PA.Y), 2)
        Dim Result As Double = Numerator / Denominator
        Return Result
    End Function

End Class
