' Builds the angle tables of clsSOLRITO_u for one Stütze and Platte, with sectors at indices 1, 4,
' 7 and 10. The tables are start angles in mAlfa_A, end angles in mAlfa_E, spans in mAlfa with
' their sum in mAlfa(0), and active flags in mSektor. SetValue_u0_EC2 first derives mSa, mSb, d1
' and d2 from the column dimensions and ls. When affin is False it then splits the sectors
' symmetrically; otherwise it places boundaries from the Platte edge flags for the case in
' St.Fall. For most cases it finally sets mWhS_A and mWhS_E to bound the angular range that no
' active sector covers, and all this class state is reset at the start of each call.
Imports ASFrame.Extensions
Imports SOLRITO.DependencyRules.Contracts
Imports SOLRITO.Project


Partial Public Class clsSOLRITO_u

    '______________________________________________________________________________________
    Private Sub SetValue_u0_EC2(St As clsSOLRITO_Stütze, PL As clsSOLRITO_Platte,
                                ls As Double, affin As Boolean)
        Dim i As Integer
        Dim d1 As Double
        Dim d2 As Double

        ' Clears every slot, so spans summed into mAlfa(0) and sector flags left by an earlier
        ' call cannot carry over into this one.
        For i = 0 To UBound(mAlfa_A)
            mAlfa_A(i) = 0
            mAlfa_E(i) = 0
            mAlfa(i) = 0
            mSektor(i) = False
        Next

        ' mSa is half of St.d plus ls. The branch below sets mSb, and it sets d1 and d2, which the
        ' AtanGrad calls pair with mSb and mSa respectively.
        mSa = St.d / 2 + ls
        ' Chosen by mFall. Labels 10, 20 and 30 assign identical values, and any unlisted case
        ' also lands on label 10.
        Select Case mFall
            Case "fall1", "fall2" : GoTo 10
            Case "fall3" : GoTo 20
            Case "fall4" : GoTo 30
            Case "fall5" : GoTo 40
            Case "fall7" : GoTo 40
            Case "fall6" : GoTo 50
            Case "fall8" : GoTo 60
            Case "fall9" : GoTo 70
            Case Else : GoTo 10
        End Select
10:     mSb = St.b / 2 + ls
        d1 = St.d / 2 + St.rx
        d2 = St.b / 2 + St.ry
        GoTo 100
20:     mSb = St.b / 2 + ls
        d1 = St.d / 2 + St.rx
        d2 = St.b / 2 + St.ry
        GoTo 100
30:     mSb = St.b / 2 + ls
        d1 = St.d / 2 + St.rx
        d2 = St.b / 2 + St.ry
        GoTo 100
40:     mSb = mSa
        d1 = St.d / 2 + St.rx
        d2 = St.d / 2 + St.ry
        GoTo 100
50:     mSb = mSa
        d1 = St.d / 2 + St.ry
        d2 = d1
        GoTo 100
60:     mSb = mSa
        d1 = St.d / 2 + St.rx
        d2 = d1
        GoTo 100
70:     mSb = St.b / 2 + ls
        ' fall9 measures d1 from St.b when the top or bottom edge flag is set, otherwise from
        ' St.d.
        If PL.Rand_Oben Or PL.Rand_Unten Then
            d1 = St.b / 2 + St.ry
        Else
            d1 = St.d / 2 + St.ry
        End If
        d2 = d1
        GoTo 100

