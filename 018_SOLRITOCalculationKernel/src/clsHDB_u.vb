' Fills the class fields that describe angular sectors around St on PL: start angles mAlfa_A, end
' angles mAlfa_E, widths mAlfa with their sum in mAlfa(0), the flags mSektor, the distances mSa
' and mSb, and the range mWhS_A to mWhS_E. Distances come first from St, ls and the case string.
' Then either fixed-width sectors are chained end to end (affin False) or sectors are placed by
' direction using the Rand flags of PL (affin True). Only indices 1, 4, 7 and 10 are ever flagged,
' and all other slots keep width zero, which the summing and chaining loops rely on.
Option Strict Off
Option Explicit On

Imports SOLRITO.Perimeter.Contracts
Imports SellaVia.Math
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.Interfaces

Partial Public Class clsSOLRITO_u


#Region "Überlagerungen:"

    ''' <summary>
    ''' Every slot up to UBound(mAlfa_A) is cleared first, so no angle or flag from an earlier call
    ''' survives; mAlfa_E, mAlfa and mSektor must be at least as long. Angles are in degrees, as the
    ''' 45, 180 and 360 constants show.
    ''' </summary>
    Private Sub SetValue_BS8110(ByVal St As clsSOLRITO_Stütze, ByVal PL As clsSOLRITO_Platte, ByVal ls As Double, ByVal affin As Boolean)

        Dim i As Integer
        Dim sb As Double
        Dim sc As Double

        For i = 0 To UBound(mAlfa_A)
            mAlfa_A(i) = 0
            mAlfa_E(i) = 0
            mAlfa(i) = 0
            mSektor(i) = False
        Next i

        ' mSa is half of St.d plus ls in every case; mSb also adds ls but starts from St.b / 2,
        ' except in fall5 to fall8, where it equals mSa.
        mSa = St.d / 2 + ls

        'Auswahl Stegrichtung:
        Select Case mFall
            ' The distances are chosen by mFall, while the sector layout below is chosen by
            ' St.Fall; sb and sc are read only in the affin branch.
            Case "fall5", "fall7"
                mSb = mSa
                sb = St.d / 2 + St.rx
                sc = St.d / 2 + St.ry
            Case "fall6"
                mSb = mSa
                sb = St.d / 2 + St.rx
                sc = sb
            Case "fall8"
                mSb = mSa
                sb = St.d / 2
                sc = sb
            ' For fall9, sb and sc both become St.b / 2 when PL.Rand_Oben or PL.Rand_Unten is set,
            ' otherwise St.d / 2.
            Case "fall9"
                mSb = St.b / 2 + ls
                If PL.Rand_Oben Or PL.Rand_Unten Then
                    sb = St.b / 2
                Else
                    sb = St.d / 2
                End If
                sc = sb
            ' All remaining cases, fall1 to fall4 among them, take mSb from St.b / 2 and add St.rx
            ' to sb and St.ry to sc.
            Case Else
                mSb = St.b / 2 + ls
                sb = St.d / 2 + St.rx
                sc = St.b / 2 + St.ry
        End Select

        ' Without affin all four quarter sectors (1, 4, 7, 10) are always set, with 1 equal to 7
        ' and 4 equal to 10.
        If Not affin Then
            mSektor(1) = True
            mSektor(4) = True
            mSektor(7) = True
            mSektor(10) = True

            ' Cases other than fall1 to fall7 leave every width at zero, so the chain below then
            ' yields zero-width sectors.
            Select Case St.Fall
                Case "fall1", "fall2", "fall3", "fall4"
                    mAlfa(1) = 2 * AtanGrad(mSa, mSb)
                    mAlfa(4) = 2 * AtanGrad(mSb, mSa)
                    mAlfa(7) = mAlfa(1)
                    mAlfa(10) = mAlfa(4)
                Case "fall5", "fall6", "fall7"
                    mAlfa(1) = 45
                    mAlfa(4) = 45
                    mAlfa(7) = 45
                    mAlfa(10) = 45
            End Select

            ' mAlfa(0) is the total width; with 45 for each flagged sector it is 180, since the
            ' other eight widths are zero.
            mAlfa(0) = mAlfa(1)
            For i = 2 To 12
                mAlfa(0) = mAlfa(0) + mAlfa(i)
            Next i

            ' The sectors are laid end to end starting centred on 0: with widths of 45, sector 1
            ' runs from -22.5 to 22.5, sectors 2 and 3 collapse to 22.5, sector 4 runs 22.5 to
            ' 67.5, sector 7 runs 67.5 to 112.5 and sector 10 runs 112.5 to 157.5.
            mAlfa_A(1) = -mAlfa(1) / 2
            For i = 1 To 11
                mAlfa_E(i) = mAlfa_A(i) + mAlfa(i)
                mAlfa_A(i + 1) = mAlfa_E(i)
            Next i
            mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)
            ' Sector 1 is then lifted by 360, giving 337.5 to 382.5 in that example, so its end
            ' lies above 360 as in the affin branch.
            mAlfa_A(1) = 360 - mAlfa(1) / 2
            mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)
        Else
            Select Case St.Fall
                Case "fall1", "fall5"
                    mSektor(1) = True
                    mSektor(4) = True
                    mSektor(7) = True
                    mSektor(10) = True
                    ' With t from AtanGrad(mSa, mSb), the four sectors tile the full circle: 1
                    ' from -t to t, 4 from t to 180 - t, 7 from 180 - t to 180 + t and 10 from 180
                    ' + t to 360 - t.
                    mAlfa_A(1) = -AtanGrad(mSa, mSb)
                    mAlfa_E(1) = -mAlfa_A(1)
                    mAlfa_A(4) = mAlfa_E(1)
                    mAlfa_E(4) = 180 - mAlfa_E(1)
                    mAlfa_A(7) = mAlfa_E(4)
                    mAlfa_E(7) = 180 + mAlfa_E(1)
                    mAlfa_A(10) = mAlfa_E(7)
                    mAlfa_E(10) = 360 + mAlfa_A(1)
                Case "fall2"
                    ' The Rand flags of PL drop sectors, and the neighbours of a dropped sector
                    ' are bounded with sc or sb instead of mSa or mSb, leaving a gap that mWhS_A
                    ' and mWhS_E describe later.
                    If PL.Rand_Oben Then
                        mSektor(1) = True
                        mSektor(7) = True
                        mSektor(10) = True
                        mAlfa_A(1) = -AtanGrad(mSa, mSb)
                        mAlfa_E(1) = AtanGrad(mSa, sc)
                        mAlfa_A(7) = 180 - mAlfa_E(1)
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                        mAlfa_A(10) = mAlfa_E(7)
                        mAlfa_E(10) = 360 + mAlfa_A(1)
                    Else
                        mSektor(1) = True
                        mSektor(4) = True
                        mSektor(7) = True
                        mAlfa_A(1) = -AtanGrad(mSa, sc)
                        mAlfa_E(1) = AtanGrad(mSa, mSb)
                        mAlfa_A(4) = mAlfa_E(1)
                        mAlfa_E(4) = 180 - mAlfa_E(1)
                        mAlfa_A(7) = mAlfa_E(4)
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    End If
                Case "fall3"
                    If PL.Rand_Links Then
                        mSektor(1) = True
                        mSektor(4) = True
                        mSektor(10) = True
                        mAlfa_A(1) = -AtanGrad(mSa, mSb)
                        mAlfa_E(1) = -mAlfa_A(1)
                        mAlfa_A(4) = mAlfa_E(1)
                        mAlfa_E(4) = 180 - AtanGrad(sb, mSb)
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                        mAlfa_E(10) = 360 + mAlfa_A(1)
                    Else
                        mSektor(4) = True
                        mSektor(7) = True
                        mSektor(10) = True
                        mAlfa_A(4) = AtanGrad(sb, mSb)
                        mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
                        mAlfa_A(7) = mAlfa_E(4)
                        mAlfa_E(7) = 360 - mAlfa_A(7)
                        mAlfa_A(10) = mAlfa_E(7)
                        mAlfa_E(10) = 360 - mAlfa_A(4)
                    End If
                ' One Rand_Oben test and one Rand_Links test decide which two adjacent sectors
                ' remain: 1 and 10, 7 and 10, 1 and 4, or 4 and 7.
                Case "fall4", "fall7", "fall8"
                    If PL.Rand_Oben Then
                        If PL.Rand_Links Then
                            mSektor(1) = True
                            mSektor(10) = True
                            mAlfa_A(1) = -AtanGrad(mSa, mSb)
                            mAlfa_E(1) = AtanGrad(mSa, sc)
                            mAlfa_A(10) = 180 + AtanGrad(sb, mSb)
                            mAlfa_E(10) = 360 + mAlfa_A(1)
                        Else
                            mSektor(7) = True
                            mSektor(10) = True
                            mAlfa_A(7) = 180 - AtanGrad(mSa, sc)
                            mAlfa_E(7) = 180 + AtanGrad(mSa, mSb)
                            mAlfa_A(10) = mAlfa_E(7)
                            mAlfa_E(10) = 360 - AtanGrad(sb, mSb)
                        End If
                    Else
                        If PL.Rand_Links Then
                            mSektor(1) = True
                            mSektor(4) = True
                            mAlfa_A(1) = -AtanGrad(mSa, sc)
                            mAlfa_E(1) = AtanGrad(mSa, mSb)
                            mAlfa_A(4) = mAlfa_E(1)
                            mAlfa_E(4) = 180 - AtanGrad(sb, mSb)
                        Else
                            mSektor(4) = True
                            mSektor(7) = True
                            mAlfa_A(4) = AtanGrad(sb, mSb)
                            mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
                            mAlfa_A(7) = mAlfa_E(4)
                            mAlfa_E(7) = 180 + AtanGrad(mSa, sc)
                        End If
                    End If
                ' The flags are tested in the order Oben, Links, Unten, Rechts, so only the first
                ' one set counts; with none set, no sector is flagged.
                Case "fall6", "fall9"
                    If PL.Rand_Oben Then
                        mSektor(1) = True
                        mSektor(7) = True
                        mSektor(10) = True
                        mAlfa_A(1) = -AtanGrad(mSa, mSb)
                        mAlfa_E(1) = AtanGrad(mSa, sc)
                        mAlfa_A(7) = 180 - AtanGrad(mSa, sc)
                        mAlfa_E(7) = 180 + AtanGrad(mSa, mSb)
                        mAlfa_A(10) = mAlfa_E(7)
                        mAlfa_E(10) = 360 + mAlfa_A(1)
                    ElseIf PL.Rand_Links Then
                        mSektor(1) = True
                        mSektor(4) = True
                        mSektor(10) = True
                        mAlfa_A(1) = -AtanGrad(mSa, mSb)
                        mAlfa_E(1) = -mAlfa_A(1)
                        mAlfa_A(4) = mAlfa_E(1)
                        mAlfa_E(4) = 180 - AtanGrad(sb, mSb)
                        mAlfa_A(10) = 360 - mAlfa_E(4)
                        mAlfa_E(10) = 360 + mAlfa_A(1)
                    ElseIf PL.Rand_Unten Then
                        mSektor(1) = True
                        mSektor(4) = True
                        mSektor(7) = True
                        mAlfa_A(1) = -AtanGrad(mSa, sc)
                        mAlfa_E(1) = AtanGrad(mSa, mSb)
                        mAlfa_A(4) = mAlfa_E(1)
                        mAlfa_E(4) = 180 - mAlfa_E(1)
                        mAlfa_A(7) = mAlfa_E(4)
                        mAlfa_E(7) = 180 - mAlfa_A(1)
                    ElseIf PL.Rand_Rechts Then
                        mSektor(4) = True
                        mSektor(7) = True
                        mSektor(10) = True
                        mAlfa_A(4) = AtanGrad(sb, mSb)
                        mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
                        mAlfa_A(7) = mAlfa_E(4)
                        mAlfa_E(7) = 360 - mAlfa_E(4)
                        mAlfa_A(10) = mAlfa_E(7)
                        mAlfa_E(10) = 360 - mAlfa_A(4)

                    End If
            End Select

            ' Widths are taken from the bounds before sector 1 is shifted, so the shift by 360
            ' does not change mAlfa(1).
            For i = 1 To 12
                mAlfa(i) = mAlfa_E(i) - mAlfa_A(i)
            Next i
            mAlfa(0) = mAlfa(1)
            For i = 2 To 12
                mAlfa(0) = mAlfa(0) + mAlfa(i)
            Next i

            ' Sector 1 is moved to the range around 360 so that angles measured across 0 keep
            ' increasing; for example -t to t becomes 360 - t to 360 + t.
            If mSektor(1) = True Then
                mAlfa_A(1) = 360 + mAlfa_A(1)
                mAlfa_E(1) = 360 + mAlfa_E(1)
            End If

            ' Only the affin branch writes these two fields; they stay 0 for fall1 and fall5,
            ' whose four sectors leave no gap.
            mWhS_A = 0
            mWhS_E = 0

            Select Case St.Fall
                Case "fall2", "fall3", "fall4", "fall6", "fall7", "fall8", "fall9"

                    ' With sector 1 present, the scan steps through 4, 7 and 10 to the first
                    ' missing sector, and the gap starts at the end of the sector before it.
                    If mSektor(1) = True Then

                        i = 1
                        Do
                            i += 3
                        Loop Until Not mSektor(i)
                        mWhS_A = mAlfa_E(i - 3)
                        ' Only a gap that directly follows sector 1 takes the shifted end back by
                        ' 360. Example, fall2 with Rand_Oben: sector 4 is missing, so mWhS_A is
                        ' AtanGrad(mSa, sc) and mWhS_E is the start of sector 7, 180 minus that
                        ' value.
                        If i = 4 And mWhS_A > 360 Then
                            mWhS_A = mWhS_A - 360
                        End If
                        ' The second scan seeks the next present sector; i is held at 13 so the
                        ' loop stops when none follows, and the gap then ends at the shifted start
                        ' of sector 1.
                        Do
                            i += 3
                            If i >= 13 Then i = 13
                        Loop Until mSektor(i) Or i >= 13
                        If i <= 12 Then
                            mWhS_E = mAlfa_A(i)
                        Else
                            mWhS_E = mAlfa_A(1)
                        End If

                    Else

                        ' Without sector 1, the gap ends at the first present sector, lifted by
                        ' 360, and starts at the end of the last sector in that run. Example,
                        ' fall3 without Rand_Links: sectors 4, 7 and 10 give a gap from 360 -
                        ' mAlfa_A(4) to 360 + mAlfa_A(4).
                        i = 1
                        Do
                            i += 3
                        Loop Until mSektor(i)
                        mWhS_E = mAlfa_A(i) + 360
                        Do
                            i += 3
                        Loop Until Not mSektor(i)
                        mWhS_A = mAlfa_E(i - 3)

                    End If
            End Select

        End If

    End Sub

#End Region

End Class
