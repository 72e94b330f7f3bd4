' Computes the anchor height m_ha and spacing m_ld for a stud layout, turns them into type
' designation strings with per-spacing lengths and element lengths, and checks the reinforcement
' ratios against a limit derived from m_fcd and m_fsd. All methods work through the shared m_
' fields of the class rather than through parameters or return values. Get_Typ_Name reads m_ha,
' m_ld, m_SK and the m_l spacings, which Get_Stud_ha_ld sets, so it relies on that method having
' run first. Get_Typ_Name_complete and the steel shear head variant instead rebuild the spacings
' from m_zcf, m_zdf and m_dv, and all three end by setting m_l.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.DataAccess.Loose.DesignCode
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SOLRITO.Calculation
Imports SOLRITO.Project

Partial Public Class SIA2622013Calculation : Inherits DesignCodeMethodBase
    Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IAnchorDistanceZoneC


#Region "Protected Overrides"

    Protected Overrides Sub Get_Stud_ha_ld()

        ' Holds the fractional part of the clear height divided by 10, so a value near 0.5 means
        ' the height already ends in 5.
        Dim DummyAa As Double

        ' Both branches snap m_ha to a value ending in 5. With clear height 237, rounding up gives
        ' Int(24.2)*10+5 = 245 and the other branch gives 240-5 = 235. A clear height of 235 is
        ' kept unchanged by the tolerance check.
        If m_ha_aufrunden = True Then

            DummyAa = (m_h - m_co - m_cu) / 10 - Int((m_h - m_co - m_cu) / 10)

            If DummyAa > 0.49 And DummyAa < 0.51 Then
                m_ha = m_h - m_co - m_cu
            Else
                m_ha = Int((m_h - m_co - m_cu + 5) / 10) * 10 + 5
            End If

        Else

            m_ha = Int((m_h - m_co - m_cu + 5) / 10) * 10 - 5

        End If

        AV.Init(m_ha, Me)  'Mit neue ANkerbildsysteme

        ' Piecewise estimate of the spacing by height band, each band truncated to its own step.
        ' For m_ha = 245: Int(9.506)*20 = 180. For m_ha = 545: Int(545*0.019455) = 10, times 40
        ' gives 400. Above 1195 the step is dAk plus a fixed 40.
        If m_ha <= 435 Then
            m_ld = Int(m_ha * 0.0388) * 20

        ElseIf m_ha <= 775 Then
            m_ld = Int(m_ha * (0.02 - m_ha / 1000000)) * 40
        ElseIf m_ha <= 1195 Then
            m_ld = Int(m_ha * (0.0137 - m_ha / 1000000)) * 60
        Else
            m_ld = 40 + Int(m_ha * (0.01055 - m_ha / 1000000)) * dAk
        End If

        ' These fixed heights override the band formula with set spacings; any other height keeps
        ' the computed value.
        Select Case m_ha
            Case Is = 125
                m_ld = 100
            Case Is = 155
                m_ld = 110
            Case Is = 215
                m_ld = 150
            Case Is = 235
                m_ld = 170
            Case Is = 285
                m_ld = 210
            Case Is = 365
                m_ld = 270
        End Select
        ' ----- Begrenzung ld bei Zone C  mit Überprüfung, ob l.d beider Seiten < l.d ----- 
        With m_GrenzeZoneC(1)

            ' Tests 1.5*ld against the tighter of the two upper limits (percentage or absolute
            ' allowance) and 0.5*ld against the looser of the two lower limits. The cm allowances
            ' are multiplied by 10 before they are compared with m_dv.
            If 1.5 * m_ld > Math.Min(.ZulhmFakt * (1 + .MaxÜberPROZ / 100) * m_dv, .ZulhmFakt * m_dv + .MaxÜberCM * 10) Or 0.5 * m_ld < Math.Max(0.35 * (1 - .MaxUnterPROZ / 100) * m_dv, 0.35 * m_dv - .MaxUnterCM * 10) Then
                'Wenn l.d 1.5 > ld,max bzw. 0.5 < start,min (bei 0.5 < start,min wurde immer dieselbe Bemessungsfall-Ebene als stärkste Bedingung erkannt - umgekehrt ebenfalls)
                m_ld = Int(m_GrenzeZoneC(4).ZulhmFakt * m_dv / 30 * 2) * 10
                ' After recomputing ld from the limits in m_GrenzeZoneC(4), the lower bound is
                ' checked once more and ld grows by 10. If that breaks the upper bound, ld falls
                ' back to twice Int(0.367*dv).
                If 0.5 * m_ld < Math.Max(0.35 * (1 - m_GrenzeZoneC(4).MaxUnterPROZ / 100) * m_dv, 0.35 * m_dv - m_GrenzeZoneC(4).MaxUnterCM * 10) Then
                    'Wenn l.d 0.5 < start.min
                    m_ld = m_ld + 10
                    If 1.5 * m_ld > Math.Min(m_GrenzeZoneC(4).ZulhmFakt * (1 + m_GrenzeZoneC(4).MaxÜberPROZ / 100) * m_dv, m_GrenzeZoneC(4).ZulhmFakt * m_dv + m_GrenzeZoneC(4).MaxÜberCM * 10) Then
                        'Wenn l.d 1.5 > ld,max
                        m_ld = Int(0.367 * m_dv) * 2
                    End If
                End If
                ' m_SK records that the zone C limit replaced the band value; Get_Typ_Name later
                ' appends the spacing breakdown when it is set.
                m_SK = True
            End If

        End With
        ' ----- Begrenzung ld bei Zone C  mit Überprüfung, ob l.d beider Seiten < l.d  ENDE  ----- 
        m_l1 = m_ld / 2
        ' The first and last spacings are half of ld and every spacing between them is the full
        ' ld.
        m_l2 = m_ld
        m_l3 = m_ld
        m_l4 = m_ld
        m_l5 = m_ld
        m_l6 = m_ld
        m_l7 = m_ld
        m_l8 = m_ld
        m_l9 = m_ld
        m_lu = m_ld / 2
    End Sub

    Protected Overrides Sub Get_Typ_Name()

        m_typ = "HDB-" & m_dA & "/"
        Dim DEHAtyp As String = "HDB-" & m_dA & "/"


        ' Splits m_nStud into elements of 2 or 3 studs, each as long as its stud count times m_ld.
        ' For m_nStud = 7 the inner element has 3 studs (3*ld) and the outer part is two elements
        ' of 2 studs. Counts outside 2 to 9 leave the element lengths and type strings as they
        ' were.
        If Elementteilung = 1 Then

            If m_nStud = 2 Then

                m_lel1 = 2 * m_ld
                m_lel2 = 0
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "--"

            ElseIf m_nStud = 3 Then

                m_lel1 = 3 * m_ld
                m_lel2 = 0
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "--"

            ElseIf m_nStud = 4 Then

                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = DEHAtyp & m_ha & "-2/" & m_lel2

            ElseIf m_nStud = 5 Then

                m_lel1 = 2 * m_ld
                m_lel2 = 3 * m_ld
                m_lel3 = 0
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = DEHAtyp & m_ha & "-3/" & m_lel2

            ElseIf m_nStud = 6 Then

                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "2 x " & DEHAtyp & m_ha & "-2/" & m_lel2

            ElseIf m_nStud = 7 Then

                m_lel1 = 3 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "2 x " & DEHAtyp & m_ha & "-2/" & m_lel2

            ElseIf m_nStud = 8 Then

                m_lel1 = 2 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 2 * m_ld
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "3 x " & DEHAtyp & m_ha & "-2/" & m_lel2

            ElseIf m_nStud = 9 Then

                m_lel1 = 3 * m_ld
                m_lel2 = 2 * m_ld
                m_lel3 = 2 * m_ld
                m_lel4 = 2 * m_ld
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "3 x " & DEHAtyp & m_ha & "-2/" & m_lel2

            End If

        ElseIf Elementteilung = 2 Then

            ' Indexed from 1 to 12, so Length(4) onward stays zero when m_nStud is 3.
            Dim Length(12) As Double
            m_SK = False
            m_lu = 75

            ' The total is the rounded span m_zcf*m_dv for the first three spacings, plus (m_nStud
            ' - 3) rounded m_zdf spacings, plus the end length m_lu added on the next line.
            m_lel1 = Math.Round(m_zcf * m_dv) + (m_nStud - 3) * Math.Round(m_zdf * m_dv) ' Gesamtlänge des Elements
            m_lel1 = m_lel1 + m_lu
            m_lel2 = 0
            m_lel3 = 0
            m_lel4 = 0
            ' Length(1) takes the remainder so that the first three spacings add up exactly to
            ' Math.Round(m_zcf*m_dv). With m_dv = 200 and m_zcf = 1.2: Length(2) = Length(3) = 85
            ' and Length(1) = 240 - 170 = 70.
            Length(2) = Math.Round((m_zcf - 0.35) / 2 * m_dv)
            Length(1) = Math.Round(m_zcf * m_dv) - 2 * Length(2)
            Length(3) = Length(2)

            For i As Integer = 4 To m_nStud
                Length(i) = Math.Round(m_zdf * m_dv)
            Next

            m_l1 = Length(1)
            m_l2 = Length(2)
            m_l3 = Length(3)
            m_l4 = Length(4)
            m_l5 = Length(5)
            m_l6 = Length(6)
            m_l7 = Length(7)
            m_l8 = Length(8)
            m_l9 = Length(9)
            m_l10 = Length(10)
            m_l11 = Length(11)
            m_l12 = Length(12)

            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
            ' The repeated spacing is written as a count times a length. When the count is 1, the
            ' Replace on the following lines removes "1x" so only the length appears.
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & m_nStud - 3 & "x" & m_l4
            m_typaussen = "--"

            m_typinnen = m_typinnen & "/" & m_lu & ")"
            m_typinnen = Replace(m_typinnen, "1x", "")

            m_l = m_lel1

        End If

        ' Unused element lengths are zero, so this sum is the total of the populated elements in
        ' either layout.
        m_l = m_lel1 + m_lel2 + m_lel3 + m_lel4
        ' The breakdown is only added to type strings that contain the 2-stud or 3-stud marker
        ' produced above.
        If m_SK Then
            If m_typinnen.Contains("-2/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")" ' "SK"
            If m_typinnen.Contains("-3/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")" ' "SK"
            If Elementteilung = 2 Then

                If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 * 2 & "/" & m_lu & ")" ' "SK"
                If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 * 2 & "/" & m_l3 * 2 & "/" & m_lu & ")" ' "SK"

            Else

                If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")" ' "SK"
                If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")" ' "SK"

            End If
        End If

    End Sub


    Protected Overrides Sub Get_Typ_Name_complete()

        Dim i As Integer
        Dim Length(12) As Double
        Dim Countset As Double

        ' The default end length is 75; the LANLADEX branches below replace it for the listed m_dA
        ' values only.
        m_lu = 75

        Select Case HDBArt
            Case EnumDictionary.eHDBArt.HDB_F
                m_typ = "HDB-F-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            Case EnumDictionary.eHDBArt.LANLADEX_31
                m_typ = "31"
                ' LANLADEX types replace the anchor height from Get_Stud_ha_ld with h - co -
                ' cu - 15.
                m_ha = m_h - co - cu - 15
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
                Select Case m_dA
                    Case Is = 14
                        m_lu = 30
                    Case Is = 20
                        m_lu = 40
                    Case Is = 24
                        m_lu = 50
                End Select
            Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
                m_ha = m_h - co - cu - 15
                m_typ = "D" & m_dA & "-"
                ' Pads the stud count to two digits, so 7 is written as "07".
                m_typinnen = m_typ & Format(m_nStud, "00") & "-" & m_ha & "-"
                Select Case m_dA
                    Case Is = 14, 18, 20
                        m_lu = 40
                    Case Is = 24
                        m_lu = 60
                End Select
            Case EnumDictionary.eHDBArt.LANLADEX_32
                m_typ = "32"
                m_ha = m_h - co - cu - 15
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
                Select Case m_dA
                    Case Is = 10
                        m_lu = 30
                    Case Is = 14, 16
                        m_lu = 40
                    Case Is = 20
                        m_lu = 50
                    Case Is = 25
                        m_lu = 60
                End Select
            Case Else
                m_typ = "HDB-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
        End Select

        If Elementteilung = 1 Then

            ' The first two spacings together take 2*Math.Round(0.5*m_zcf*m_dv), and each further
            ' stud adds one rounded m_zdf spacing.
            m_lel1 = 2 * Math.Round(0.5 * m_zcf * m_dv) + (m_nStud - 2) * Math.Round(m_zdf * m_dv)
            ' HDB_F is not included here: its m_lu is added at the end, after the type string has
            ' been built, so its string shows the length without m_lu.
            If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() = True Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                m_lel1 = m_lel1 + m_lu
            End If

            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.HD
                    Dim mins = MathPlus.RoundUpCommonFactor(Of Double)(0.3 * m_dv, 5)
                    ' Length(2) is the complement of Length(1), so together they equal the same
                    ' first-span value used in m_lel1.
                    Dim maxs = 2 * Math.Round(0.5 * m_zcf * m_dv) - mins
                    Length(1) = mins
                    Length(2) = maxs
                Case EnumDictionary.eSlabTyp.HQN
                    Dim mins = MathPlus.RoundUpCommonFactor(Of Double)(0.3 * m_dv, 5)
                    Dim maxs = 2 * Math.Round(0.5 * m_zcf * m_dv) - mins
                    Length(1) = mins
                    Length(2) = maxs
                Case Else
                    Dim v0_35 = MathPlus.RoundUpCommonFactor(Of Double)(0.35 * m_dv, 5)
                    Dim v0_375 = MathPlus.RoundDownCommonFactor(Of Double)((0.35 + 0.025) * m_dv, 5)
                    ' Takes the larger of 0.35*dv rounded up and 0.375*dv rounded down, each at
                    ' factor 5. Length(2) then takes the rest of the rounded m_zcf span.
                    Length(1) = Math.Max(v0_35, v0_375)
                    Length(2) = Math.Round(m_zcf * m_dv) - Length(1)
            End Select

            For i = 3 To m_nStud
                Length(i) = Math.Round(m_zdf * m_dv)
            Next

            ' The extra start length is added to both Length(1) and m_lel1 so the listed spacings
            ' stay consistent with the total.
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
                Length(1) = Length(1) + 30
                m_lel1 = m_lel1 + 30
            End If
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                Length(1) = Length(1) + 20
                m_lel1 = m_lel1 + 20
            End If

            m_l1 = Length(1)
            m_l2 = Length(2)
            m_l3 = Length(3)
            m_l4 = Length(4)
            m_l5 = Length(5)
            m_l6 = Length(6)
            m_l7 = Length(7)
            m_l8 = Length(8)
            m_l9 = Length(9)
            m_l10 = Length(10)
            m_l11 = Length(11)
            m_l12 = Length(12)

            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2
            ' Stud counts above 2 list the repeated m_zdf spacing once with its count, for example
            ' "/3x200" for five studs with that spacing.
            If m_nStud > 2 Then m_typinnen = m_typinnen & "/" & m_nStud - 2 & "x" & m_l3

        ElseIf Elementteilung = 2 Then

            ' In this layout the first m_nc spacings share the rounded m_zcf span and the
            ' remaining m_nStud - m_nc spacings use m_zdf.
            m_lel1 = Math.Round(m_zcf * m_dv) + (m_nStud - m_nc) * Math.Round(m_zdf * m_dv)

            If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() = True Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                m_lel1 = m_lel1 + m_lu
            End If

            ' The start spacing factor is 0.3 of m_dv when m_zcf is below 0.89 and 0.35 otherwise,
            ' in both cases passed through RoundUpCommonFactor with factor 5.
            If m_zcf < 0.89 Then
                Length(1) = MathPlus.RoundUpCommonFactor(Of Double)(0.3 * m_dv, 5)
            Else
                Length(1) = MathPlus.RoundUpCommonFactor(Of Double)(0.35 * m_dv, 5)
            End If

            Countset = Length(1)
            For i = 2 To m_nc - 1
                ' Each middle spacing is an equal share of the span left after Length(1), spread
                ' over m_nc - 1 gaps and rounded with factor 5.
                Length(i) = MathPlus.RoundUpCommonFactor(Of Double)((m_zcf * m_dv - Length(1)) / (m_nc - 1), 5)
                Countset = Countset + Length(i)
            Next

            ' Length(m_nc) takes whatever remains, so spacings 1 to m_nc always add up to
            ' Math.Round(m_zcf*m_dv).
            Length(m_nc) = Math.Round(m_zcf * m_dv) - Countset
            For i = m_nc + 1 To m_nStud
                Length(i) = Math.Round(m_zdf * m_dv)
            Next

            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
                Length(1) = Length(1) + 30
                m_lel1 = m_lel1 + 30
            End If
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                Length(1) = Length(1) + 20
                m_lel1 = m_lel1 + 20
            End If

            m_l1 = Length(1)
            m_l2 = Length(2)
            m_l3 = Length(3)
            m_l4 = Length(4)
            m_l5 = Length(5)
            m_l6 = Length(6)
            m_l7 = Length(7)
            m_l8 = Length(8)
            m_l9 = Length(9)
            m_l10 = Length(10)
            m_l11 = Length(11)
            m_l12 = Length(12)

            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1

            ' Spacings are listed until the first one that is zero. This relies on the array
            ' starting out as zeros beyond m_nStud.
            For i = 2 To 12
                If Length(i) > 0.0001 Then m_typinnen = m_typinnen & "/" & Length(i) Else Exit For
            Next

        End If

        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then
            ' HDB_F closes the bracket with the cu value instead of the end length; cu = 25 gives
            ' "cu = 2.5 cm".
            m_typinnen = m_typinnen & ") cu = " & Format(cu / 10, "0.0") & " cm"
        Else
            m_typinnen = m_typinnen & "/" & m_lu & ")"
        End If
        m_typinnen = Replace(m_typinnen, "1x", "")

        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 = m_lel1 + m_lu
        m_l = m_lel1

    End Sub

    ''' <summary>
    ''' The layout starts at a steel shear head. m_lsExisting is computed with a start length of
    ''' 1.5*m_dA, or 40 when m_dA is 25, and the fixed start length of 75 is then used for the
    ''' element itself. The type string carries an "-SP" total.
    ''' </summary>
    Private Sub Get_Typ_Name_complete_SteelShearHead()

        Dim Length(12) As Double

        m_lu = 75

        m_typ = "HDB-" & m_dA & "/"
        m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"

        Dim dv As Double
        Dim lSP As Double

        dv = m_dv


        For i As Integer = 1 To 12
            Length(i) = 0
        Next

        If Elementteilung = 1 Then

            m_lel1 = Math.Round(((m_nStud - 3) * m_zdf + m_zcf) * dv)
            Length(1) = Math.Round(m_dA * 1.5)

            Select Case m_dA
                Case 25
                    Length(1) = 40
                Case Else
                    Length(1) = Math.Round(m_dA * 1.5)
            End Select

            ' Half the difference between the head's A and X dimensions in mm, plus the start
            ' length and the unrounded stud span.
            m_lsExisting = (m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) / 2 + Length(1) + ((m_nStud - 3) * m_zdf + m_zcf) * m_dv
            ' From here Length(1) is the element's own start spacing, which replaces the value
            ' used for m_lsExisting.
            Length(1) = 75

            m_lel1 = Length(1) + m_lel1 + m_lu
            Length(2) = MathPlus.RoundDownCommonFactor(Of Double)(0.5 * dv, 5)
            ' Not rounded, so Length(2) plus Length(3) equal m_zcf*dv exactly.
            Length(3) = m_zcf * dv - Length(2)
            For i As Integer = 4 To m_nStud
                Length(i) = m_zdf * dv
            Next

            m_l1 = Length(1)
            m_l2 = Length(2)
            m_l3 = Length(3)
            m_l4 = Length(4)
            m_l5 = Length(5)
            m_l6 = Length(6)
            m_l7 = Length(7)
            m_l8 = Length(8)
            m_l9 = Length(9)
            m_l10 = Length(10)
            m_l11 = Length(11)
            m_l12 = Length(12)


            ' The "-SP" figure adds m_lu to all twelve spacings; unused entries are zero and add
            ' nothing.
            lSP = m_lu
            For i As Integer = 1 To 12
                lSP = lSP + Length(i)
            Next

            m_typinnen = m_typinnen & lSP & "-SP (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & m_nStud - 3 & "x" & m_l4


        ElseIf Elementteilung = 2 Then

            ' The span of the first spacings is counted once with m_zcf; the stud spacings after
            ' index m_nc + 1 add m_zdf each.
            m_lel1 = Math.Round(((m_nStud - m_nc - 1) * m_zdf + m_zcf) * dv)
            Length(1) = Math.Round(m_dA * 1.5)

            Select Case m_dA
                Case 25
                    Length(1) = 40
                Case Else
                    Length(1) = Math.Round(m_dA * 1.5)
            End Select

            m_lsExisting = (m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) / 2 + Length(1) + ((m_nStud - m_nc - 1) * m_zdf + m_zcf) * m_dv
            Length(1) = 75

            m_lel1 = Length(1) + m_lel1 + m_lu
            lSP = 0
            For i As Integer = 2 To m_nc
                ' Spacings 2 to m_nc each get m_zcf*m_dv/m_nc, rounded with factor 5, and lSP
                ' accumulates them so Length(m_nc + 1) can take the remainder.
                Length(i) = MathPlus.RoundUpCommonFactor(Of Double)((m_zcf * m_dv / m_nc), 5)
                lSP = lSP + Length(i)
            Next
            Length(m_nc + 1) = m_zcf * dv - lSP
            For i As Integer = m_nc + 2 To m_nStud
                Length(i) = m_zdf * dv
            Next

            m_l1 = Length(1)
            m_l2 = Length(2)
            m_l3 = Length(3)
            m_l4 = Length(4)
            m_l5 = Length(5)
            m_l6 = Length(6)
            m_l7 = Length(7)
            m_l8 = Length(8)
            m_l9 = Length(9)
            m_l10 = Length(10)
            m_l11 = Length(11)
            m_l12 = Length(12)

            lSP = m_lu
            For i As Integer = 1 To 12
                lSP = lSP + Length(i)
            Next

            m_typinnen = m_typinnen & lSP & "-SP (" & m_l1

            For i As Integer = 2 To 12
                If Length(i) > 0.0001 Then m_typinnen = m_typinnen & "/" & Length(i) Else Exit For
            Next

        End If


        m_typinnen = m_typinnen & "/" & m_lu & ")"
        m_typinnen = Replace(m_typinnen, "1x", "")

        ' As in Get_Typ_Name_complete, for HDB_F the end length is added to the element length
        ' only after the type string is finished.
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 = m_lel1 + m_lu
        m_l = m_lel1

    End Sub

#End Region

#Region "Public Overrides"
    Public Overrides ReadOnly Property max_roh As Double
        Get
            ' Expressed as a percentage. With m_fcd = 20 and m_fsd = 435 it gives 0.425*20/435*100
            ' ≈ 1.95.
            Dim value As Double = 0.425 * m_fcd / m_fsd * 100.0
            Return value
        End Get
    End Property

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Returns True when both reinforcement ratios are within the limit, or when
    ''' m_ApproximationLevel is 1. On a violation it returns False after setting m_ErrorCode.
    ''' </summary>
    Private Function RohGreaterMaxRoh() As Boolean

        If m_ApproximationLevel = 1 Then
            Return True
        Else
            ' The limit is rounded to two decimals and given a 0.0001 tolerance. With max_roh ≈
            ' 1.954 the limit becomes 1.95, so a ratio of 1.95005 passes and 1.96 fails.
            Dim Turm As Double = Math.Round(max_roh, 2)
            Dim FehlerTurm As Double = 1 / 10000
            If Turm < m_roh_x - FehlerTurm Or Turm < m_roh_y - FehlerTurm Then
                ' The request is raised only while data is not being written back. m_ErrorCode is
                ' set either way.
                If Not m_IsDataWritingBack Then OnRequesting(New ParameterRequest(Of OkRequest)(NameOf(RohGreaterMaxRoh), OkRequest.Ok))
                m_ErrorCode = 1100 'roh ist zu groß'     'Bedingung für Gültigkeitsgrenzen ist verletzt'
                Return False
            Else
                Return True
            End If
        End If

    End Function

#End Region

End Class