100:    If Not affin Then

            ' Non-affine split: the four sectors 1, 4, 7 and 10 are always active, and opposite
            ' sectors get equal spans.
            mSektor(1) = True
            mSektor(4) = True
            mSektor(7) = True
            mSektor(10) = True

            Select Case St.Fall
                Case "fall1", "fall2", "fall3", "fall4", "fall8", "fall9"
                    ' Sectors 1 and 7 get twice AtanGrad(mSa, mSb), and sectors 4 and 10 get twice
                    ' the value with the arguments swapped.
                    mAlfa(1) = 2 * AtanGrad(mSa, mSb)
                    mAlfa(7) = mAlfa(1)
                    mAlfa(4) = 2 * AtanGrad(mSb, mSa)
                    mAlfa(10) = mAlfa(4)
                Case "fall5", "fall6", "fall7"
                    mAlfa(1) = 45
                    mAlfa(4) = 45
                    mAlfa(7) = 45
                    mAlfa(10) = 45
            End Select

            ' The total includes the zero spans of the unused indices 2, 3, 5, 6 and so on; for
            ' fall5 it is 4 × 45 = 180.
            mAlfa(0) = mAlfa(1)
            For i = 2 To 12
                mAlfa(0) = mAlfa(0) + mAlfa(i)
            Next
            ' Chains the boundaries so sector 1 is centred on zero. With spans of 45: A1 = -22.5
            ' and E1 = 22.5, zero-span slots pass 22.5 on, then E4 = 67.5, E7 = 112.5 and E10 =
            ' 157.5.
            mAlfa_A(1) = -mAlfa(1) / 2
            For i = 1 To 11
                mAlfa_E(i) = mAlfa_A(i) + mAlfa(i)
                mAlfa_A(i + 1) = mAlfa_E(i)
            Next
            mAlfa_E(12) = mAlfa_A(12) + mAlfa(12)
            ' Moves sector 1 to a non-negative start, e.g. 337.5 to 382.5, so its end lies above
            ' 360.
            mAlfa_A(1) = 360 - mAlfa(1) / 2
            mAlfa_E(1) = mAlfa_A(1) + mAlfa(1)

            Exit Sub
        End If

        ' Affine branch. Each case activates only the sectors it names, and the others keep span
        ' zero; an unlisted case skips straight to 1900 with every span zero.
        Select Case St.Fall
            Case "fall1", "fall5" : GoTo 1000
            Case "fall2" : GoTo 1010
            Case "fall3" : GoTo 1020
            Case "fall4", "fall7", "fall8" : GoTo 1030
            Case "fall6", "fall9" : GoTo 1040
            Case Else : GoTo 1900
        End Select
1000:   mSektor(1) = True
        mSektor(4) = True
        mSektor(7) = True
        mSektor(10) = True

        ' Example with AtanGrad(mSa, mSb) = 30: sector 1 spans -30 to 30, sector 4 spans 30 to
        ' 150, sector 7 spans 150 to 210 and sector 10 spans 210 to 330, together 360.
        mAlfa_A(1) = -AtanGrad(mSa, mSb)
        mAlfa_E(1) = -mAlfa_A(1)
        mAlfa_A(4) = mAlfa_E(1)
        mAlfa_E(4) = 180 - mAlfa_E(1)
        mAlfa_A(7) = mAlfa_E(4)
        mAlfa_E(7) = 180 + mAlfa_E(1)
        mAlfa_A(10) = mAlfa_E(7)
        mAlfa_E(10) = 360 + mAlfa_A(1)
        GoTo 1900

1010:   If PL.Rand_Oben Then
            '_Obenrand
            mSektor(1) = True
            mSektor(7) = True
            mSektor(10) = True

            ' Top edge: sector 4 stays off, sector 1 ends at AtanGrad(mSa, d2), and sector 7
            ' mirrors sector 1 about 180.
            mAlfa_A(1) = -AtanGrad(mSa, mSb)
            mAlfa_E(1) = AtanGrad(mSa, d2)
            mAlfa_A(7) = 180 - mAlfa_E(1)
            mAlfa_E(7) = 180 - mAlfa_A(1)
            mAlfa_A(10) = mAlfa_E(7)
            mAlfa_E(10) = 360 + mAlfa_A(1)

        Else
            '_FREIER_RAND
            mSektor(1) = True
            mSektor(4) = True
            mSektor(7) = True

            ' Without the top edge, sector 10 stays off and sector 1 starts at -AtanGrad(mSa, d2).
            mAlfa_A(1) = -AtanGrad(mSa, d2)
            mAlfa_E(1) = AtanGrad(mSa, mSb)
            mAlfa_A(4) = mAlfa_E(1)
            mAlfa_E(4) = 180 - mAlfa_E(1)
            mAlfa_A(7) = mAlfa_E(4)
            mAlfa_E(7) = 180 - mAlfa_A(1)

        End If
        GoTo 1900

