' Adds four calculation steps and one helper to the punching-shear calculation: a seismic minimum
' shear reinforcement derived from the concrete class, minimum bar lengths chosen by the geometry
' case, a price estimate and layout proposals for inclined bars. All of them communicate through
' the class's m_ fields. Get_AsDIN4149 reads earlier shear-check results and the current m_AsC,
' then overwrites m_AsC, so it must run after those values exist. The detailing proposals read
' m_Asw_bu_bars_req and m_dm_crit, which must already be set. The derived classes at the end
' differ only in the values their constructors assign after the base constructor.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Math

Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis)
    Implements IInnerPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
    Implements IOuterPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
    Implements IAnchorDistanceZoneC

    Private Sub Get_AsDIN4149()
        '23298 Source: Benutzerdefiniert
        'BAP3: AsDIN4149 schon bei Planung berechnen, damit Übergabe auch mit XML möglich
        Dim Asw3 As Double, Asw4 As Double
        ' Trim plus both spellings accept the class with or without a space after "C". Any other
        ' class throws before a field or report line is written, so adding a concrete class means
        ' adding a case here.
        Select Case Trim(m_Beton)
            Case "C20/25", "C 20/25"
                m_minRohDIN4149 = 0.7
                '.Roh_min ≤ 0,7 %0  C20/25
            Case "C25/30", "C 25/30"
                m_minRohDIN4149 = 0.83
                '≤ 0.83 %0 C25/30
            Case "C30/37", "C 30/37"
                m_minRohDIN4149 = 0.93
                '≤ 0,93 %0  C30/37
            Case "C35/45", "C 35/45"
                m_minRohDIN4149 = 1.02
                '≤ 1,02 %0  C35/45
            Case "C40/50", "C 40/50"
                m_minRohDIN4149 = 1.12
                '≤ 1,12 %0  C40/50
            Case "C45/55", "C 45/55"
                m_minRohDIN4149 = 1.21
                '≤ 1,21 %0  C45/55
            Case "C50/60", "C 50/60"
                m_minRohDIN4149 = 1.31
                '≤ 1,31 %0  C50/60
            Case Else
                Throw New NotImplementedException($"Get_AsDIN4149 : {m_Beton} is not implemented.")
        End Select
        ' For ESLD the spacing is m_ld; every other type uses 3/4·d, e.g. d = 200 gives sw = 150.
        Dim ld_sw As Double
        Select Case m_HDBArt
            Case EnumDictionary.eHDBArt.ESLD
                ld_sw = m_ld
            Case Else
                ld_sw = 3 / 4 * m_d
        End Select
        ' The ratio is given per mille, hence /1000. Example: 0.83 (C25/30), sw = 150, u = 2000
        ' gives 0.83/1000·150·2000 = 249 mm².
        m_As2DIN4149 = m_minRohDIN4149 / 1000 * ld_sw * m_u35h
        'C2 paragraph 9.8(5) Eq. (9.11)
        PlusRTF.fOutText("</u/Erdbebenbemessung:/>")
        PlusRTF.fOutText()
        PlusRTF.fOutText("A</t/sw/> (2 Anker in C) = " & Format(m_As2DIN4149, "0.00") & " mm²")
        PlusRTF.fOutText("sw (2 Anker in C) = " & Format(ld_sw, "0.00") & " mm")
        PlusRTF.fOutText()
        ' With a small interval the three-anchor spacing is d/2, e.g. 100 for d = 200, giving 166
        ' mm² with the numbers above. Otherwise the two-anchor value is reused unchanged.
        If m_Small_Interval Then
            m_As3DIN4149 = m_minRohDIN4149 / 1000 * 1 / 2 * m_d * m_u35h
            'C2 paragraph 9.8(5) Eq. (9.11)
            PlusRTF.fOutText("A</t/sw/> (3 Anker in C) = " & Format(m_As3DIN4149, "0.00") & " mm²")
            PlusRTF.fOutText("sw (3 Anker in C) = " & Format(1 / 2 * m_d, "0.00") & " mm")
        Else
            'für den alten Fall nach DIN-FB 105
            m_As3DIN4149 = m_As2DIN4149
            PlusRTF.fOutText("A</t/sw/> (3 Anker in C) = " & Format(m_As3DIN4149, "0.00") & " mm²")
            PlusRTF.fOutText("sw (3 Anker in C) = " & Format(ld_sw, "0.00") & " mm")
        End If
        ' The per-anchor areas are multiplied out: 2·249 = 498 for two anchors and 3·166 = 498 for
        ' three.
        Asw3 = 2 * m_As2DIN4149
        Asw4 = 3 * m_As3DIN4149
        ' And binds tighter than Or, so the Not covers four exceedance tests: the slab shear check
        ' (or, for bottom plates and single foundations, the VEd·β check), the maximum-capacity
        ' check, and the u0 check outside ETAD. The branch is taken only when none of these is
        ' exceeded and the dynamic value is at most 0.0001.
        If Not (Not (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) And Not (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) And m_vEdcrit_m > m_vRd_ct_m_crit Or
                (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) And m_VEd_BetaFak > m_VRd_ct Or
                m_VEd_BetaFak + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak > m_VRd_max_HDB Or
                (m_DesignCode <> "ETAD" AndAlso m_VEdInput * m_BETAfak > m_VRd_max_u0)) And
                m_VEddynMax_Vrdct <= 0.0001 Then 'Flag Nachweis ohne Durchst zu führen
            ' In this branch the seismic area replaces m_AsC outright rather than being compared
            ' with it.
            m_AsC = Asw3
            m_ConstructiveDIN4149 = True
            m_DecisiveReinforcement = EDecisiveCalculation.AsC_for_Seismic_Design
        Else
            ' The decisive-reinforcement flag changes only when the seismic area is larger;
            ' Math.Max then keeps whichever area is greater.
            If m_AsC < Asw3 Then
                m_DecisiveReinforcement = EDecisiveCalculation.Original_Vrdct_not_relevant
            End If
            m_AsC = Math.Max(m_AsC, Asw3)
        End If
        ' The ratio scales m_AsC up to the three-anchor demand. Example: Asw4 = 600, m_AsC = 498
        ' gives 1.205. When Asw4 does not exceed m_AsC the field is not assigned here.
        If Asw4 > m_AsC Then
            m_AscCorrection = Asw4 / m_AsC
        End If
        PlusRTF.OutText()
        PlusRTF.OutText("As Erdbeben (2 Anker)  = " & Format(Asw3, "0.0") & " mm² (" & Format(Asw3 / 100, "0.00") & " cm²)")
        PlusRTF.OutText("As Erdbeben (3 Anker)  = " & Format(Asw4, "0.0") & " mm² (" & Format(Asw4 / 100, "0.00") & " cm²)")
        PlusRTF.OutText("Korrekturwert = " & Format(m_AscCorrection, "0.000"))
        PlusRTF.OutText()
    End Sub

    ''' <summary>
    ''' Single foundations are skipped entirely. Each case picks, per direction, the larger of
    ''' column size + lsExisting + ua-factor·d and column size + 3d, doubling both terms when bars
    ''' anchor on both sides. Example: A = 300, ls = 500, factor 1.5, d = 200 gives
    ''' max(300+1000+600, 300+1200) = 1900. One-sided cases add the edge distance m_c or m_E after
    ''' the maximum. Cases not listed leave the lengths unchanged.
    ''' </summary>
    Protected Overridable Sub Calculation_Minimum_Bar_Length()
        If m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation Then
            Select Case m_Fall
            Case 1, 10 '8) Spannweite und Perimeter 2a inkl. Säule
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_A + 6 * m_d)
                m_l_bar_y = Math.Max(m_B + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_B + 6 * m_d)
            Case 2 '1/5) Ecken, Spannweite klein und Schenkel in x-Richtung
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_A + 6 * m_d)
                m_l_bar_y = Math.Max(m_B + m_lsExisting + m_DistanceFactor_ua * m_d, m_B + 3 * m_d) + m_E
            Case 3 '4) keine Schenkel in x-Richtung
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d) + m_c
                m_l_bar_y = Math.Max(m_B + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_B + 6 * m_d)
            Case 4 '2) keine Schenkel
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d) + m_c
                m_l_bar_y = Math.Max(m_B + m_lsExisting + m_DistanceFactor_ua * m_d, m_B + 3 * m_d) + m_E
            ' Cases 5 to 8 take the y length from m_A instead of m_B; here y is copied from x.
            Case 5 '8) Spannweite und Perimeter 2a inkl. Säule
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_A + 6 * m_d)
                m_l_bar_y = m_l_bar_x
            Case 6 '1/5) Ecken, Spannweite klein und Schenkel in x-Richtung
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_A + 6 * m_d)
                m_l_bar_y = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d) + m_E
            Case 7 '2) keine Schenkel
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d) + m_c
                m_l_bar_y = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d) + m_E
            ' Besides the total, cases 8 and 9 store the part beyond the column (length minus
            ' column size) with its own formula.
            Case 8 '3) Spannweite groß
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d)
                m_l_bar_y = Math.Max(m_A + m_lsExisting + m_DistanceFactor_ua * m_d, m_A + 3 * m_d)
                m_l_bar_x_Slablength = m_l_bar_x - m_A
                m_l_bar_x_Slablength_Formula = "{0} + l</BOT/bd/>"
            Case 9 '6/7) Spannweite klein, Schenkel in y-Richtung, Minimallänge nur in x-Richtung
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Max(m_A + 2 * m_lsExisting + 2 * m_DistanceFactor_ua * m_d, m_A + 6 * m_d)
                m_l_bar_y = Math.Max(m_B + m_lsExisting + m_DistanceFactor_ua * m_d, m_B + 3 * m_d)
                m_l_bar_y_Slablength = m_l_bar_y - m_B
                m_l_bar_y_Slablength_Formula = "{0} + l</BOT/bd/>"
            End Select

            ' The formulas keep a {0} placeholder for later formatting; this step only swaps the
            ' multiplication sign and adjusts the tag.
            m_l_bar_x_Formula = m_l_bar_x_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")
            m_l_bar_y_Formula = m_l_bar_y_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")

        End If
    End Sub

    ''' <summary>
    ''' The cost is rebuilt from zero on each call. The shear-head price is added first, so when no
    ''' reinforcement is needed the early exit leaves only that amount.
    ''' </summary>
    Private Sub Get_Cost()
        m_Cost = 0.0#
        Dim Preis As Double = 0.0#

        If m_WithSteelShearHead = True Then
            m_Cost += DirectCast(m_SteelShearHead, ISSHProperties).PF
        End If

        If Not m_Is_As_necessary Then
            Exit Sub
        End If

        Select Case m_HDBArt

            Case EnumDictionary.eHDBArt.ST,
                     EnumDictionary.eHDBArt.BA,
                     EnumDictionary.eHDBArt.ESLD

                ' The unit price rises linearly with m_ha from the 135 reference. Example: dA =
                ' 16, ha = 235 gives 4.61 + 0.112·100/10 = 5.73. For diameters 11, 13, 15 or any
                ' unlisted value Preis stays 0, so studs add nothing.
                Select Case m_dA
                    Case 10
                        Preis = 3.18 + 0.053 * (m_ha - 135) / 10
                    Case 12
                        Preis = 3.18 + 0.062 * (m_ha - 135) / 10
                    Case 14
                        Preis = 3.92 + 0.081 * (m_ha - 135) / 10
                    Case 16
                        Preis = 4.61 + 0.112 * (m_ha - 135) / 10
                    Case 20
                        Preis = 5.43 + 0.084 * (m_ha - 135) / 10
                    Case 25
                        Preis = 8.51 + 0.14 * (m_ha - 135) / 10
                    Case 11
                    Case 13
                    Case 15
                End Select

                ' The total is price per stud × studs per element × element count. Types other
                ' than ST, BA and ESLD add nothing.
                m_Cost += (Preis * m_nStud) * m_Elementanzahl

        End Select

    End Sub


    ''' <summary>
    ''' Returns the largest listed diameter not above 0.08·d, capped at 25. Example: d = 220 gives
    ''' 17.6 and returns 16. Below 10 it returns 0, which later yields no proposals.
    ''' </summary>
    Private Function Max_Diameter_bu_bars(d As Double) As Integer
        Dim Dm As Double = 0.08 * d  ' as per ETA

        Select Case Dm
            Case >= 32.0
                Return 25
            Case >= 28.0
                Return 25
            Case >= 25.0
                Return 25
            Case >= 20.0
                Return 20
            Case >= 16.0
                Return 16
            Case >= 14.0
                Return 14
            Case >= 12.0
                Return 12
            Case >= 10.0
                Return 10
            Case Else
                Return 0
        End Select

    End Function

    Private Function GetDetailingProposalForInclindedBars() As ETADetailingProposalForInclindedBars()
        ' Proposals exist only with a steel shear head on a slab that is neither a bottom plate
        ' nor a single foundation; every other case returns an empty array, not Nothing.
        If Not (m_WithSteelShearHead AndAlso (Not (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) And Not (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation))) Then
            Return Array.Empty(Of ETADetailingProposalForInclindedBars)
        End If

        Dim lst As List(Of ETADetailingProposalForInclindedBars) = New List(Of ETADetailingProposalForInclindedBars)

        ' this is the reference point from which on the transferred forces are totally transferred to the concrete. So we start at this distance.
        Dim diam_max As Integer = Max_Diameter_bu_bars(m_dm_crit)

        ' List for the possible diameter of bu_bars with respect to the concrete element dimensions
        Dim lst_diam As List(Of Integer) = New List(Of Integer)
        lst_diam.Add(25)
        lst_diam.Add(20)
        lst_diam.Add(16)
        lst_diam.Add(14)
        lst_diam.Add(12)
        lst_diam.Add(10)

        Dim iloop As Integer = 0

        ' creating the number of possible bars in each dimension,
        ' restricting to only 2 bars for the moment

        lst_diam.Where(Function(n)
                           ' The counter is raised before it is tested, so the first three
                           ' qualifying diameters pass and the fourth gets 4. ToList runs the
                           ' filter once, so the proposals are the three largest allowed diameters
                           ' in descending order.
                           If n <= diam_max Then
                               iloop += 1
                           End If
                           Return n <= diam_max AndAlso iloop < 4
                       End Function).ToList.ForEach(
                           Sub(ds)
                               ' Half of the required area goes to each direction and is rounded
                               ' up to whole bars. Example: 1200 mm² with ds = 16 (201.06 mm²
                               ' each) gives 600/201.06 = 2.98, so 3 bars per direction, 6 in
                               ' total, providing 1206.4 mm². The minimum bend diameter is 10·ds.
                               Dim nsw_bu_total As Integer = MathPlus.RoundUp(Of Integer)(Me.m_Asw_bu_bars_req / 2.0 / (Math.PI / 4.0 * Math.Pow(ds, 2)))
                               Dim Asw_bu_bars_prov As Double = 2 * nsw_bu_total * (Math.PI / 4.0 * Math.Pow(ds, 2))
                               Dim prop As New ETADetailingProposalForInclindedBars With {.nsw_bu_X = nsw_bu_total, .nsw_bu_Y = nsw_bu_total,
                                                                                          .nsw_bu_total = 2 * nsw_bu_total,
                                                                                          .Diameter = ds, .min_D = ds * 10,
                                                                                          .Asw_bu_bars_prov = Asw_bu_bars_prov}
                               lst.Add(prop)
                           End Sub)

        Return lst.ToArray

    End Function

End Class

#Region "Kerndefinitionen"

<Serializable>
Public Class ETAESCalculation
    Inherits ETACalculation

    ' --- Einstellung für ETA Innendämmung ----'
    Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)

        'Every ETA need a elaboration and change before
        m_Alfa = 1.0#
        ' Both values are assigned after the base constructor, so they override whatever it set.
        ' Only this variant changes min_BETA_red.
        min_BETA_red = 1.15

    End Sub

End Class

<Serializable>
Public Class ETAPLCalculation
    Inherits ETACalculation

    Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        ' Like the other variants below, this only resets m_Alfa to 1.0 after base construction.
        MyBase.New(serviceContainer, calculationKernelService)
        'Every ETA need a elaboration and change before
        m_Alfa = 1.0#

    End Sub

End Class

<Serializable>
Public Class ETANLCalculation
    Inherits ETACalculation

    Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        'Every ETA need a elaboration and change before
        m_Alfa = 1.0#

    End Sub

End Class

<Serializable>
Public Class ETAITCalculation
    Inherits ETACalculation

    Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        'Every ETA need a elaboration and change before
        m_Alfa = 1.0#

    End Sub

End Class

<Serializable>
Public Class ETAFRCalculation
    Inherits ETACalculation

    Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        'Every ETA need a elaboration and change before
        m_Alfa = 1.0#

    End Sub
End Class

#End Region
