' Adapts the base ETA calculation to national-annex shear resistance rules. Setting Beton parses
' fck from the concrete name and derives the partial factors and fcd. Any of the three aggregate
' flags lowers the CRd,c coefficient. Calculation_CRdc turns fck, m_GAMMA_C and the geometry into
' coefficients and base resistances, which Calculation_VRd_max then scales into the maximum
' resistance. IsVEdGreaterVRdmax reads m_VRdMaxPreFactor from Calculation_VRd_max, so that method
' must run first, and Beton must be set before both.
Imports System.Text.RegularExpressions
Imports SellaVia.Math

<Serializable()>
Public Class ETANORCalculation
    Inherits ETACalculation

    ''' <summary>
    ''' If any one of these three flags is True, Calculation_CRdc uses 0.15 instead of 0.18. Their
    ''' setters only store the value and trigger no recalculation.
    ''' </summary>
    Private m_IsMaximumAggregateSizeD_maxLittle16mm As Boolean
    Private m_IsCourseAggregateAmountLittle50Procent As Boolean
    Private m_IsSoftRockAsCoarseAggregate As Boolean

    ''' <summary>
    ''' Formel 471
    ''' </summary>
    ''' <param name="serviceContainer"></param>
    ''' <param name="calculationKernelService"></param>
    Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, ByVal calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer:=serviceContainer, calculationKernelService:=calculationKernelService)

        ' Fixes m_DistanceFactor_ua at 1 for this variant after the base constructor has run.
        m_DistanceFactor_ua = 1
    End Sub


    ''' <summary>
    ''' Formel 233
    ''' Der Beton
    ''' </summary>
    ''' <value>
    ''' Set  Die Eigenschaft ist beim Setzen prüfen
    ''' Get
    ''' </value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Property Beton() As String
        Get
            Return MyBase.Beton
        End Get
        Set(ByVal value As String)
            m_Beton = value.Trim
            ' The regex takes the first "B" followed by optional spaces and exactly two digits, so
            ' "B 35" gives fck = 35. Without a match, m_fck keeps its previous value, and the
            ' factors below are still recomputed from it.
            Dim fckRegex = Regex.Match(m_Beton, "B *(?<fck>\d\d)")
            If fckRegex.Success Then
                m_fck = CDbl(fckRegex.Groups("fck").Value)
            End If
            m_GAMMA_C = 1.5
            ' From fck 55 upward the extra factor grows with strength. For example, fck = 60 gives
            ' 1/(1.1 − 0.12) ≈ 1.020, so fcd = m_Alfa·60/(1.5·1.020).
            If m_fck >= 55 Then
                m_GAMMAstrich_C = 1 / (1.1 - (m_fck / 500))
            Else
                m_GAMMAstrich_C = 1
            End If

            m_fcd = m_Alfa * m_fck / (m_GAMMA_C * m_GAMMAstrich_C)


        End Set
    End Property


    ''' <summary>
    ''' Flag für den Wert C fck,cube bzw. fck
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsMaximumAggregateSizeD_maxLittle16mm() As Boolean
        Get
            Return m_IsMaximumAggregateSizeD_maxLittle16mm
        End Get
        Set(ByVal value As Boolean)
            If value <> m_IsMaximumAggregateSizeD_maxLittle16mm Then
                m_IsMaximumAggregateSizeD_maxLittle16mm = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flag für den Wert C fck,cube bzw. f
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsCourseAggregateAmountLittle50Procent() As Boolean
        Get
            Return m_IsCourseAggregateAmountLittle50Procent
        End Get
        Set(ByVal value As Boolean)
            If value <> m_IsCourseAggregateAmountLittle50Procent Then
                m_IsCourseAggregateAmountLittle50Procent = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Flag für den Wert C fck,cube bzw. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsSoftRockAsCoarseAggregate() As Boolean
        Get
            Return m_IsSoftRockAsCoarseAggregate
        End Get
        Set(ByVal value As Boolean)
            If value <> m_IsSoftRockAsCoarseAggregate Then
                m_IsSoftRockAsCoarseAggregate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' NA9.3.3.2-1
    ''' Festlegung des Bemessungswertes . . .
    ''' </summary>
    Protected Overrides Sub Calculation_CRdc()
        Dim _cRdc_criticalU As Double = 0.18
        If (IsMaximumAggregateSizeD_maxLittle16mm Or
            IsCourseAggregateAmountLittle50Procent Or
            IsSoftRockAsCoarseAggregate) Then

            _cRdc_criticalU = 0.15

        End If

        ' With m_GAMMA_C at 1.5, as the Beton setter sets it, 0.18 becomes 0.12 and 0.15 becomes
        ' 0.10.
        m_CRdc_ucrit = _cRdc_criticalU / m_GAMMA_C

        m_CRdc_VRdMax = m_CRdc_ucrit
        ' Only slabs outside cases 8 and 9 may change the VRd,max coefficient. A slab in case 8 or
        ' 9 matches neither branch and keeps it equal to m_CRdc_ucrit.
        If (
                m_Fall <> 8 And
                m_Fall <> 9 AndAlso
                (m_SlabTyp = EnumDictionary.eSlabTyp.CastInSituSlab Or
                m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab)) Then

            ' Below u0/d = 4 the coefficient is scaled by 0.1·u0/d + 0.6 and floored at 0.15/γc.
            ' For example, a ratio of 2 with 0.18 gives 0.12·0.8 = 0.096, which is lifted to 0.10.
            If (m_u0 / m_dm_crit < 4) Then
                'ETAS/ETAK/EDAK/CTAK?/CDAK
                m_CRdc_VRdMax = Math.Max(_cRdc_criticalU / m_GAMMA_C * (0.1 * m_u0 / m_dm_crit + 0.6), 0.15 / m_GAMMA_C)
            End If
        ElseIf (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Then
            m_CRdc_ucrit = _cRdc_criticalU / m_GAMMA_C

            ' Foundations use 0.18 here regardless of the aggregate flags. Single foundations with
            ' shear slenderness up to 2 drop to 0.15.
            m_CRdc_VRdMax = 0.18 / m_GAMMA_C

            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation And ShearSlenderness <= 2 Then

                m_CRdc_VRdMax = 0.15 / m_GAMMA_C
            End If

        End If

        ' Both resistances have the form C·κ·(ρ·fck)^(1/3)·d and share the floor
        ' m_min_vRd_ct_m_crit; they differ only in C.
        m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * m_dm_crit
        m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit)

        m_VRdc_VRdMax_m = Math.Max(m_CRdc_VRdMax * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * m_dm_crit, m_min_vRd_ct_m_crit)


        ' The size factor is capped at 2. For example, d = 200 gives 2 and d = 800 gives 1.5.
        m_kappa_a = Math.Min(2.0, 1.0 + Math.Sqrt(200 / m_d))

        ' This is the value for d up to 600. The branches below override it with 0.0375 from d =
        ' 800 and with a linear blend in between.
        m_min_vRd_ct_m_a = 0.0525 / m_GAMMA_C * m_kappa_a ^ (3 / 2) * Math.Sqrt(m_fck) * m_d

        If m_d >= 800 Then
            m_min_vRd_ct_m_a = 0.0375 / m_GAMMA_C * m_kappa_a ^ (3 / 2) * Math.Sqrt(m_fck) * m_d
        ElseIf m_d > 600 Then
            ' Interpolates on m_d from 0.0525 at 600 to 0.0375 at 800, so m_d =
            ' 700 gives 0.045.
            m_min_vRd_ct_m_a = (0.0525 - (0.015 * (m_d - 600) / 200)) / m_GAMMA_C * m_kappa_a ^ (3 / 2) * Math.Sqrt(m_fck) * m_d
        End If

        m_CRdc_a = _cRdc_criticalU / m_GAMMA_C
    End Sub


    ''' <summary>
    ''' NA 9.3.3.2(3)
    ''' </summary>
    Protected Overrides Sub Calculation_VRd_max()

        ' Sets the prefactor that IsVEdGreaterVRdmax later reads: 1.96 for slabs, 1.5 for
        ' foundations, and 1.4 whenever m_DIN4149 is set. Other slab types leave m_VRd_max_HDB
        ' unchanged.
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                m_VRdMaxPreFactor = 1.96
                'Mit Hilfsmittel Ou (oder OL Ol) kleiner 4

                If m_DIN4149 Then
                    m_VRdMaxPreFactor = 1.4
                End If

                'Formel 383 2.Teil
                m_VRd_max_HDB = m_VRdMaxPreFactor * m_VRdc_VRdMax_m * m_ucrit


            Case EnumDictionary.eSlabTyp.SingleFoundation
                m_VRdMaxPreFactor = 1.5
                If m_DIN4149 Then
                    m_VRdMaxPreFactor = 1.4
                End If


                ' The factor is raised to 1.2 only for ETAD with shear slenderness above 2. The
                ' bottom plate below applies 1.2 for ETAD without that check.
                Dim _enhanceFactor = 1.0
                If m_DesignCode = "ETAD" Then
                    If ShearSlenderness > 2 Then
                        _enhanceFactor = 1.2
                    End If

                End If

                If m_IsSigma0Auto Then
                    ' vRdc1_m2 is rescaled from the ucrit coefficient to the VRd,max coefficient
                    ' and floored at vmin_m2. With automatic soil pressure the result is divided
                    ' by the footprint share outside Acrit: if Acrit is a quarter of lx·ly, it is
                    ' divided by 0.75. Otherwise the soil relief Acrit·σ0·β is added.
                    m_VRd_max_HDB = (m_VRdMaxPreFactor * (Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2)) * m_ucrit * m_d) / (1 - (m_Acrit / (m_lx * m_ly)))
                Else
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If

            Case EnumDictionary.eSlabTyp.BottomPlate
                m_VRdMaxPreFactor = 1.5

                If m_DIN4149 Then
                    m_VRdMaxPreFactor = 1.4
                End If

                Dim _enhanceFactor = 1.0
                If m_DesignCode = "ETAD" Then
                    _enhanceFactor = 1.2
                End If

                ' With non-iterative soil pressure the soil relief is scaled by
                ' m_SIGMA_0_RedFactor. The iterative path adds it in full.
                If m_IsSoilPressureIterative = False Then
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
                Else
                    m_VRd_max_HDB = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
        End Select

        m_vRd_max_m = m_VRd_max_HDB / m_ucrit

    End Sub


    ''' <summary>
    ''' 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Function IsVEdGreaterVRdmax() As Boolean

        ' Repeats the VRd_max formulas, but slabs start from the floored m_vRd_ct_m_crit instead
        ' of m_VRdc_VRdMax_m. For slab types not listed here, vrdMax stays 0.
        Dim vrdMax As Double

        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab

                vrdMax = m_VRdMaxPreFactor * m_vRd_ct_m_crit / m_CRdc_ucrit * m_CRdc_VRdMax * m_ucrit

            Case EnumDictionary.eSlabTyp.SingleFoundation

                Dim _enhanceFactor = 1.0
                If m_DesignCode = "ETAD" Then
                    If ShearSlenderness > 2 Then
                        _enhanceFactor = 1.2
                    End If

                End If

                If m_IsSigma0Auto Then
                    vrdMax = (m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d) / (1 - (m_Acrit / (m_lx * m_ly)))
                Else
                    vrdMax = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
            Case EnumDictionary.eSlabTyp.BottomPlate

                Dim _enhanceFactor = 1.0
                If m_DesignCode = "ETAD" Then
                    _enhanceFactor = 1.2
                End If

                If m_IsSoilPressureIterative = False Then
                    vrdMax = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
                Else
                    vrdMax = m_VRdMaxPreFactor * Math.Max(_enhanceFactor * vRdc1_m2 / m_CRdc_ucrit * m_CRdc_VRdMax, vmin_m2) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
        End Select


        ' VEd is multiplied by β before the comparison, and equality counts as not exceeded.
        Return m_BETAfak * m_VEdInput > vrdMax

    End Function

    ''' <summary>
    ''' Minimum reinforcement Allgemein wichtig für Plott!!!!
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property MinRho_NA9_3_1_1() As Double
        Get
            Dim _MinRho_NA9_3_1_1 As Double
            ' The fck^(2/3) term is rounded to one decimal. For example, fck = 30 gives 0.3·9.655
            ' ≈ 2.9.
            Dim _ro_min As Double = Math.Round(0.3 * m_fck ^ (2 / 3), 1)

            Select Case SlabTyp
                Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                    ' m_d cancels out, so only fck and fyk matter. For example, 2.9 with fyk = 500
                    ' gives max(1.508, 1.3)/10 = 0.1508 before MathPlus.RoundUp to 2 decimals.
                    ' Both branches use the same formula.
                    _MinRho_NA9_3_1_1 = MathPlus.RoundUp(Math.Max(0.26 * _ro_min / m_fyk * 1000 * m_d, 1.3 * m_d) / m_d / 10, 2)
                Case Else
                    _MinRho_NA9_3_1_1 = MathPlus.RoundUp(Math.Max(0.26 * _ro_min / m_fyk * 1000 * m_d, 1.3 * m_d) / m_d / 10, 2)
            End Select

            Return _MinRho_NA9_3_1_1
        End Get
    End Property

End Class