1020:   If PL.Rand_Links Then
            '_Linksrand
            mSektor(1) = True
            mSektor(4) = True
            mSektor(10) = True

            ' Left edge: sector 7 stays off, and sector 10 starts at 360 minus the end of sector
            ' 4, mirroring it.
            mAlfa_A(1) = -AtanGrad(mSa, mSb)
            mAlfa_E(1) = -mAlfa_A(1)
            mAlfa_A(4) = mAlfa_E(1)
            mAlfa_E(4) = 180 - AtanGrad(d1, mSb)
            mAlfa_A(10) = 360 - mAlfa_E(4)
            mAlfa_E(10) = 360 + mAlfa_A(1)

        Else
            '_FREIER_RAND
            mSektor(4) = True
            mSektor(7) = True
            mSektor(10) = True

            ' Otherwise sector 1 stays off, and sectors 4 and 10 are mirror images about 180.
            mAlfa_A(4) = AtanGrad(d1, mSb)
            mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
            mAlfa_A(7) = mAlfa_E(4)
            mAlfa_E(7) = 360 - mAlfa_A(7)
            mAlfa_A(10) = mAlfa_E(7)
            mAlfa_E(10) = 360 - mAlfa_A(4)

        End If
        GoTo 1900

1030:   If PL.Rand_Oben Then
            ' Two edge flags combine here, so only two adjacent sectors become active in each of
            ' the four branches.
            If PL.Rand_Links Then
                '_Obenrand
                '_Linksrand
                mSektor(1) = True
                mSektor(10) = True

                mAlfa_A(1) = -AtanGrad(mSa, mSb)
                mAlfa_E(1) = AtanGrad(mSa, d2)
                mAlfa_A(10) = 180 + AtanGrad(d1, mSb)
                mAlfa_E(10) = 360 + mAlfa_A(1)

            Else
                '_Obenrand
                '_FREIER_RAND
                mSektor(7) = True
                mSektor(10) = True

                mAlfa_A(7) = 180 - AtanGrad(mSa, d2)
                mAlfa_E(7) = 180 + AtanGrad(mSa, mSb)
                mAlfa_A(10) = mAlfa_E(7)
                mAlfa_E(10) = 360 - AtanGrad(d1, mSb)

            End If
        Else
            If PL.Rand_Links Then
                '_FREIER_RAND
                '_Linksrand
                mSektor(1) = True
                mSektor(4) = True

                mAlfa_A(1) = -AtanGrad(mSa, d2)
                mAlfa_E(1) = AtanGrad(mSa, mSb)
                mAlfa_A(4) = mAlfa_E(1)
                mAlfa_E(4) = 180 - AtanGrad(d1, mSb)

            Else
                '_FREIER_RAND
                '_FREIER_RAND
                mSektor(4) = True
                mSektor(7) = True

                mAlfa_A(4) = AtanGrad(d1, mSb)
                mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
                mAlfa_A(7) = mAlfa_E(4)
                mAlfa_E(7) = 180 + AtanGrad(mSa, d2)

            End If
        End If
        GoTo 1900

