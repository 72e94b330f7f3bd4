' Builds twelve angular sectors around a column St in plate PL, at distance ls from the column, in
' the shared fields of clsSOLRITO_u. Each sector has a start angle (mAlfa_A), an end angle
' (mAlfa_E), a width (mAlfa) and an active flag (mSektor), and mAlfa(0) holds the sum of the
' widths. The case name St.Fall chooses the half-extents mSa and mSb and the edge distances d and
' e. The sectors are first laid out as one closed chain. With affin = False the method then only
' adjusts sector 1 or makes a single full circle, and returns. With affin = True it switches off
' the sectors cut away by the plate edges flagged in PL, moves the boundaries next to each edge,
' recomputes the widths and stores the angular range of the switched-off part in mWhS_A and
' mWhS_E.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Composition
Imports System.Runtime.InteropServices
Imports SellaVia.Common.FrameClasses
Imports SellaVia.Common.Interfaces
Imports SellaVia.Common.ProtocolWriter
Imports SellaVia.Common.SharedClasses
Imports SellaVia.Common.Structures
Imports SellaVia.Common.Subs
Imports SellaVia.Measurement.Contracts
Imports SellaVia.TestWriter.Contracts
Imports SOLRITO.Contracts

Partial Public Class clsSOLRITO_u

    ''' <summary>
    ''' Needs indices 1 to 12 in mAlfa_A, mAlfa_E, mAlfa and mSektor, and indices 1 to 4 in mBeta.
    ''' The reset loop also assumes the other three arrays are at least as long as mAlfa_A.
    ''' </summary>
    Private Sub SetValue_BS8110SOLRITO(ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim a As Integer
        ' h and m are half of St.d and half of St.b, and the sector widths are built from them. d
        ' and e are the distances used to find where the figure meets a plate edge. b and c are
        ' reused as the corner offsets for each mBeta value.
        Dim b, c, d, e, h, m As Double

        ' Clears every index, including index 0, and marks all sectors active, so nothing carries
        ' over from an earlier call.
        For a = 0 To UBound(mAlfa_A)
            mAlfa_A(a) = 0
            mAlfa_E(a) = 0
            mAlfa(a) = 0
            mSektor(a) = True
        Next a

        mSa = St.d / 2 + ls
        h = St.d / 2
        m = St.b / 2

        ' fall5 and fall7 are symmetric: mSb equals mSa and m is set to h, so both axes use St.d.
        ' d and e add rx and ry to the half-dimension.
        Select Case St.Fall
            Case "fall5", "fall7"
                mSb = mSa
                d = St.d / 2 + St.rx
                e = St.d / 2 + St.ry
                m = h

            Case "fall6"
                mSb = mSa
                d = St.d / 2 + St.ry
                e = d

            ' fall8 uses St.d/2 for d, e, h and m with no rx or ry, while ls still enlarges mSa
            ' and mSb.
            Case "fall8"
                mSb = mSa
                d = St.d / 2
                e = d
                h = d
                m = d

            ' For fall9, d comes from St.b when the top or bottom edge is flagged and from St.d
            ' otherwise.
            Case "fall9"
                mSb = St.b / 2 + ls
                If PL.Rand_Oben = True Or PL.Rand_Unten = True Then
                    d = St.b / 2
                Else
                    d = St.d / 2
                End If
                e = d

            ' fall1 to fall4, and any other name, use the full rectangle: mSb comes from St.b, and
            ' d and e add rx and ry.
            Case Else
                mSb = St.b / 2 + ls
                d = St.d / 2 + St.rx
                e = St.b / 2 + St.ry
        End Select

        ' Betawerte bestimmen

        mBeta(1) = 45
        ' All four mBeta values are 45, so each corner point lies at ls·cos45 and ls·sin45 beyond
        ' the corner (h, m).
        mBeta(2) = 45
        mBeta(3) = 45
        mBeta(4) = 45

        ' Alfawerte bestimmen
        Select Case St.Fall

            ' fall5 is not listed here, so its widths and boundary angles stay zero from the
            ' reset.
            Case "fall1", "fall2", "fall3", "fall4", "fall6", "fall7", "fall8", "fall9"
                ' Sector 1 is centred on 0 degrees, with a width of twice AtanGrad(mSa, m).
                mAlfa(1) = 2 * AtanGrad(mSa, m)
                b = ls * CosGrad(mBeta(1))
                c = ls * SinGrad(mBeta(1))
                ' Sector 2 runs from the edge of sector 1 to the direction of the corner point
                ' (h+b, m+c). Sector 3 takes the rest, so half of sector 1 plus sectors 2 and 3
                ' together equal AtanGrad(h, mSb).
                mAlfa(2) = AtanGrad(h + b, m + c) - mAlfa(1) / 2
                mAlfa(3) = AtanGrad(h, mSb) - mAlfa(1) / 2 - mAlfa(2)
                ' Sector 4 is the axis sector that the chain below centres on 90 degrees. Sectors
                ' 7 and 10 copy the widths of sectors 1 and 4.
                mAlfa(4) = 2 * AtanGrad(mSb, h)
                mAlfa(7) = mAlfa(1)
                b = ls * CosGrad(mBeta(2))
                c = ls * SinGrad(mBeta(2))
                ' In the mirrored quadrants the sector next to sectors 7 or 1 (6, 8 or 12) is
                ' computed first, because the corner construction measures from half of that axis
                ' sector.
                mAlfa(6) = AtanGrad(h + b, m + c) - mAlfa(7) / 2
                mAlfa(5) = AtanGrad(h, mSb) - mAlfa(7) / 2 - mAlfa(6)
                b = ls * CosGrad(mBeta(3))
                c = ls * SinGrad(mBeta(3))
                mAlfa(8) = AtanGrad(h + b, m + c) - mAlfa(7) / 2
                mAlfa(9) = AtanGrad(h, mSb) - mAlfa(7) / 2 - mAlfa(8)
                mAlfa(10) = mAlfa(4)
                b = ls * CosGrad(mBeta(4))
                c = ls * SinGrad(mBeta(4))
                mAlfa(12) = AtanGrad(h + b, m + c) - mAlfa(1) / 2
                mAlfa(11) = AtanGrad(h, mSb) - mAlfa(1) / 2 - mAlfa(12)
                mAlfa(0) = mAlfa(1)
                For a = 2 To 12
                    mAlfa(0) = mAlfa(0) + mAlfa(a)
                Next a

                'Sunklinien AlfaA, AlfaE bestimmen
                mAlfa_A(1) = -mAlfa(1) / 2
                ' Chains the sectors without gaps: each end is start plus width, and the next
                ' start is that end. For example, widths 40 and 15 give sector 1 from -20 to 20
                ' and sector 2 from 20 to 35.
                For a = 1 To 11
                    mAlfa_E(a) = mAlfa_A(a) + mAlfa(a)
                    mAlfa_A(a + 1) = mAlfa_E(a)
                Next a
                mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)

        End Select


        ' Without affin, no plate edge is considered and the sectors are only normalised.
        If affin = False Then

            ' Winkel ermitteln und in erste Quadrant umwandeln,
            ' siehe Handbuch Hebelarmdiagramme - Anlage 9
            Select Case St.Fall
                ' Moves sector 1 to straddle 360 degrees. This is the same shift the affin path
                ' applies further down, which the Exit Sub below skips.
                Case "fall1", "fall2", "fall3", "fall4"
                    mAlfa_A(1) = 360 - mAlfa(1) / 2
                    mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

                ' One full-circle sector from 0 to 360 and all other sectors off. mBeta is
                ' overwritten only to carry the values 0 and 360.
                Case "fall5", "fall6", "fall7"
                    mBeta(1) = 0
                    mBeta(2) = 360
                    mBeta(3) = 0
                    mAlfa(1) = mBeta(2)
                    mAlfa_A(1) = mBeta(3)
                    mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)
                    For a = 2 To 12
                        mSektor(a) = False
                    Next a

            End Select
            ' Leaves before the widths are recomputed and before mWhS_A and mWhS_E are reset, so
            ' both keep whatever values they had before.
            Exit Sub
        Else

            Select Case St.Fall
                ' fall1 has no edge, so the chain from above stays as it is.
                Case "fall1"
                Case "fall2"
                    If PL.Rand_Oben = True Then
                        For a = 2 To 6
                            mSektor(a) = False
                        Next a

                        ' The top edge cuts off sectors 2 to 6. Sector 1 now ends where the figure
                        ' meets the edge, at AtanGrad(mSa, e), and sector 7 starts at the mirrored
                        ' angle, 180 minus that value.
                        mAlfa_E(1) = AtanGrad(mSa, e)
                        mAlfa_A(7) = 180 - mAlfa_E(1)
                    Else
                        For a = 8 To 12
                            mSektor(a) = False
                        Next a

                        ' Bottom edge: sector 1 starts at minus AtanGrad(mSa, e), and sector 7
                        ' ends at 180 plus that value.
                        mAlfa_A(1) = -AtanGrad(mSa, e)
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    End If

                Case "fall3"
                    If PL.Rand_Links = True Then
                        For a = 5 To 9
                            mSektor(a) = False
                        Next a

                        ' Left edge: sector 4 ends at 180 - AtanGrad(d, mSb), and sector 10 starts
                        ' at the mirror of that angle about 180.
                        mAlfa_E(4) = 180 - AtanGrad(d, mSb)
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                    Else
                        For a = 1 To 3
                            mSektor(a) = False
                        Next a

                        For a = 11 To 12
                            mSektor(a) = False
                        Next a

                        mAlfa_A(4) = AtanGrad(d, mSb)
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If

                Case "fall4", "fall8"
                    ' A corner combines one vertical and one horizontal edge. Only the two sectors
                    ' on either side of the remaining quarter get new boundaries.
                    If PL.Rand_Oben = True Then
                        If PL.Rand_Links = True Then
                            For a = 2 To 9
                                mSektor(a) = False
                            Next a

                            mAlfa_E(1) = AtanGrad(mSa, e)
                            mAlfa_A(10) = 180 + AtanGrad(d, mSb)
                        Else
                            For a = 1 To 6
                                mSektor(a) = False
                            Next a

                            For a = 11 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(7) = 180 - AtanGrad(mSa, e)
                            mAlfa_E(10) = 360 - AtanGrad(d, mSb)
                        End If

                    Else
                        If PL.Rand_Links = True Then
                            For a = 5 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(1) = -AtanGrad(mSa, e)
                            mAlfa_E(4) = 180 - AtanGrad(d, mSb)
                        Else
                            For a = 1 To 3
                                mSektor(a) = False
                            Next a

                            For a = 8 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(4) = AtanGrad(d, mSb)
                            mAlfa_E(7) = 180 + AtanGrad(mSa, e)
                        End If
                    End If

                ' Unlike the non-affin path there is no Exit Sub, but the width recompute below
                ' skips fall5 and the mWhS cases do not list it, so mWhS_A and mWhS_E stay 0.
                Case "fall5"
                    mBeta(1) = 0
                    mBeta(2) = 360
                    mBeta(3) = 0
                    mAlfa(1) = mBeta(2)
                    mAlfa_A(1) = mBeta(3)
                    mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)
                    For a = 2 To 12
                        mSektor(a) = False
                    Next a

                ' fall6 also switches off the axis sector on the side facing the edge and replaces
                ' it with fixed 45-degree sectors beside it. Only the first flagged edge, in the
                ' order top, left, bottom, right, is used.
                Case "fall6"
                    If PL.Rand_Oben = True Then
                        For a = 2 To 6
                            mSektor(a) = False
                        Next a

                        mSektor(10) = False

                        mAlfa_A(1) = 0
                        mAlfa_E(1) = AtanGrad(mSa, e)
                        mAlfa_A(7) = 180 - mAlfa_E(1)
                        mAlfa_E(7) = 180

                        mAlfa_A(8) = 180
                        mAlfa_E(8) = 225

                        mAlfa_A(9) = 225
                        mAlfa_E(9) = 270

                        mAlfa_A(11) = 270
                        mAlfa_E(11) = 315

                        mAlfa_A(12) = 315
                        mAlfa_E(12) = 360
                    ElseIf PL.Rand_Links = True Then
                        For a = 5 To 9
                            mSektor(a) = False
                        Next a

                        mSektor(1) = False

                        mAlfa_A(2) = 0
                        mAlfa_E(2) = 45

                        mAlfa_A(3) = 45
                        mAlfa_E(3) = 90

                        mAlfa_A(4) = 90
                        mAlfa_E(4) = 180 - AtanGrad(d, mSb)
                        ' Sector 10 then runs from the mirrored edge angle, 180 + AtanGrad(d,
                        ' mSb), up to 270.
                        mAlfa_A(10) = 360 - mAlfa_E(4)

                        mAlfa_E(10) = 270

                        mAlfa_A(11) = 270
                        mAlfa_E(11) = 315

                        mAlfa_A(12) = 315
                        mAlfa_E(12) = 360
                    ElseIf PL.Rand_Unten = True Then
                        For a = 8 To 12
                            mSektor(a) = False
                        Next a
                        mSektor(4) = False

                        mAlfa_A(1) = -AtanGrad(mSa, e)
                        mAlfa_E(1) = 0

                        mAlfa_A(2) = 0
                        mAlfa_E(2) = 45

                        mAlfa_A(3) = 45
                        mAlfa_E(3) = 90

                        mAlfa_A(5) = 90
                        mAlfa_E(5) = 135

                        mAlfa_A(6) = 135
                        mAlfa_E(6) = 180

                        mAlfa_A(7) = 180
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    ElseIf PL.Rand_Rechts = True Then
                        For a = 1 To 3
                            mSektor(a) = False
                        Next a
                        For a = 11 To 12
                            mSektor(a) = False
                        Next a

                        mSektor(7) = False

                        mAlfa_A(4) = AtanGrad(d, mSb)
                        mAlfa_E(4) = 90
                        mAlfa_A(5) = 90
                        mAlfa_E(5) = 135
                        mAlfa_A(6) = 135
                        mAlfa_E(6) = 180

                        mAlfa_A(8) = 180
                        mAlfa_E(8) = 225

                        mAlfa_A(9) = 225
                        mAlfa_E(9) = 270

                        mAlfa_A(10) = 270
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If

                ' fall7 works like fall4 but also sets the fixed 45-degree sectors on the
                ' remaining side explicitly.
                Case "fall7"
                    If PL.Rand_Oben = True Then
                        If PL.Rand_Links = True Then
                            For a = 2 To 9
                                mSektor(a) = False
                            Next a

                            mAlfa_A(1) = 0
                            mAlfa_E(1) = AtanGrad(mSa, e)
                            mAlfa_A(10) = 180 + AtanGrad(d, mSb)
                            mAlfa_E(10) = 270

                            mAlfa_A(11) = 270
                            mAlfa_E(11) = 315

                            mAlfa_A(12) = 315
                            mAlfa_E(12) = 360
                        Else
                            For a = 1 To 6
                                mSektor(a) = False
                            Next a

                            For a = 11 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(7) = 180 - AtanGrad(mSa, e)
                            mAlfa_E(7) = 180

                            mAlfa_A(8) = 180
                            mAlfa_E(8) = 225

                            mAlfa_A(9) = 225
                            mAlfa_E(9) = 270

                            mAlfa_A(10) = 270
                            mAlfa_E(10) = 360 - AtanGrad(d, mSb)
                        End If
                    Else
                        If PL.Rand_Links = True Then
                            For a = 5 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(1) = -AtanGrad(mSa, e)
                            mAlfa_E(1) = 0

                            mAlfa_A(2) = 0
                            mAlfa_E(2) = 45

                            mAlfa_A(3) = 45
                            mAlfa_E(3) = 90

                            mAlfa_A(4) = 90
                            mAlfa_E(4) = 180 - AtanGrad(d, mSb)
                        Else
                            For a = 1 To 3
                                mSektor(a) = False
                            Next a

                            For a = 8 To 12
                                mSektor(a) = False
                            Next a

                            mAlfa_A(4) = AtanGrad(d, mSb)
                            mAlfa_E(4) = 90

                            mAlfa_A(5) = 90
                            mAlfa_E(5) = 135

                            mAlfa_A(6) = 135
                            mAlfa_E(6) = 180

                            mAlfa_A(7) = 180
                            mAlfa_E(7) = 180 + AtanGrad(mSa, e)
                        End If
                    End If

                ' As in fall6, only the first flagged edge is handled. The boundary rules match
                ' fall2 and fall3.
                Case "fall9"
                    If PL.Rand_Oben = True Then
                        For a = 2 To 6
                            mSektor(a) = False
                        Next a

                        mAlfa_E(1) = AtanGrad(mSa, e)
                        mAlfa_A(7) = 180 - mAlfa_E(1)
                    ElseIf PL.Rand_Links = True Then
                        For a = 5 To 9
                            mSektor(a) = False
                        Next a

                        mAlfa_E(4) = 180 - AtanGrad(d, mSb)
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                    ElseIf PL.Rand_Unten = True Then
                        For a = 8 To 12
                            mSektor(a) = False
                        Next a

                        mAlfa_A(1) = -AtanGrad(mSa, e)
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    ElseIf PL.Rand_Rechts = True Then
                        For a = 1 To 3
                            mSektor(a) = False
                        Next a
                        For a = 11 To 12
                            mSektor(a) = False
                        Next a

                        mAlfa_A(4) = AtanGrad(d, mSb)
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If
            End Select
        End If


        ' Winkel der Teilsektoren bestimmen
        If St.Fall <> "fall5" Then
            ' Recomputes all twelve widths from the adjusted boundaries, including those of
            ' inactive sectors. The sum in mAlfa(0) includes them too.
            For a = 1 To 12
                mAlfa(a) = mAlfa_E(a) - mAlfa_A(a)
            Next a

            mAlfa(0) = mAlfa(1)

            For a = 2 To 12
                mAlfa(0) = mAlfa(0) + mAlfa(a)
            Next a

            ' Shifts sector 1 by 360 so that its angles follow the end of sector 12 rather than
            ' dropping below zero. For example, -30 to 20 becomes 330 to 380.
            If mSektor(1) = True Then
                mAlfa_A(1) = 360 + mAlfa_A(1)
                mAlfa_E(1) = 360 + mAlfa_E(1)
            End If
        End If

        mWhS_A = 0
        mWhS_E = 0

        Select Case St.Fall
            Case "fall2", "fall3", "fall4", "fall8", "fall9"
                ' Stepping by 3 visits only the axis sectors 4, 7 and 10. For fall2 with the top
                ' edge, if AtanGrad(mSa, e) = 30: a stops at 4, and mWhS_A = 390 - 360 = 30. Then
                ' a stops at the active sector 7, so mWhS_E = 150.
                If mSektor(1) = True Then
                    a = 1
                    Do
                        a = a + 3
                    Loop While mSektor(a) = True
                    mWhS_A = mAlfa_E(a - 3)
                    ' a = 4 means sector 1 was the last active sector, and its end carries the
                    ' +360 shift from above.
                    If a = 4 And mWhS_A > 360 Then
                        mWhS_A = mWhS_A - 360
                    End If

                    Do
                        a = a + 3
                        ' a is capped at 13 when no later axis sector is active. The gap then
                        ' closes at the shifted start of sector 1.
                        If a >= 13 Then a = 13
                    Loop While mSektor(a) = False And a < 13

                    If a <= 12 Then
                        mWhS_E = mAlfa_A(a)
                    Else
                        mWhS_E = mAlfa_A(1)
                    End If
                Else
                    ' Sector 1 is off, so the gap closes at the first active axis sector, plus 360
                    ' so that it lies above the start. For fall4 with the bottom edge and no left
                    ' edge: mWhS_E = AtanGrad(d, mSb) + 360, and sector 10 is off, so mWhS_A =
                    ' mAlfa_E(7).
                    a = 1
                    Do
                        a = a + 3
                    Loop While mSektor(a) = False
                    mWhS_E = mAlfa_A(a) + 360

                    Do
                        a = a + 3
                    Loop While mSektor(a) = True
                    mWhS_A = mAlfa_E(a - 3)
                End If

            ' fall6 and fall7 set the gap ends directly from the sectors next to the edge, since
            ' their boundaries were set explicitly above.
            Case "fall6"
                If PL.Rand_Oben = True Then
                    ' Subtracting 360 undoes the shift of sector 1, so the gap starts at the edge
                    ' intersection near 0 degrees.
                    mWhS_A = mAlfa_E(1) - 360
                    mWhS_E = mAlfa_A(7)
                ElseIf PL.Rand_Links = True Then
                    mWhS_A = mAlfa_E(4)
                    mWhS_E = mAlfa_A(10)

                ElseIf PL.Rand_Unten = True Then
                    mWhS_A = mAlfa_E(7)
                    mWhS_E = mAlfa_A(1)
                ElseIf PL.Rand_Rechts = True Then
                    mWhS_A = mAlfa_E(10)
                    ' Adding 360 keeps the end of the gap above its start, because the gap wraps
                    ' past 360.
                    mWhS_E = mAlfa_A(4) + 360
                End If

            Case "fall7"
                If PL.Rand_Oben = True Then
                    If PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(1) - 360
                        mWhS_E = mAlfa_A(10)
                    Else
                        mWhS_A = mAlfa_E(10)
                        mWhS_E = mAlfa_A(7) + 360
                    End If
                Else
                    If PL.Rand_Links = True Then
                        mWhS_A = mAlfa_E(4)
                        mWhS_E = mAlfa_A(1)
                    Else
                        mWhS_A = mAlfa_E(7)
                        mWhS_E = mAlfa_A(4) + 360
                    End If
                End If

        End Select

    End Sub
End Class
