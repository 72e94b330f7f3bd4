''' <summary>
''' Overrides punching-shear steps of ETACalculation for slabs, single foundations and bottom
''' plates: effective column size, resistance factors, maximum resistance, the VEd check and the
''' loaded perimeter. IsBladeColumn sets m_dm_crit and the effective sides m_a1/m_b1, then copies
''' the results to ST and raises CreateGeometryModelAction. Calculation_CRdc reads m_dm_crit.
''' Calculation_VRd_max reads the CRdc factors and sets m_VRdMaxPreFactor, which IsVEdGreaterVRdmax
''' reuses. So IsBladeColumn must run before Calculation_CRdc, and Calculation_CRdc before both of
''' those. Calculation_u0_VRd_max builds its perimeter from the same m_a1/m_b1.
''' </summary>
<Serializable>
Public Class ETAACalculation : Inherits ETACalculation

#Region "Public Constructor"
    Public Sub New(serviceContainer As Contracts.IApplicationService, calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        m_Alfa = 1
        m_alpha_ct = 1
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Calculation_VRd_max and IsVEdGreaterVRdmax apply the 1.2 factor only when this equals
    ''' "ETAD".
    ''' </summary>
    Public Overrides Property DesignCode As String
        Get
            Return m_DesignCode
        End Get
        Set
            If Not m_DesignCode = Value Then
                m_DesignCode = Value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property max_roh As Double
        Get
            ' Takes 0.4·fcd/fyd as a percentage, rounded to two decimals and capped at 2. Example:
            ' fcd = 17, fyk = 500 and γS = 1.15 give 6.8/434.78 = 1.56.
            Return Math.Min(Math.Round(0.4 * m_fcd / (m_fyk / m_GAMMA_S) * 100, 2), 2)
        End Get
    End Property
#End Region

#Region "Public Methods"
    Protected Overrides Sub Calculation_CRdc()
        Dim lambda As Double = 0.18   'λcal (ETA-12/0006 Nr. 5.5.2.4-1)

        ' Both factors start at λ/γC, which is 0.12 for γC = 1.5. Any case the branches below skip
        ' keeps this value.
        m_CRdc_ucrit = lambda / m_GAMMA_C
        m_CRdc_VRdMax = m_CRdc_ucrit

        ' And and AndAlso share precedence, so this reads (not case 8 and not case 9) AndAlso
        ' (slab with u0/dm < 4). Example: u0/dm = 2 gives 0.12·0.8 = 0.096, and the floor 0.15/1.5
        ' = 0.1 governs.
        If Not m_Fall = 8 And Not m_Fall = 9 AndAlso If(m_SlabTyp = EnumDictionary.eSlabTyp.CastInSituSlab Or m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab, m_u0 / m_dm_crit < 4, False) Then
            m_CRdc_VRdMax = Math.Max(lambda / m_GAMMA_C * (0.1 * m_u0 / m_dm_crit + 0.6), 0.15 / m_GAMMA_C)
        ElseIf m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
            m_CRdc_ucrit = lambda / m_GAMMA_C
            m_CRdc_VRdMax = 0.18 / m_GAMMA_C
            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation And ShearSlenderness <= 2 Then
                m_CRdc_VRdMax = 0.15 / m_GAMMA_C
            End If
        End If

        ' The cube-root term is shared with the next line, and both results are floored at
        ' m_min_vRd_ct_m_crit.
        m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * Math.Pow(m_roh_crit * m_fck, 0.33333333333333331) * m_dm_crit
        m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit)

        m_VRdc_VRdMax_m = Math.Max(m_CRdc_VRdMax * m_kappa * Math.Pow(m_roh_crit * m_fck, 0.33333333333333331) * m_dm_crit, m_min_vRd_ct_m_crit)

        ' Uses the full m_d, not m_dm_crit. The factor is capped at 2, which d = 200 reaches
        ' exactly, and d = 800 gives 1.5.
        m_kappa_a = Math.Min(2, 1 + Math.Sqrt(200 / m_d))
        ' This coefficient holds only for d ≤ 600; the branches below overwrite it for larger d.
        m_min_vRd_ct_m_a = 0.0525 / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(m_fck) * m_d
        ' The ≥ 800 test comes first, so the interpolating branch only covers 600 < d < 800.
        ' The interpolation runs on m_d. Example: d = 700 gives 0.0525 − 0.0075 =
        ' 0.045.
        If m_d >= 800 Then
            m_min_vRd_ct_m_a = 0.0375 / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(m_fck) * m_d
        ElseIf m_d > 600 Then
            m_min_vRd_ct_m_a = (0.0525 - 0.015 * (m_d - 600) / 200) / m_GAMMA_C * Math.Pow(m_kappa_a, 1.5) * Math.Sqrt(m_fck) * m_d
        End If

        m_CRdc_a = lambda / m_GAMMA_C
    End Sub

    Public Overrides Function IsBladeColumn() As Boolean
        ' Every side limit below scales with this depth, so a larger penetration depth shrinks the
        ' effective section.
        m_dm_crit = m_d - m_hA_PenetrationDepth

        Select Case m_Fall
            Case 1
                Dim aTemp As Double
                Dim bTemp As Double
                ' The shorter side is limited to 2.8·dm. The longer side is limited to 2× the
                ' shorter side and to 5.6·dm minus the shorter effective side. Example: A = 1000,
                ' B = 300 and dm = 200 give b1 = 300 and a1 = min(600, 820) = 600, so a is
                ' reduced.
                If m_A >= m_B Then
                    bTemp = Math.Min(m_B, 2.8 * m_dm_crit)
                    m_b1 = Math.Min(bTemp, m_B)
                    aTemp = Math.Min(2 * m_B, 5.6 * m_dm_crit - m_b1)
                    m_a1 = Math.Min(aTemp, m_A)
                Else 'also m_A < m_B
                    aTemp = Math.Min(m_A, 2.8 * m_dm_crit)
                    m_a1 = Math.Min(aTemp, m_A)
                    bTemp = Math.Min(2 * m_A, 5.6 * m_dm_crit - m_a1)
                    m_b1 = Math.Min(bTemp, m_B)
                End If
                ' Negative when the effective perimeter 2(a1+b1) exceeds 11·dm. That alone flags
                ' the column even when no side was cut.
                Dim mB_Stiefel As Double = 11 * m_dm_crit - 2 * (m_a1 + m_b1)

                ' The 0.01 tolerance keeps floating-point noise from setting the flag.
                m_aIsBladeColumn = Math.Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = Math.Abs(m_B - m_b1) > 0.01
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or mB_Stiefel < 0
                ST.a1 = m_a1 / 10 'standard specifies mm; ST uses cm
                ST.b1 = m_b1 / 10 'standard specifies mm; ST uses cm
                m_IsBladeColumn = ST.IsBladeColumn
                ' Raised after a1, b1 and the flags are final, so a handler sees the new geometry.
                ' With no handler it does nothing.
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = ST.IsBladeColumn

            Case 2
                Dim aTemp As Double
                Dim bTemp As Double = Math.Min(m_B, 2.8 * m_dm_crit)
                m_b1 = Math.Min(bTemp, m_B)
                aTemp = Math.Min(2 * m_B, 5.6 * m_dm_crit - m_b1)
                m_a1 = Math.Min(aTemp, m_A)

                ' The check uses the reduced b1. b1 is then reset to the full B, so side b is
                ' never flagged in this case.
                Dim mB_Stiefel As Double = 11 * m_dm_crit - 2 * (m_a1 + m_b1)

                m_b1 = m_B

                m_aIsBladeColumn = Math.Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = False
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or mB_Stiefel < 0
                ST.a1 = m_a1 / 10 'standard specifies mm; ST uses cm
                ST.b1 = m_b1 / 10 'standard specifies mm; ST uses cm
                m_IsBladeColumn = ST.IsBladeColumn
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = ST.IsBladeColumn

            Case 3
                Dim aTemp As Double = Math.Min(m_A, 2.8 * m_dm_crit)
                m_a1 = Math.Min(aTemp, m_A)
                Dim bTemp As Double = Math.Min(2 * m_A, 5.6 * m_dm_crit - m_a1)
                m_b1 = Math.Min(bTemp, m_B)

                Dim mB_Stiefel As Double = 11 * m_dm_crit - 2 * (m_a1 + m_b1)

                ' Mirror of case 2: a1 returns to the full A after the perimeter check, and only
                ' side b can be flagged.
                m_a1 = m_A

                m_aIsBladeColumn = False
                m_bIsBladeColumn = Math.Abs(m_B - m_b1) > 0.01
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or mB_Stiefel < 0
                ST.a1 = m_a1 / 10 'standard specifies mm; ST uses cm
                ST.b1 = m_b1 / 10 'standard specifies mm; ST uses cm
                m_IsBladeColumn = ST.IsBladeColumn
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = ST.IsBladeColumn

            Case 9
                Dim aTemp As Double = Math.Min(a, 2.8 * m_dm_crit)
                m_a1 = Math.Min(aTemp, a)
                Dim bTemp As Double = Math.Min(2 * a, 5.6 * m_dm_crit - a1)
                m_b1 = Math.Min(bTemp, b)

                Dim mBStiefel As Double = 11 * m_dm_crit - 2 * (m_a1 + m_b1)

                ' As in case 2, the full B replaces b1 after the perimeter check.
                m_b1 = m_B
                m_aIsBladeColumn = Math.Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = False
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or mBStiefel < 0
                ST.a1 = m_a1 / 10 'standard specifies mm; ST uses cm
                ST.b1 = m_b1 / 10 'standard specifies mm; ST uses cm
                m_IsBladeColumn = ST.IsBladeColumn
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = ST.IsBladeColumn

            Case 10
                Dim bTemp As Double
                Dim aTemp As Double
                Dim mBStiefel As Double
                ' The shape has semicircular ends whose diameter is the shorter side, which always
                ' stays unreduced.
                If m_A >= m_B Then
                    m_b1 = m_B
                    aTemp = Math.Min(2 * m_B, 5.6 * m_dm_crit - m_b1)
                    m_a1 = Math.Min(aTemp, m_A)

                    ' Keeps the straight part a1 − b1 from going negative in the perimeter below.
                    If m_a1 < m_B Then m_a1 = m_B

                    mBStiefel = 11 * m_dm_crit - (m_b1 * Math.PI + 2 * (m_a1 - m_b1))
                Else 'also m_A < m_B
                    m_a1 = m_A
                    bTemp = Math.Min(2 * m_A, 5.6 * m_dm_crit - m_a1)
                    m_b1 = Math.Min(bTemp, m_B)
                    If m_b1 < m_A Then m_b1 = m_A

                    mBStiefel = 11 * m_dm_crit - (m_a1 * Math.PI + 2 * (m_b1 - m_a1))
                End If

                m_aIsBladeColumn = Math.Abs(m_A - m_a1) > 0.01
                m_bIsBladeColumn = Math.Abs(m_B - m_b1) > 0.01
                ST.IsBladeColumn = m_aIsBladeColumn Or m_bIsBladeColumn Or mBStiefel < 0
                ST.a1 = m_a1 / 10 'standard specifies mm; ST uses cm
                ST.b1 = m_b1 / 10 'standard specifies mm; ST uses cm
                m_IsBladeColumn = ST.IsBladeColumn
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = ST.IsBladeColumn

            ' Other cases take no reduction, but the geometry callback still runs with the full
            ' sides.
            Case Else
                m_aIsBladeColumn = False
                m_bIsBladeColumn = False
                ST.IsBladeColumn = False
                m_IsBladeColumn = False
                m_a1 = m_A
                m_b1 = m_B
                CreateGeometryModelAction?.Invoke()
                IsBladeColumn = False
        End Select
    End Function

    Protected Overrides Sub Calculation_VRd_max()
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                ' Factor for slabs; a true m_DIN4149 lowers it to 1.4.
                m_VRdMaxPreFactor = 1.96
                'DIN EN 1992-1-1:2011-01 NA:2011-01 NCI Zu 6.4.5 (3)
                If m_DIN4149 Then m_VRdMaxPreFactor = 1.4

                ' NA, NDP AND NCC     => ETA-12/0006 Nr. 5.5.2.4-2
                m_VRd_max_HDB = m_VRdMaxPreFactor * m_VRdc_VRdMax_m * m_ucrit

            Case EnumDictionary.eSlabTyp.SingleFoundation '2.4.3
                m_VRdMaxPreFactor = 1.5
                'DIN EN 1992-1-1:2011-01 NA:2011-01 NCI Zu 6.4.5 (3)
                If m_DIN4149 Then m_VRdMaxPreFactor = 1.4


                ' For single foundations the 1.2 factor needs both "ETAD" and shear slenderness
                ' above 2.
                Dim FactorBtaVrd As Double = 1

                If m_DesignCode = "ETAD" Then
                    If ShearSlenderness > 2 Then FactorBtaVrd = 1.2
                End If

                ' Automatic soil pressure divides by (1 − Acrit/(lx·ly)) instead of adding the
                ' Acrit·σ0 term. This needs Acrit < lx·ly. The vRdc1_m2 term is rescaled from the
                ' CRdc_ucrit factor to the CRdc_VRdMax factor.
                If m_IsSigma0Auto = True Then
                    ' NA, NDP AND NCC, Zu 6.4.5 (9)
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d / (1 - m_Acrit / (m_lx * m_ly))
                Else
                    ' NA, NDP AND NCC     => ETA-12/0006 Nr. 5.5.2.4-2
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
            Case EnumDictionary.eSlabTyp.BottomPlate '2.4.3, analog Einzelfundament
                m_VRdMaxPreFactor = 1.5
                'DIN EN 1992-1-1:2011-01 NA:2011-01 NCI Zu 6.4.5 (3)
                If m_DIN4149 Then m_VRdMaxPreFactor = 1.4

                Dim FactorBtaVrd As Double = 1
                ' Unlike single foundations, bottom plates take the 1.2 factor under "ETAD"
                ' whatever the slenderness.
                If m_DesignCode = "ETAD" Then
                    FactorBtaVrd = 1.2
                End If

                ' NA, NDP AND NCC     => ETA-12/0006 Nr. 5.5.2.4-1
                If m_IsSoilPressureIterative = False Then
                    ' Only the non-iterative soil pressure scales the σ0 relief term by
                    ' m_SIGMA_0_RedFactor.
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
                Else
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If

        End Select

        ' A slab type outside the cases above leaves m_VRd_max_HDB at its earlier value.
        m_vRd_max_m = m_VRd_max_HDB / m_ucrit
    End Sub
    ''' <summary>
    ''' Repeats the Calculation_VRd_max formulas but takes m_VRdMaxPreFactor from that method
    ''' instead of setting it.
    ''' </summary>
    Protected Overrides Function IsVEdGreaterVRdmax() As Boolean
        Dim AuxProof_1 As Double

        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                ' NA, NDP AND NCC     => ETA-12/0006 Nr. 5.5.2.4-2
                AuxProof_1 = m_VRdMaxPreFactor * m_vRd_ct_m_crit / m_CRdc_ucrit * m_CRdc_VRdMax * m_ucrit
            Case EnumDictionary.eSlabTyp.SingleFoundation '2.4.3
                Dim FactorBtaVrd As Double = 1
                If m_DesignCode = "ETAD" Then
                    If ShearSlenderness > 2 Then FactorBtaVrd = 1.2
                End If

                If m_IsSigma0Auto = True Then
                    ' NA, NDP AND NCC, Zu 6.4.5 (9)
                    AuxProof_1 = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d / (1 - m_Acrit / (m_lx * m_ly))
                Else
                    ' NA, NDP AND NCC     => ETA-12/0006 Nr. 5.5.2.4-2
                    AuxProof_1 = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
            Case EnumDictionary.eSlabTyp.BottomPlate '2.4.3, analog Einzelfundament
                Dim FactorBtaVrd As Double = 1
                If m_DesignCode = "ETAD" Then
                    FactorBtaVrd = 1.2
                End If

                If m_IsSoilPressureIterative = False Then
                    AuxProof_1 = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
                Else
                    AuxProof_1 = m_VRdMaxPreFactor * Math.Max(FactorBtaVrd * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
        End Select

        ' AuxProof_1 stays 0 for a slab type outside the cases, so any positive β·VEd returns
        ' True.
        IsVEdGreaterVRdmax = m_BETAfak * m_VEdInput > AuxProof_1
    End Function
    Protected Overrides Sub Calculation_u0_VRd_max()
        ' An m_Fall outside 1–10 leaves the perimeter 0; m_ASt_u0 then keeps its earlier value.
        m_u0_VRd_max = 0

        ' Fills m_du0, which every case subtracts, so it must run first.
        Get_du0_holes()

        Select Case m_Fall
            Case 1
                m_u0_VRd_max = 2 * (m_a1 + m_b1) - m_du0
                m_ASt_u0 = m_a1 * m_b1
            Case 2
                m_u0_VRd_max = m_a1 + 2 * m_b1 - m_du0
                m_ASt_u0 = m_a1 * m_b1
            Case 3
                m_u0_VRd_max = m_b1 + 2 * m_a1 - m_du0
                m_ASt_u0 = m_a1 * m_b1
            Case 4
                m_u0_VRd_max = m_b1 + m_a1 - m_du0
                m_ASt_u0 = m_a1 * m_b1
            Case 5
                m_u0_VRd_max = Math.PI * m_A - m_du0
                m_ASt_u0 = Math.PI / 4 * m_a1 ^ 2
            Case 6
                ' Side of the square with the same area as a circle of diameter A. Example: A =
                ' 400 gives √125664 ≈ 354.5.
                Dim aEquivalent As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
                m_u0_VRd_max = aEquivalent + 2 * aEquivalent - m_du0
                m_ASt_u0 = aEquivalent ^ 2
            Case 7
                Dim aEquivalent As Double = Math.Sqrt(Math.PI / 4 * m_A ^ 2)
                m_u0_VRd_max = aEquivalent + aEquivalent - m_du0
                m_ASt_u0 = aEquivalent ^ 2
            Case 8
                m_u0_VRd_max = 2 * m_A - m_du0
                m_ASt_u0 = m_A ^ 2 - (m_A - m_B) ^ 2
            Case 9
                m_u0_VRd_max = m_a1 + 2 * m_b1 - m_du0
                m_ASt_u0 = m_a1 * m_b1
            Case 10
                ' Same oblong shape as case 10 of IsBladeColumn: semicircle ends plus two straight
                ' sides.
                If m_A >= m_B Then
                    m_u0_VRd_max = m_b1 * Math.PI + 2 * (m_a1 - m_b1) - m_du0
                    m_ASt_u0 = Math.PI * (m_b1 / 2) ^ 2 + (m_a1 - m_b1) * m_b1
                Else
                    m_u0_VRd_max = m_a1 * Math.PI + 2 * (m_b1 - m_a1) - m_du0
                    m_ASt_u0 = Math.PI * (m_a1 / 2) ^ 2 + (m_b1 - m_a1) * m_a1
                End If
        End Select
    End Sub
#End Region

End Class 'End Class