1040:   If PL.Rand_Oben Then
            '_OBENRAND
            mSektor(1) = True
            mSektor(7) = True
            mSektor(10) = True

            ' Top, left, bottom and right edges are tested in that order, and the first flag set
            ' wins; with none set, no sector is active and all spans stay zero.
            mAlfa_A(1) = -AtanGrad(mSa, mSb)
            mAlfa_E(1) = AtanGrad(mSa, d2)
            mAlfa_A(7) = 180 - AtanGrad(mSa, d2)
            mAlfa_E(7) = 180 + AtanGrad(mSa, mSb)
            mAlfa_A(10) = mAlfa_E(7)
            mAlfa_E(10) = 360 + mAlfa_A(1)

        Else
            If PL.Rand_Links Then
                '_LINKER_RAND
                mSektor(1) = True
                mSektor(4) = True
                mSektor(10) = True

                mAlfa_A(1) = -AtanGrad(mSa, mSb)
                mAlfa_E(1) = -mAlfa_A(1)
                mAlfa_A(4) = mAlfa_E(1)
                mAlfa_E(4) = 180 - AtanGrad(d1, mSb)
                mAlfa_A(10) = 360 - mAlfa_E(4)
                mAlfa_E(10) = 360 + mAlfa_A(1)

            Else
                If PL.Rand_Unten Then
                    '_UNTERER_RAND
                    mSektor(1) = True
                    mSektor(4) = True
                    mSektor(7) = True

                    mAlfa_A(1) = -AtanGrad(mSa, d2)
                    mAlfa_E(1) = AtanGrad(mSa, mSb)
                    mAlfa_A(4) = mAlfa_E(1)
                    mAlfa_E(4) = 180 - mAlfa_E(1)
                    mAlfa_A(7) = mAlfa_E(4)
                    mAlfa_E(7) = 180 - mAlfa_A(1)

                ElseIf PL.Rand_Rechts Then
                    ' rechter Rand
                    '_rechterr_RAND
                    mSektor(4) = True
                    mSektor(7) = True
                    mSektor(10) = True

                    mAlfa_A(4) = AtanGrad(d1, mSb)
                    mAlfa_E(4) = 180 - AtanGrad(mSa, mSb)
                    mAlfa_A(7) = mAlfa_E(4)
                    mAlfa_E(7) = 360 - mAlfa_E(4)
                    mAlfa_A(10) = mAlfa_E(7)
                    mAlfa_E(10) = 360 - mAlfa_A(4)

                End If
            End If
        End If

1900:   For i = 1 To 12
            ' Spans follow from the boundaries, and inactive sectors give 0 because their
            ' boundaries were reset.
            mAlfa(i) = mAlfa_E(i) - mAlfa_A(i)
        Next
        mAlfa(0) = mAlfa(1)
        For i = 2 To 12
            mAlfa(0) = mAlfa(0) + mAlfa(i)
        Next
        ' Shifts sector 1 after its span is taken, so -30 to 30 becomes 330 to 390; the gap search
        ' below relies on this.
        If mSektor(1) Then
            mAlfa_A(1) = 360 + mAlfa_A(1)
            mAlfa_E(1) = 360 + mAlfa_E(1)
        End If

        ' These stay 0 for fall1, fall5 and unlisted cases.
        mWhS_A = 0
        mWhS_E = 0

        Select Case St.Fall
            Case "fall2" : GoTo 2000
            Case "fall3" : GoTo 2000
            Case "fall4" : GoTo 2000
            Case "fall6" : GoTo 2000
            Case "fall7" : GoTo 2000
            Case "fall8" : GoTo 2000
            Case "fall9" : GoTo 2000
            Case Else : GoTo 3000
        End Select
2000:   If mSektor(1) Then
            ' Steps through 4, 7 and 10 to the first inactive sector; mWhS_A is the end of the
            ' active one before it, pulled back below 360 when that is sector 1. Example for fall2
            ' with the top edge: E1 = 360 + a gives mWhS_A = a.
            i = 1
            Do
                i = i + 3
            Loop While mSektor(i)
            mWhS_A = mAlfa_E(i - 3)
            If i = 4 And mWhS_A > 360 Then mWhS_A = mWhS_A - 360

            ' Moves on to the next active sector, whose start becomes mWhS_E, e.g. 180 - a in the
            ' fall2 example; reaching 13 means wrapping round to sector 1.
            Do
                i = i + 3
                If i >= 13 Then i = 13
            Loop Until mSektor(i) Or i >= 13

            If i <= 12 Then
                mWhS_E = mAlfa_A(i)
            Else
                mWhS_E = mAlfa_A(1)
            End If
        Else
            ' With sector 1 off, the gap crosses zero. Example for fall3 free edge with A4 = b:
            ' mWhS_E = 360 + b and mWhS_A = E10 = 360 - b.
            i = 1
            Do
                i = i + 3
            Loop Until mSektor(i)
            mWhS_E = mAlfa_A(i) + 360
            Do
                i = i + 3
            Loop While mSektor(i)
            mWhS_A = mAlfa_E(i - 3)
        End If


3000:

    End Sub
    '______________________________________________________________________________________

End Class
