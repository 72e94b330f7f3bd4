' Builds the designation strings and element lengths for the ETA calculation, and sets the "ucrit"
' and "ua" perimeters through PerimeterCalculation. The naming routines split m_nStud studs into
' elements or spacings and write them to the shared fields m_lel1..m_lel4, m_l1..m_l12, m_l,
' m_typinnen and m_typaussen. The perimeter routines run through Get_u, which writes m_dui. Each
' caller saves m_dui, m_dua and m_PerimeterID first and restores them afterwards, so a temporary
' perimeter leaves the stored differences intact. Get_vorhua evaluates the existing spacing, then
' restores the required state, and only after it runs does RefreshPerimeters redraw "ua".
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Math
Imports SellaVia.Measurement

Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of PerimeterType, QdynBasis), IInnerPerimeterResultETA(Of PerimeterType), IOuterPerimeterResultETA(Of PerimeterType), IAnchorDistanceZoneC

#Region "Private Methods"

    ''' <summary>
    ''' Builds inner and outer designations from m_nStud, Elementteilung and m_ld. For
    ''' Elementteilung 1 the studs are split over up to four elements: the inner name carries the
    ''' first element and the outer name carries the rest. For example, m_nStud = 7 gives elements
    ''' of 3, 2 and 2 studs.
    ''' </summary>
    Protected Overrides Sub Get_Typ_Name()

        m_typ = "SOLRITO-" & m_dA & "/"
        ' Holds the same text as m_typ, so outer names share the inner prefix.
        Dim l_SOLRITOVariante As String = ("SOLRITO-" & m_dA & "/")

        ' The split is chosen only for m_nStud from 2 to 9; other counts leave m_lel1..m_lel4 and
        ' both names as they were. Example: m_nStud = 5 gives an inner element of length 2*m_ld
        ' and an outer element of length 3*m_ld.
        If Elementteilung = 1 Then
            If (m_nStud = 2) Then
                m_lel1 = 2.0 * m_ld
                m_lel2 = 0.0
                m_lel3 = 0.0
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "--"
            ElseIf (m_nStud = 3) Then
                m_lel1 = 3.0 * m_ld
                m_lel2 = 0.0
                m_lel3 = 0.0
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "--"
            ElseIf (m_nStud = 4) Then
                m_lel1 = 2.0 * m_ld
                m_lel2 = 2.0 * m_ld
                m_lel3 = 0.0
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = l_SOLRITOVariante & m_ha & "-2/" & m_lel2
            ElseIf (m_nStud = 5) Then
                m_lel1 = 2.0 * m_ld
                m_lel2 = 3.0 * m_ld
                m_lel3 = 0.0
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = l_SOLRITOVariante & m_ha & "-3/" & m_lel2
            ElseIf (m_nStud = 6) Then
                m_lel1 = 2.0 * m_ld
                m_lel2 = 2.0 * m_ld
                m_lel3 = 2.0 * m_ld
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                ' The outer elements are identical here, so the outer name gives their count and
                ' m_lel2 and m_lel3 hold the same length.
                m_typaussen = "2 x " & l_SOLRITOVariante & m_ha & "-2/" & m_lel2
            ElseIf (m_nStud = 7) Then
                m_lel1 = 3.0 * m_ld
                m_lel2 = 2.0 * m_ld
                m_lel3 = 2.0 * m_ld
                m_lel4 = 0.0
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "2 x " & l_SOLRITOVariante & m_ha & "-2/" & m_lel2
            ElseIf (m_nStud = 8) Then
                m_lel1 = 2.0 * m_ld
                m_lel2 = 2.0 * m_ld
                m_lel3 = 2.0 * m_ld
                m_lel4 = 2.0 * m_ld
                m_typinnen = m_typ & m_ha & "-2/" & m_lel1
                m_typaussen = "3 x " & l_SOLRITOVariante & m_ha & "-2/" & m_lel2
            ElseIf (m_nStud = 9) Then
                m_lel1 = 3.0 * m_ld
                m_lel2 = 2.0 * m_ld
                m_lel3 = 2.0 * m_ld
                m_lel4 = 2.0 * m_ld
                m_typinnen = m_typ & m_ha & "-3/" & m_lel1
                m_typaussen = "3 x " & l_SOLRITOVariante & m_ha & "-2/" & m_lel2
            End If
        ElseIf Elementteilung = 2 Then
            ' Elementteilung 2 uses one element described by individual spacings; array slots 1 to
            ' 12 are used and slot 0 is ignored.
            Dim l_landarray(12) As Double
            m_SK = False
            m_lu = 75.0                                                   'Länge der U-Schlaufen
            ' Example: m_dm_crit = 200, m_zcf = m_zdf = 0.75 and m_nStud = 5 give Round(150) +
            ' 2*Round(150) = 450, and adding m_lu gives 525.
            m_lel1 = Math.Round(m_zcf * m_dm_crit) + ((m_nStud - 3) * Math.Round(m_zdf * m_dm_crit))
            m_lel1 = m_lel1 + m_lu
            ' With the example values this is Round(0.2*200) = 40, so the first spacing becomes
            ' 150 - 80 = 70 and the first three spacings sum to Round(m_zcf*m_dm_crit).
            l_landarray(2) = Math.Round(((m_zcf - 0.35) / 2.0) * m_dm_crit)  'ablauf nach Exel
            l_landarray(1) = Math.Round(m_zcf * m_dm_crit) - 2.0 * l_landarray(2)
            l_landarray(3) = l_landarray(2)
            ' Repeated spacings fill slots 4 to m_nStud, so m_nStud must not exceed 12; the loop
            ' is skipped for 3 or fewer, and unused slots stay zero.
            For i = 4 To m_nStud
                l_landarray(i) = Math.Round(m_zdf * m_dm_crit)
            Next i
            m_l1 = l_landarray(1)
            m_l2 = l_landarray(2)
            m_l3 = l_landarray(3)
            m_l4 = l_landarray(4)
            m_l5 = l_landarray(5)
            m_l6 = l_landarray(6)
            m_l7 = l_landarray(7)
            m_l8 = l_landarray(8)
            m_l9 = l_landarray(9)
            m_l10 = l_landarray(10)
            m_l11 = l_landarray(11)
            m_l12 = l_landarray(12)
            ' With the example values the name ends "-5/525 (70/40/40/2x150/75)".
            m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & (m_nStud - 3) & "x" & m_l4
            m_typaussen = "--"

            m_typinnen = m_typinnen & "/" & m_lu & ")"
            ' Removes a count of one, so m_nStud = 4 shows "150" instead of "1x150".
            m_typinnen = Replace(m_typinnen, "1x", "")

            m_lel2 = 0.0
            m_lel3 = 0.0
            m_lel4 = 0.0
            m_l = m_lel1

        End If

        ' Totals all element lengths; for m_nStud = 7 in Elementteilung 1 this is 3+2+2 = 7 times
        ' m_ld.
        m_l = m_lel1 + m_lel2 + m_lel3 + m_lel4
        ' When m_SK is set, spacing details are appended; the "-2/" or "-3/" marker already in a
        ' name decides whether two or three spacings are listed.
        If m_SK Then
            If m_typinnen.Contains("-2/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
            If m_typinnen.Contains("-3/") Then m_typinnen = m_typinnen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"
            If Elementteilung = 2 Then
                If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & (2.0 * m_l2) & "/" & m_lu & ")"
                If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & (2.0 * m_l2) & "/" & (2.0 * m_l3) & "/" & m_lu & ")"
            Else
                If m_typaussen.Contains("-2/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_lu & ")"
                If m_typaussen.Contains("-3/") Then m_typaussen = m_typaussen & "  (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_lu & ")"
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a single-element designation whose prefix and loop length m_lu depend on HDBArt and
    ''' m_dA. It then derives spacings and the total length from m_zcf, m_zdf and m_dm_crit for the
    ''' chosen Elementteilung.
    ''' </summary>
    Protected Overrides Sub Get_Typ_Name_complete()
        Dim l_landarray(12) As Double
        Dim i As Integer
        m_lu = 75.0                                                   'Länge der U-Schlaufen

        ' m_lu starts at 75 and is replaced only for the m_dA values listed; other diameters keep
        ' 75.
        Select Case HDBArt
            Case EnumDictionary.eHDBArt.HDB_F
                m_typ = "SOLRITO-F-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"
            Case EnumDictionary.eHDBArt.LANLADEX_31
                m_typ = "31"
                ' Example: m_h = 250, co = 30 and cu = 30 give m_ha = 175.
                m_ha = CInt(m_h - co - cu - 15)
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
                Select Case m_dA
                    Case 14
                        m_lu = 30
                    Case 20
                        m_lu = 40
                    Case 24
                        m_lu = 50
                End Select

            Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
                m_ha = CInt(m_h - co - cu - 15)
                m_typ = "D" & m_dA & "-"
                ' Pads the stud count to two digits, for example 7 becomes "07".
                m_typinnen = m_typ & Format(m_nStud, "00") & "-" & m_ha & "-"
                Select Case m_dA
                    Case 14, 18, 20
                        m_lu = 40
                    Case 24
                        m_lu = 60
                End Select
            Case EnumDictionary.eHDBArt.LANLADEX_32
                m_typ = "32"
                m_ha = CInt(m_h - co - cu - 15)
                m_typinnen = m_typ & m_dA & "-" & m_nStud & "-" & m_ha & "-"
                Select Case m_dA
                    Case 10
                        m_lu = 30
                    Case 14, 16
                        m_lu = 40
                    Case 20
                        m_lu = 50
                    Case 25
                        m_lu = 60
                End Select
            Case Else
                m_typ = "SOLRITO-" & m_dA & "/"
                m_typinnen = m_typ & m_ha & "-" & m_nStud & "/"

        End Select

        If Elementteilung = 1 Then
            ' Example: m_zcf = m_zdf = 0.75, m_dm_crit = 200 and m_nStud = 4 give 2*Round(75) +
            ' 2*Round(150) = 450.
            m_lel1 = 2 * Math.Round(0.5 * m_zcf * m_dm_crit) + ((m_nStud - 2) * Math.Round(m_zdf * m_dm_crit))
            ' Loop length is added here for HDBcomplete and the LANLADEX types; HDB_F gets it only
            ' after the name is built, and other types never get it.
            If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 = m_lel1 + m_lu
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.PrefabricatedSlab, EnumDictionary.eSlabTyp.CastInSituSlab
                    ' For these slab types the first two spacings are fixed fractions of
                    ' m_dm_crit, independent of m_zcf; for example, 200 gives 60 and 100.
                    l_landarray(1) = Math.Round(0.3 * m_dm_crit)  'maximale überstand 30% m_d
                    l_landarray(2) = Math.Round(0.5 * m_dm_crit)
                Case Else
                    ' The first spacing is capped at half of m_dm_crit, and the second fills up to
                    ' Round(m_zcf*m_dm_crit); m_zcf = 0.75 with m_dm_crit = 200 gives 75 and 75.
                    l_landarray(1) = Math.Round(Math.Min(0.5 * m_zcf, 0.5) * m_dm_crit) 'maximale überstand 50% m_d
                    l_landarray(2) = Math.Round(m_zcf * m_dm_crit) - l_landarray(1)
            End Select


            For i = 3 To m_nStud
                l_landarray(i) = Math.Round(m_zdf * m_dm_crit)
            Next i
            ' The extra amount goes to both the first spacing and m_lel1, so the name and the
            ' length stay consistent; the RISS type below adds 20 instead.
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
                l_landarray(1) = l_landarray(1) + 30
                m_lel1 = m_lel1 + 30.0
            End If
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                l_landarray(1) = l_landarray(1) + 20
                m_lel1 = m_lel1 + 20.0
            End If

            m_l1 = l_landarray(1)
            m_l2 = l_landarray(2)
            m_l3 = l_landarray(3)
            m_l4 = l_landarray(4)
            m_l5 = l_landarray(5)
            m_l6 = l_landarray(6)
            m_l7 = l_landarray(7)
            m_l8 = l_landarray(8)
            m_l9 = l_landarray(9)
            m_l10 = l_landarray(10)
            m_l11 = l_landarray(11)
            m_l12 = l_landarray(12)
            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2
            ' Spacings from the third onward are equal, so they are shown once with their count.
            If m_nStud > 2 Then m_typinnen = m_typinnen & "/" & (m_nStud - 2) & "x" & m_l3


        ElseIf Elementteilung = 2 Then
            ' l_px is the number of leading spacings that together cover the m_zcf part.
            Dim l_px As Integer = 3
            m_lel1 = Math.Round(m_zcf * m_dm_crit) + ((m_nStud - l_px) * Math.Round(m_zdf * m_dm_crit))
            If HDBArt = EnumDictionary.eHDBArt.HDBcomplete Or IsLANLADEX3132() Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_lel1 = m_lel1 + m_lu

            If m_zcf < 0.89 Then
                ' The threshold on m_zcf picks a first spacing of 0.3 or 0.35 times m_dm_crit.
                l_landarray(1) = MathPlus.RoundUp(0.3 * m_dm_crit) 'maximale überstand 30% m_d
            Else
                l_landarray(1) = MathPlus.RoundUp(0.35 * m_dm_crit)    'überstand
            End If
            Dim l_sum As Double = l_landarray(1)
            ' With l_px = 3 this runs once and splits what is left of m_zcf*m_dm_crit in half.
            ' Example: m_zcf = 1.0 and m_dm_crit = 200 with a first spacing of 70 give Round(65) =
            ' 65.
            For i = 2 To l_px - 1
                l_landarray(i) = Math.Round((m_zcf * m_dm_crit - l_landarray(1)) / (l_px - 1)) 'zulagen
                l_sum = l_sum + l_landarray(i)
            Next
            ' The last leading spacing absorbs rounding, so the three sum to exactly
            ' Round(m_zcf*m_dm_crit); the example gives 200 - 135 = 65.
            l_landarray(l_px) = Math.Round(m_zcf * m_dm_crit) - l_sum 'letzte zulage

            For i = l_px + 1 To m_nStud
                l_landarray(i) = Math.Round(m_zdf * m_dm_crit)
            Next i

            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_31 Or HDBArt = EnumDictionary.eHDBArt.LANLADEX_32 Then
                l_landarray(1) = l_landarray(1) + 30
                m_lel1 = m_lel1 + 30.0
            End If
            If HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                l_landarray(1) = l_landarray(1) + 20
                m_lel1 = m_lel1 + 20.0
            End If
            m_l1 = l_landarray(1)
            m_l2 = l_landarray(2)
            m_l3 = l_landarray(3)
            m_l4 = l_landarray(4)
            m_l5 = l_landarray(5)
            m_l6 = l_landarray(6)
            m_l7 = l_landarray(7)
            m_l8 = l_landarray(8)
            m_l9 = l_landarray(9)
            m_l10 = l_landarray(10)
            m_l11 = l_landarray(11)
            m_l12 = l_landarray(12)

            m_typinnen = m_typinnen & m_lel1 & " (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_nStud > 3 Then m_typinnen = m_typinnen & "/" & (m_nStud - 3) & "x" & m_l4

        End If
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then
            ' SOLRITO_F shows the bottom cover instead of the loop length. cu / 10 turns mm
            ' into cm, for example 35 becomes "3.5 cm".
            m_typinnen = m_typinnen & ") cu = " & Format(cu / 10, "0.0") & " cm"
        Else
            m_typinnen = m_typinnen & "/" & m_lu & ")"
        End If

        ' Removes a count of one, as in Get_Typ_Name.
        m_typinnen = Replace(m_typinnen, "1x", "")
        ' For SOLRITO_F the loop length is added only after the name is built, so the name
        ' shows the length without loops while m_l includes them.
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 = m_lel1 + m_lu
        m_l = m_lel1

    End Sub


    ''' <summary>
    ''' Designation for a slab with a steel shear head. The name counts one more stud than m_nStud,
    ''' and it shows the sum of all spacings plus m_lu. m_lel1 is derived separately from m_d.
    ''' </summary>
    Private Sub Get_Typ_Name_complete_SteelShearHead()
        Dim l_landarray(13) As Double
        Dim i As Integer
        m_lu = 75.0                                                   'Länge der U-Schlaufen

        ' Stud count including the extra one; it must stay at most 13 to fit l_landarray.
        Dim m_fbump As Integer = m_nStud + 1
        m_typ = "SOLRITO-" & m_dA & "/"
        m_typinnen = m_typ & m_ha & "-" & (m_fbump) & "/"
        Dim l_d As Double = m_d
        ' Unused entries must stay zero, because the name sums all entries plus m_lu
        ' rather than using m_lel1.
        For i = 1 To 12 Step 1
            l_landarray(i) = 0.0
        Next
        If Elementteilung = 1 Then
            ' Example: m_fbump = 5, m_zdf = m_zcf = 0.75 and m_d = 200 give Round((2*0.75 +
            ' 0.75)*200) = 450.
            m_lel1 = Math.Round(((m_fbump - 3) * m_zdf + m_zcf) * l_d)

            ' This temporary first spacing only reduces the next two spacings and is replaced by
            ' 75 below. Example: m_dA = 14 gives 21, and then 0.3*200 - 21 = 39 for the
            ' prefabricated case.
            l_landarray(1) = Math.Round(m_dA * 1.5)
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.PrefabricatedSlab, EnumDictionary.eSlabTyp.CastInSituSlab
                    l_landarray(2) = Math.Round(0.3 * m_dm_crit) - l_landarray(1) 'ablauf nach Exel
                    l_landarray(3) = Math.Round(0.5 * m_dm_crit)
                Case Else
                    l_landarray(2) = Math.Round(Math.Min(0.5 * m_zcf, 0.5) * m_dm_crit) - l_landarray(1) 'maximale überstand 50% m_d
                    l_landarray(3) = Math.Round(m_zcf * m_dm_crit) - l_landarray(2) - l_landarray(1)
            End Select
            For i = 4 To m_fbump
                l_landarray(i) = Math.Round(m_zdf * l_d)
            Next i
            l_landarray(1) = 75.0  'nach Dissertation S 36

            ' m_lel1 grows by the fixed first spacing and the loop length.
            m_lel1 = l_landarray(1) + m_lel1 + m_lu
            m_l1 = l_landarray(1)
            m_l2 = l_landarray(2)
            m_l3 = l_landarray(3)
            m_l4 = l_landarray(4)
            m_l5 = l_landarray(5)
            m_l6 = l_landarray(6)
            m_l7 = l_landarray(7)
            m_l8 = l_landarray(8)
            m_l9 = l_landarray(9)
            m_l10 = l_landarray(10)
            m_l11 = l_landarray(11)
            m_l12 = l_landarray(12)
            ' The name length is the sum of every slot, including slot 13, plus m_lu; it can
            ' differ from m_lel1 because m_lel1 is based on m_d.
            Dim l_sum As Double = m_lu
            For i = 1 To UBound(l_landarray)
                l_sum = l_sum + l_landarray(i)
            Next i
            m_typinnen = m_typinnen & l_sum & "-SP (" & m_l1 & "/" & m_l2 & "/" & m_l3
            If m_fbump > 3 Then m_typinnen = m_typinnen & "/" & (m_fbump - 3) & "x" & m_l4

        ElseIf Elementteilung = 2 Then
            Dim l_px As Integer = 3
            ' Indices shift by one here: slots 2 to 4 cover the m_zcf part, and repeated spacings
            ' start at slot 5.
            m_lel1 = Math.Round(((m_fbump - l_px - 1) * m_zdf + m_zcf) * l_d)
            l_landarray(1) = Math.Round(m_dA * 1.5)
            If m_zcf < 0.89 Then
                l_landarray(2) = MathPlus.RoundUp(0.3 * m_dm_crit) - l_landarray(1) 'maximale überstand 30% m_d
            Else

                l_landarray(2) = MathPlus.RoundUp(0.35 * m_dm_crit) - l_landarray(1)    'überstand   '-nach Exel Ablaufen
            End If
            Dim l_sum As Double = l_landarray(2)
            For i = 3 To l_px
                l_landarray(i) = Math.Round((m_zcf * m_dm_crit - l_landarray(2) - l_landarray(1)) / (l_px - 1)) 'zulagen
                l_sum = l_sum + l_landarray(i)
            Next
            ' The last leading spacing closes the sum to Round(m_zcf*m_dm_crit), counting the
            ' temporary first spacing.
            l_landarray(l_px + 1) = Math.Round(m_zcf * m_dm_crit) - l_sum - l_landarray(1) 'letzte zulage

            For i = l_px + 2 To m_fbump
                l_landarray(i) = Math.Round(m_zdf * l_d)
            Next i
            l_landarray(1) = 75.0  'nach Dissertation S 36
            m_lel1 = l_landarray(1) + m_lel1 + m_lu
            m_l1 = l_landarray(1)
            m_l2 = l_landarray(2)
            m_l3 = l_landarray(3)
            m_l4 = l_landarray(4)
            m_l5 = l_landarray(5)
            m_l6 = l_landarray(6)
            m_l7 = l_landarray(7)
            m_l8 = l_landarray(8)
            m_l9 = l_landarray(9)
            m_l10 = l_landarray(10)
            m_l11 = l_landarray(11)
            m_l12 = l_landarray(12)
            l_sum = m_lu

            For i = 1 To UBound(l_landarray)
                l_sum = l_sum + l_landarray(i)
            Next i
            m_typinnen = m_typinnen & l_sum & "-SP (" & m_l1 & "/" & m_l2 & "/" & m_l3 & "/" & m_l4
            ' Four individual spacings are listed before the repeated group, so the group starts
            ' at m_fbump above 4.
            If m_fbump > 4 Then m_typinnen = m_typinnen & "/" & (m_fbump - 4) & "x" & m_l5
        End If

        m_typinnen = m_typinnen & "/" & m_lu & ")"
        m_typinnen = Replace(m_typinnen, "1x", "")
        If HDBArt = EnumDictionary.eHDBArt.HDB_F Then m_lel1 = m_lel1 + m_lu
        m_l = m_lel1

    End Sub

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Sets the "ucrit" perimeter distance by slab type. With a steel shear head the distance uses
    ''' m_d minus m_cSSH; for example, factor 2, m_d = 200 and m_cSSH = 50 give 300. Foundations and
    ''' bottom plates use m_ls_Acrit instead whenever it is positive. Slab types not listed leave
    ''' the perimeter unchanged.
    ''' </summary>
    Public Overrides Sub Refresh()
        'Networked or Slab with Plate or Shear Head
        If PerimeterCalculation Is Nothing Then Exit Sub
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                If m_WithSteelShearHead Then
                    PerimeterCalculation.SetUiPerimeter("ucrit", m_ucrit_fac * (m_d - m_cSSH), False)
                Else
                    PerimeterCalculation.SetUiPerimeter("ucrit", m_ucrit_fac * m_d, False)
                End If

            Case EnumDictionary.eSlabTyp.SingleFoundation
                If m_ls_Acrit > 0 Then

                    PerimeterCalculation.SetUiPerimeter("ucrit", m_ls_Acrit, False)
                Else
                    If m_WithSteelShearHead Then
                        PerimeterCalculation.SetUiPerimeter("ucrit", m_ucrit_fac * (m_d - m_cSSH), False)
                    Else
                        PerimeterCalculation.SetUiPerimeter("ucrit", 0.8 * m_d, False)
                    End If
                End If
            Case EnumDictionary.eSlabTyp.BottomPlate
                If m_ls_Acrit > 0 Then
                    PerimeterCalculation.SetUiPerimeter("ucrit", m_ls_Acrit, False)
                Else
                    If m_WithSteelShearHead Then
                        PerimeterCalculation.SetUiPerimeter("ucrit", m_ucrit_fac * (m_d - m_cSSH), False)
                    Else
                        PerimeterCalculation.SetUiPerimeter("ucrit", 1.0 * m_d, False)


                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' The order matters: the service is emptied, "ucrit" is set again, and "ua" is redrawn only
    ''' after Get_vorhua has run once and set the flag.
    ''' </summary>
    Public Sub RefreshPerimeters()
        If PerimeterCalculation Is Nothing Then Exit Sub
        PerimeterService.Clear()
        Refresh()
        If m_allowRefreshPerimeterUa Then
            Get_vorhua()
        End If
    End Sub

    Public Overrides Sub Clear()
        ' m_ls_Acrit is reset before Refresh so a single foundation falls back to the m_d based
        ' distance instead of the old value.
        m_ls_Acrit = 0
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then Me.Refresh()
        MyBase.Clear()
    End Sub

#End Region


#Region "Protected Methods"

    ''' <summary>
    ''' Draws the perimeter with the current m_PerimeterID at distance ls and stores gross minus net
    ''' length in m_dui. It returns the net length in millimetres, so callers set m_PerimeterID
    ''' first.
    ''' </summary>
    Protected Overrides Function Get_u(ls As Double) As Double

        '.......................
        PerimeterCalculation.SetUiPerimeter(m_PerimeterID, ls, False)
        m_dui = PerimeterService(m_PerimeterID).Gross.length(Linear.mm) - PerimeterService(m_PerimeterID).Net.length(Linear.mm)
        Return PerimeterService(m_PerimeterID).Net.length(Linear.mm)
        '.......................

    End Function


    Protected Sub Get_ua_TMP()

        Dim l_PerimeterID As String = m_PerimeterID
        ' Draws under "tmp" so the stored "ua" perimeter is not replaced while the existing
        ' spacing is evaluated.
        m_PerimeterID = "tmp"

        '.......................
        Dim l_dui = m_dui
        ' Example: m_ls = 300, factor 1.5 and m_d = 200 give a distance of 600.
        m_ua_HDB = Get_u(m_ls + m_DistanceFactor_ua * m_d)

        ' The difference measured for this perimeter is moved into m_dua, and m_dui gets back its
        ' earlier value.
        m_dua = m_dui
        m_dui = l_dui
        '.......................

        m_PerimeterID = l_PerimeterID

    End Sub


    ''' <summary>
    ''' Same as Get_ua_TMP but draws under "ua", so the result stays in the service.
    ''' </summary>
    Protected Overrides Sub Get_ua()

        Dim l_PerimeterID As String = m_PerimeterID
        m_PerimeterID = "ua"

        '.......................
        Dim l_dui = m_dui
        m_ua_HDB = Get_u(m_ls + m_DistanceFactor_ua * m_d)
        m_dua = m_dui
        m_dui = l_dui

        '.......................
        m_PerimeterID = l_PerimeterID

    End Sub


    ''' <summary>
    ''' Records the outer perimeter for the required ls, then evaluates it for the existing ls.
    ''' m_ls, m_ua_HDB and m_VEd are restored so the required state stays current. Example:
    ''' ls = 300, factor 1.5, d = 200 gives an outer radius of 600.
    ''' </summary>
    Protected Overrides Function Get_vorhua() As Boolean

        ' These values are overwritten by the evaluation below and put back afterwards.
        Dim l_VEd = m_VEd
        Dim l_ls = m_ls
        Dim l_ua_SOLRITO = m_ua_HDB

        '.......................
        m_r_out_req = m_ls + (m_DistanceFactor_ua * m_d)
        m_erf_ua_HDB = m_ua_HDB
        m_erf_ls = m_ls
        m_BETA_red_erfls = m_BETA_red

        ' Switches to the existing spacing so Get_ua_TMP and Get_VRd_ct_a work on the provided
        ' layout.
        m_ls = m_lsExisting
        Get_ua_TMP()
        Get_VRd_ct_a()
        m_r_out_prov = m_ls + (m_DistanceFactor_ua * m_d)
        m_vorh_ua = m_ua_HDB

        ' Takes the perimeter type left in m_TempPerimeterType by the calls above.
        m_OuterPerimeterType = m_TempPerimeterType
        '.......................

        m_VEd = l_VEd

        If m_IsUaRequired Then

            ' Other slab types always redraw "ua"; a single foundation redraws it only when m_ax
            ' lies beyond the outer radius. With a radius of 600, m_ax = 700 redraws it and 500
            ' does not.
            If m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation OrElse m_ax > m_lsExisting + (m_DistanceFactor_ua * m_d) Then

                Dim l_PerimeterID As String = m_PerimeterID
                m_PerimeterID = "ua"

                ' This call goes through the override, which keeps m_dui and m_dua unchanged.
                PerimeterCalculationSetUiPerimeter("ua", m_lsExisting + (m_DistanceFactor_ua * m_d))

                m_PerimeterID = l_PerimeterID

            End If

        End If

        m_ls = l_ls
        m_ua_HDB = l_ua_SOLRITO
        ' From now on RefreshPerimeters also recomputes the outer perimeter.
        m_allowRefreshPerimeterUa = True

    End Function


    ''' <summary>
    ''' Sets a perimeter while keeping m_dui and m_dua, which the drawing call would otherwise leave
    ''' changed.
    ''' </summary>
    Protected Overrides Sub PerimeterCalculationSetUiPerimeter(id As String, ls As Double)

        If PerimeterCalculation Is Nothing Then Exit Sub

        Dim l_dui = m_dui
        Dim l_dua = m_dua
        PerimeterCalculation.SetUiPerimeter(id, ls, False)
        m_dui = l_dui
        m_dua = l_dua

    End Sub


    ''' <summary>
    ''' Returns False only for a single foundation with a manual m_SIGMA_0 below half of m_VEdInput
    ''' divided by m_lx*m_ly, and only when the user answers Yes. In that case m_ErrorCode is also
    ''' set. Example: 1000/(2*2)*0.5 gives a limit of 125.
    ''' </summary>
    Protected Function IsSIGMALowerLimitOK() As Boolean
        'L 16

        If m_SlabTyp.Equals(EnumDictionary.eSlabTyp.SingleFoundation) AndAlso Not m_IsSigma0Auto Then
            Dim l_limit = m_VEdInput / (m_lx * m_ly) * 0.5
            If m_SIGMA_0 < l_limit Then
                ' While data is written back, no question is asked and the check passes.
                If m_IsDataWritingBack Then
                    Return True
                Else
                    Dim l_parameterRequest As New ParameterRequest(Of YesNoRequest)("Sigma0LessThenVEd_Div_AFund",
                                                                                     YesNoRequest.No,
                                                                                     New KeyValuePair(Of String, Double)("VEd_Div_AFund", l_limit))
                    ' The request starts with No, so the check fails only if a handler sets Yes.
                    OnRequesting(l_parameterRequest)
                    If l_parameterRequest.Answer = YesNoRequest.Yes Then
                        m_ErrorCode = eErrorCode.Sigma0LessThenVEd_Div_AFund
                        Return False
                    End If
                End If

            End If

        End If

        Return True

    End Function


#End Region


End Class

''' <summary>
''' Error codes the ETA calculation sets by name; the number is what ErrorCode reports.
''' </summary>
Public Enum eErrorCode
    ''' <summary>
    ''' Reported value when the manual soil pressure is below the limit and the user confirms.
    ''' </summary>
    Sigma0LessThenVEd_Div_AFund = 1410
End Enum
