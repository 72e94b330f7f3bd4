' Extends Ec2FraCalculation with a shear design run whose factors change with the DesignCode
' string ("ETA", "ETAD" or another value). Callers set inputs through the properties and start the
' run through Calculation, which calls CalculationMain. CalculationMain resets working fields,
' sets zone factors by slab type, runs limit checks and derives kappa, the minimum resistance and
' C_Rd,c. Only when an action exceeds a resistance, a dynamic action is present or DIN4149 is set
' does it size the SOLRITO reinforcement; costing and bar lengths follow in both cases. The
' overloaded Calculation_Arrangement reruns the arrangement with an imposed steel area, length and
' zone factors, and shares all state through the m_ fields.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter

Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis), IInnerPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType),
        SOLRITO.Contracts.IAnchorDistanceZoneC
#Region "Properties"
    Public Property IsItPossibleToSwitchToSteelShearHead As Boolean
    Public Property IsItPossibleToSwitchToHDBZ As Boolean

    Public Property ConsiderCollapseReinforcementForVRds As Boolean
        Get
            Return m_ConsiderCollapseReinforcementForVRds
        End Get
        Set(value As Boolean)
            m_ConsiderCollapseReinforcementForVRds = value
        End Set
    End Property
    Public Property UseBottomPlateWithBETA_red As Boolean Implements IOuterPerimeterResultETA(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UseBottomPlateWithBETA_red
        Get
            Return m_UseBottomPlateWithBETA_red
        End Get
        Set(value As Boolean)
            m_UseBottomPlateWithBETA_red = value
        End Set
    End Property

    ''' <summary>
    ''' m_d cancels in this formula, so the result is max(26 * fctm / fyk, 0.13), passed to
    ''' MathPlus.RoundUp with two decimals. For example, fck = 30 gives 0.3 * 9.655 = 2.896, rounded
    ''' to fctm = 2.9; with fyk = 500 this gives 0.1508, which the call takes to two decimals.
    ''' </summary>
    Public Overridable ReadOnly Property MinRho_NA9_3_1_1 As Double Implements IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis).MinRho_NA9_3_1_1
        Get
            Dim fctm As Double = Math.Round(0.3 * m_fck ^ (2.0 / 3.0), 1)
            Return SellaVia.Math.MathPlus.RoundUp(Math.Max(0.26 * fctm / m_fyk * 1000.0 * m_d, 1.3 * m_d) / m_d / 10.0, 2)
        End Get
    End Property
    ''' <summary>
    ''' When this is False and m_HDBArt is not Zone_B, CalculationMain sets m_zcf to 1.125;
    ''' otherwise it sets 1.0. Single foundations and bottom plates then replace the value with 0.8.
    ''' </summary>
    Public Property LimitZoneC1_0d As Boolean
        Get
            Return m_LimitZoneC1_0d
        End Get
        Set(value As Boolean)
            m_LimitZoneC1_0d = value
        End Set
    End Property
    Public Property CalculationMinimumBarlengthsAccordingBooklet600 As Boolean
    ''' <summary>
    ''' Both factors are written by CalculationMain and by the overloaded Calculation_Arrangement,
    ''' so they hold the values of the last run.
    ''' </summary>
    Public ReadOnly Property zcf As Double Implements IAnchorDistanceZoneC.zcf
        Get
            Return m_zcf
        End Get
    End Property
    Public ReadOnly Property zdf As Double Implements IAnchorDistanceZoneC.zdf
        Get
            Return m_zdf
        End Get
    End Property
    Public Property IsSoilPressureIterative As Boolean
        Get
            Return m_IsSoilPressureIterative
        End Get
        Set(value As Boolean)
            m_IsSoilPressureIterative = value
        End Set
    End Property
    Public ReadOnly Property VRdc_AA As Double
        Get
            Return m_VRdc_AA
        End Get
    End Property
    Public ReadOnly Property VEd_AA As Double
        Get
            Return m_VEd_AA
        End Get
    End Property
    ''' <summary>
    ''' Only single foundations are checked. The tolerance of 1.0001 lets a ratio of exactly 1 pass,
    ''' and a ratio still at its reset value of 0 also passes.
    ''' </summary>
    Public ReadOnly Property IsSection_AA_OK As Boolean
        Get
            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                Return m_VEd_AA_DIV_VRdc_AA < 1.0001
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' After a reset this holds -1.0. For single foundations CalculationMain sets it to the
    ''' smallest overhang of the footing past the column.
    ''' </summary>
    Public ReadOnly Property ax As Double
        Get
            Return m_ax
        End Get
    End Property
    Public Overridable Property DesignCode As String
        Get
            Return m_DesignCode
        End Get
        Set(value As String)
            ' Only an actual change of value acts. Each change into "ETA" divides fcd by 0.85
            ' once, and leaving "ETA" multiplies it back.
            If m_DesignCode <> value Then
                ' For example, fcd = 17.0 becomes 20.0 on entering "ETA" and returns to 17.0 on
                ' leaving it. "ETAD" is a different string, so switching to it leaves fcd
                ' unscaled, and m_Alfa is not restored on leaving "ETA".
                If m_DesignCode = "ETA" Then m_fcd *= 0.85
                m_DesignCode = value
                If m_DesignCode = "ETA" Then
                    m_Alfa = 1.0
                    m_fcd /= 0.85 'Differenz zu Ec2
                End If
            End If
        End Set
    End Property
    Public Property IsSigma0Auto As Boolean
        Get
            Return m_IsSigma0Auto
        End Get
        Set(value As Boolean)
            m_IsSigma0Auto = value
        End Set
    End Property

    ''' <summary>
    ''' The value is in percent. Under "ETAD" it is bounded by 0.5 * fcd / fyd: with fcd = 17, fyk =
    ''' 500 and GAMMA_S = 1.15 this gives 1.955, rounded to 1.96, which is below the cap of 2.0.
    ''' </summary>
    Public Overrides ReadOnly Property max_roh As Double
        Get
            If m_DesignCode.Equals("ETAD") Then
                Dim maxRoh = 0.5 * m_fcd / (m_fyk / m_GAMMA_S) * 100.0
                maxRoh = Math.Round(maxRoh, 2)
                Return Math.Min(maxRoh, 2.0)
            Else
                Return 2.0
            End If
        End Get
    End Property
    ''' <summary>
    ''' The setter also copies the value into m_VEdInput, which CalculationMain multiplies by
    ''' m_BETAfak and compares against m_VRd_max_u0.
    ''' </summary>
    Public Overrides Property VEd As Double
        Get
            Return m_VEd
        End Get
        Set(value As Double)
            m_VEd = value
            m_VEdInput = value
        End Set
    End Property

    'Nachweis der Momentenbemessung
    Public ReadOnly Property Min_Roh_x As Double
        Get
            Return m_min_roh_Mx
        End Get
    End Property
    Public ReadOnly Property Min_Roh_y As Double
        Get
            Return m_min_roh_My
        End Get
    End Property

    Public ReadOnly Property Min_Roh As Double
        Get
            Return m_min_roh_M
        End Get
    End Property
    Public Property VEddynMin As Double
        Get
            Return m_VEddynMin
        End Get
        Set(value As Double)
            m_VEddynMin = value
        End Set
    End Property
    Public Property VEddynMax As Double
        Get
            Return m_VEddynMax
        End Get
        Set(value As Double)
            m_VEddynMax = value
        End Set
    End Property
    Public Property BetaDyn As Double
        Get
            Return m_Beta_dyn
        End Get
        Set(value As Double)
            m_Beta_dyn = value
        End Set
    End Property
    Public Property BasisDyn As SOLRITO.Contracts.EnumDictionary.QdynBasis
        Get
            Return m_Basis_dyn
        End Get
        Set(value As SOLRITO.Contracts.EnumDictionary.QdynBasis)
            m_Basis_dyn = value
        End Set
    End Property
    Public ReadOnly Property erf_ls_dyn As Double
        Get
            Return m_lsDyn
        End Get
    End Property
    Public ReadOnly Property erf_ua_dyn As Double
        Get
            Return m_erf_ua_Dyn
        End Get
    End Property
    Public Property DIN4149 As Boolean
        Get
            Return m_DIN4149
        End Get
        Set(value As Boolean)
            m_DIN4149 = value
        End Set
    End Property
    Public Property SteelShearHead As SOLRITO.Contracts.ISSHProperties_DURA
        Get
            Return m_SteelShearHead
        End Get
        Set(value As SOLRITO.Contracts.ISSHProperties_DURA)
            m_SteelShearHead = value
        End Set
    End Property
    Public Property cSSH As Double
        Get
            Return m_cSSH
        End Get
        Set(value As Double)
            m_cSSH = value
        End Set
    End Property
    Public Property WithSteelShearHead As Boolean Implements IETAResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, SOLRITO.Contracts.EnumDictionary.QdynBasis).WithSteelShearHead
        Get
            Return m_WithSteelShearHead
        End Get
        Set(value As Boolean)
            m_WithSteelShearHead = value
        End Set
    End Property
    Public Property IsSharedCriticalSectionAllowed As Boolean
        Get
            Return m_IsSharedCriticalSectionAllowed
        End Get
        Set(value As Boolean)
            m_IsSharedCriticalSectionAllowed = value
        End Set
    End Property

    Public Property ShowMessage As Boolean
        Get
            Return m_ShowMessage
        End Get
        Set(value As Boolean)
            m_ShowMessage = value
        End Set
    End Property
    Public Property IsFirstCalculationVariant As Boolean
        Get
            Return m_IsFirstCalculationVariant
        End Get
        Set(value As Boolean)
            m_IsFirstCalculationVariant = value
        End Set
    End Property
    Public ReadOnly Property Costs As Double
        Get
            Return m_Cost
        End Get
    End Property

    ''' <summary>
    ''' Codes 10, 100, 120 and 121 share one text, 0 gives "-", and any code not listed (for example
    ''' 1400, 1420 or 170) is returned as its number.
    ''' </summary>
    Public ReadOnly Property ErrorCodeText As String
        Get
            Select Case m_ErrorCode
                Case 0
                    Return "-"
                Case 10, 100, 120, 121
                    Return "Vd > VRd,c max"
                Case 20
                    Return "Die zul. Spannung ist im äußeren Rundschnitt überschritten."
                Case 30
                    Return "Max. Anzahl der Anker überschritten "
                Case 40
                    Return "Keinen Ankerdurchmesser gefunden"
                Case 50
                    Return "Elementabstand Innen überschritten"
                Case 160
                    Return "Elementabstand Außen überschritten"
                Case 70
                    Return "zulässige Auflagerpressung überschritten"
                Case 115
                    Return "Die bezogene Druckzonenhöhe ist größer als ..."
                Case 1000
                    Return "Ankerhöhe zu niedrig"
                Case 1100
                    Return "CollisionColumnOpening"
                Case 1200
                    Return "BladeColumn"
                Case 1301
                    Return "s int,x > ax"
                Case 1302
                    Return "s int,y > ay"
                Case 1303
                    Return "s int,x > ax; s int,y > ay"
                Case 2020
                    Return "Vd,res > max VRd,res"
                Case Else
                    Return m_ErrorCode.ToString()
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Outside "ETAD" this check only stores MinRho_NA9_3_1_1 in all three minimum fields and
    ''' always passes, so it never stops CalculationMain.
    ''' </summary>
    Protected Overrides Function RohGreaterEqualMinRoh_MinMoments() As Boolean
        If (Not m_DesignCode.Equals("ETAD")) Then
            m_min_roh_Mx = MinRho_NA9_3_1_1
            m_min_roh_My = m_min_roh_Mx
            m_min_roh_M = m_min_roh_Mx
            Return True
        Else
            Return MyBase.RohGreaterEqualMinRoh_MinMoments()
        End If

    End Function
#End Region
#Region "Methoden"
    ''' <summary>
    ''' The whole run is delegated to CalculationMain.
    ''' </summary>
    Protected Overrides Sub Calculation()
        CalculationMain()
    End Sub
#Region "Main"
    Protected Sub CalculationMain()
        Dim IsTapered As Boolean = True
        m_DecisiveReinforcement = SOLRITO.Contracts.EDecisiveCalculation.None
        VARIABLE.D = m_A
        VARIABLE.B = m_B
        m_allowRefreshPerimeterUa = False
        m_Cost = 0.0
        m_r_out_req = 0.0
        m_r_out_prov = 0.0
        m_Asw_bu_bars_req = 0.0
        m_VRds_bu_bars_req = 0.0
        ' This bent-up bar angle in degrees is converted to radians for the sine in the
        ' m_VRds_bu_bars_req formula further down.
        m_Alpha_BentUpBars = 45.0

        m_VRdc_a_req = 0

        ' The list is reset to empty here and refilled only in the steel shear head branch below,
        ' so other runs report no proposals.
        m_DetailingProposalForInclindedBars = Array.Empty(Of ETADetailingProposalForInclindedBars)()

        m_SwitchingToHDBZ = False
        ' With a steel shear head, m_d itself is overwritten with the reduced depth. Every later
        ' use of m_d in this run, including kappa_a and the anchor resistance, therefore sees d
        ' minus cSSH.
        If m_WithSteelShearHead Then
            m_dm_crit = m_d - m_cSSH
            m_d = m_dm_crit
        Else
            m_dm_crit = m_d - m_hA_PenetrationDepth
            ShearSlendernessSteelShearHead = -1
        End If

        'SOLRITO-Zone _C, hier geht auch L1
        If m_HDBArt <> EnumDictionary.eHDBArt.Zone_B And m_LimitZoneC1_0d = False Then
            m_zcf = 1.125
        Else
            m_zcf = 1.0
        End If

        m_zdf = 0.75
        m_ax = -1.0
        m_VEd_AA = 0.0
        m_VRdc_AA = 0.0
        m_VEd_AA_DIV_VRdc_AA = 0.0
        m_Acrit_lsw = 0.0
        m_SIGMA_0_RedFactor = 1.0

        'max. Abstand ls als 3*d vom U-Rand
        m_maxls = Maxls_n_x_dm * m_dm_crit

        m_IsUaRequired = True

        m_VRd_max_u0 = 0.0
        m_u0_VRd_max = 0.0
        m_ASt_u0 = 0.0

        m_l_bar_x = 0.0
        m_l_bar_y = 0.0

        m_l_bar_x_Slablength = 0.0
        m_l_bar_y_Slablength = 0.0

        m_l_bar_x_Formula = String.Empty

        m_l_bar_y_Formula = String.Empty
        m_l_bar_x_Slablength_Formula = String.Empty
        m_l_bar_y_Slablength_Formula = String.Empty


        m_ls = 0.0
        m_AsC = 0.0

        m_u35h = Get_u(3.5 * m_h)

        ' Refresh runs here on the reset state and again at the end of the run.
        Refresh()


        ' For a single foundation, ax is the smaller overhang. For example, lx = 2000 and A = 400
        ' give 800; in case 5 with ly = 1800 it drops to 700. Any m_Fall other than 1, 5 or 10
        ' throws.
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then

            m_ax = (m_lx - m_A) / 2.0 '20.03.08
            If m_Fall = 1 Then
            ElseIf (m_Fall = 5) Then
                m_ax = Math.Min(m_ax, (m_ly - m_A) / 2.0)
            ElseIf (m_Fall = 10) Then
                m_ax = Math.Min(m_ax, (m_ly - m_B) / 2.0)
            Else
                Throw New NotImplementedException
            End If


            ' A shear slenderness of at most 2 halves the zdf factor from 0.75.
            If (Me.ShearSlenderness <= 2.0) Then
                m_zdf = 0.5
            End If

            m_zcf = 0.8

            ' For single foundations the maximum length is tied to the overhang, replacing the
            ' multiple of dm_crit set above.
            m_maxls = m_ax - m_DistanceFactor_ua * m_d

        ElseIf m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
            ' Without iterative soil pressure, the m_SIGMA_0 term in the reinforcement condition
            ' below is taken at half.
            If m_IsSoilPressureIterative = False Then m_SIGMA_0_RedFactor = 0.5
            m_zcf = 0.8
        End If

        ' AndAlso short-circuits, so the first failing check stops the later ones (for example,
        ' the minimum-moment values are not refreshed) and the run ends before m_ErrorCode is
        ' reset below.
        If IsSIGMALowerLimitOK() AndAlso IsSIGMAUpperLimitOK() AndAlso RohGreaterEqualMinRoh_NA9_3_1_1() AndAlso RohGreaterEqualMinRoh_MinMoments() AndAlso RohGreaterMaxRoh() Then
        Else
            Exit Sub
        End If


        ' For example, fck = 30 gives 0.21 * 9.655 = 2.03, rounded to 2.0. Above 50 the log form
        ' is used: fck = 60 gives 1.484 * ln(7.8) = 3.05, rounded to 3.0.
        If m_fck <= 50.0 Then
            m_fctk_005 = Math.Round(0.21 * m_fck ^ (2.0 / 3.0), 1)
        Else
            m_fctk_005 = Math.Round(1.484 * Math.Log(1.0 + (m_fck + 8.0) / 10.0), 1)
        End If

        '****************************************************************
        'Eingabeeigenschaften, die nicht durch das Programm geändert werden !!! 
        'Im Fehlerfall werden max. sinnvolle Werte zugewiesen. 
        SetDefaultValues()

        If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
            m_select24 = False
            m_select25 = False
        End If
        ' Without an input rho_a, m_roh follows m_roh_crit; both are capped by max_roh further
        ' down.
        If Not m_WithImputRoh_a Then m_roh = m_roh_crit
        '****************************************************************

        m_ConstructiveDIN4149 = False
        m_HDBcompleteAs2er3er = False
        m_ErrorCode = 0
        m_Is_As_necessary = True
        m_BondProofValuesList.Clear()
        ' An m_Fall value not listed leaves m_PerimeterType as it was from an earlier run. The
        ' inner perimeter always copies it.
        Select Case m_Fall
            Case 1, 5, 10
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.SysPerimeter_Compression_NoX
            Case 2, 3, 6
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.SysPerimeter_Compression_Y
            Case 4, 7
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.SysPerimeter_Corner
            Case 8
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.SysPerimeter_Hole
            Case 9
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.SysPerimeter_EdgeOpening
        End Select
        m_InnerPerimeterType = m_PerimeterType



        ' The ST blade column and shared section flags are set only when blade geometry is found
        ' and a shared critical section is not allowed. IsBladeColumn runs on both paths.
        If m_WithSteelShearHead Then
            PL.hm = m_dm_crit / 10.0
            IsBladeColumn()
            If m_IsBladeColumn And Not m_IsSharedCriticalSectionAllowed Then

                ST.IsSharedCriticalSection = True
                ST.IsBladeColumn = True
                ST.IsBladeColumn = m_IsBladeColumn

            End If
            Me.StudrailPositionsFilter.Clear()
        Else

            IsBladeColumn()
        End If

        ' For example, dm_crit = 250 gives 1 + sqrt(0.8) = 1.894. Any depth of 200 or less reaches
        ' the cap of 2.0.
        m_kappa = 1.0 + Math.Sqrt(200.0 / m_dm_crit)

        If m_kappa > 2.0 Then
            m_kappa = 2.0
        End If

        m_fyd = m_fyk / m_GAMMA_S
        'Neu max Grenzen ändern, QM Anregungsliste
        m_roh_crit = Math.Min(max_roh, m_roh_crit)       ' =>  2%
        m_roh = Math.Min(max_roh, m_roh)

        ' The factor is 0.0525 up to a depth of 600 and falls linearly to 0.0375 at 800. For
        ' example, dm_crit = 700 gives 0.0525 - 0.015 * 100 / 200 = 0.045. This minimum must exist
        ' before Calculation_CRdc, which uses it as a floor.
        m_min_vRd_ct_Factor = 0.0525
        m_min_vRd_ct_m_crit = m_min_vRd_ct_Factor / m_GAMMA_C * m_kappa ^ 1.5 * Math.Sqrt(m_fck) * m_dm_crit

        If m_dm_crit >= 800.0 Then
            m_min_vRd_ct_Factor = 0.0375
            m_min_vRd_ct_m_crit = m_min_vRd_ct_Factor / m_GAMMA_C * m_kappa ^ 1.5 * Math.Sqrt(m_fck) * m_dm_crit
        ElseIf m_dm_crit > 600.0 Then
            m_min_vRd_ct_Factor = 0.0525 - 0.015 * (m_dm_crit - 600.0) / 200.0
            m_min_vRd_ct_m_crit = m_min_vRd_ct_Factor / m_GAMMA_C * m_kappa ^ 1.5 * Math.Sqrt(m_fck) * m_dm_crit
        End If

        '**************************************************************************
        Get_u0_Value()
        '**************************************************************************

        Calculation_CRdc()

        'Ankerbemessung
        m_vRd_ct_m_a = m_CRdc_a * m_kappa_a * (m_roh_crit * m_fck) ^ (1 / 3) * m_d

        m_vRd_ct_m_a = Math.Max(m_vRd_ct_m_a, m_min_vRd_ct_m_a)

        m_vRd_ct_m = m_vRd_ct_m_crit

        Get_VRdct()  '16.04.2014
        '**************************************************************************
        '**************************************************************************
        If (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) AndAlso (m_ls_Acrit > m_ax + 0.001) Then

            If m_ShowMessage Or Not m_IsDataWritingBack Then
                OnRequesting(New OkSimpleRequest("LsAcritGreaterASingleFoundation"))
            End If
            m_ErrorCode = 1400
            Exit Sub
        End If

        Calculation_VRd_max()
        Calculation_VRd_max_u0()

        ' The required area of bent-up bars is VEd / 700, for slabs other than bottom plates and
        ' single foundations; it feeds the m_VRds_bu_bars_req formula below.
        If m_WithSteelShearHead And m_SlabTyp <> EnumDictionary.eSlabTyp.BottomPlate And m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation Then
            m_Asw_bu_bars_req = m_VEd / 700.0

            m_DetailingProposalForInclindedBars = GetDetailingProposalForInclindedBars()

        End If

        'Prüfung Dynamische Beanspruchungen
        m_Beta_dynFak = 1.0 + m_Beta_dyn / 100.0
        m_VEddynMax_Vrdct = Math.Abs(m_Beta_dynFak * m_VEddynMax) / Math.Abs(m_vRd_ct_m_crit * m_ucrit)

        m_LimitDynSigmaMin_fcdflat = Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_Beta_dynFak * m_VEddynMin) / Math.Abs(m_vRd_ct_m_crit * m_ucrit))


        ' Reinforcement is sized when any static check fails, when any dynamic action is present
        ' (ratio above 0.0001) or when DIN4149 is set. The u0 check is skipped under "ETAD".
        If (((m_SlabTyp <> EnumDictionary.eSlabTyp.BottomPlate) And (m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation)) AndAlso (m_vEdcrit_m > m_vRd_ct_m_crit)) OrElse
        (((m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Or (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation)) AndAlso (m_VEd_BetaFak > m_VRd_ct)) OrElse
        (m_VEd_BetaFak + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak > m_VRd_max_HDB) OrElse
        (m_VEddynMax_Vrdct > 0.0001) OrElse
       ((m_DesignCode <> "ETAD") AndAlso (m_VEdInput * m_BETAfak > m_VRd_max_u0)) OrElse m_DIN4149 Then  'a new befor u0
            ' Only one case exists. Without SOLRITO, nothing is sized, no error is set and
            ' costing still follows.
            Select Case True
                Case m_WithHDB
                    ' After code 10, a required ratio within (0, max_roh] leads to a request to
                    ' raise rho; if it is declined, the run ends. Outside that range the run ends
                    ' with a message only when messages apply; otherwise it continues with code 10
                    ' set.
                    If IsVEdGreaterVRdmax() Then
                        m_ErrorCode = 10
                        Calculation_RohVRdmax()
                        If m_erf_roh > 0.0 And m_erf_roh <= max_roh Then
                            If VEdGreaterVRdmaxIncreaseRohRequest() Then
                            Else

                                Exit Sub
                            End If
                        ElseIf m_ShowMessage Or (Not m_IsDataWritingBack) Then
                            VEdGreaterVRdmaxError()
                            Exit Sub
                        End If
                    End If

                    ' The factor is clamped to [0.7, 1.0]. For example, dm_crit = 500 gives 0.7 +
                    ' 0.3 * 100 / 400 = 0.775.
                    m_kappaS = 0.7 + 0.3 * (m_dm_crit - 400.0) / 400.0
                    If m_kappaS < 0.7 Then
                        m_kappaS = 0.7
                    End If
                    If m_kappaS > 1.0 Then
                        m_kappaS = 1.0
                    End If


                    If m_WithHDB Then
                        ' This condition holds when only the dynamic action triggered sizing
                        ' within its limit. Code 170 is set only for the time of the request and
                        ' then cleared to 0.
                        If (m_VEddynMax > 0.001) And (m_VEddynMax_Vrdct <= m_LimitDynSigmaMin_fcdflat) And Not ((((m_SlabTyp <> EnumDictionary.eSlabTyp.BottomPlate) And (m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation)) AndAlso (m_vEdcrit_m > m_vRd_ct_m_crit)) OrElse
                        (((m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Or (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation)) AndAlso (m_VEd_BetaFak > m_VRd_ct)) OrElse
                        (m_VEd_BetaFak + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak > m_VRd_max_HDB) OrElse
                        (m_DesignCode <> "ETAD") AndAlso (m_VEdInput * m_BETAfak > m_VRd_max_u0)) Then 'a new befor u0

                            'Static bemessungsvariante
                            m_ErrorCode = 170
                            If m_ShowMessage Or (Not m_IsDataWritingBack) Then
                                OnRequesting(New OkSimpleRequest("DynamicStructuralReinforcement"))
                            End If
                            m_ErrorCode = 0

                        End If
                    End If

                    ' When no required length is found, IsOk is cleared and the run ends before
                    ' costing.
                    If Get_erfls() = False Then
                        IsOk = False
                        Exit Sub
                    End If

                    ' With DIN4149, ls is raised to at least 3.5 h; Get_ua_TMP reruns only when
                    ' that raise happens.
                    If m_DIN4149 Then
                        If m_ls < 3.5 * m_h Then
                            'in 1. Näherung
                            m_ls = 3.5 * m_h
                            Get_ua_TMP()
                        End If
                    End If

                    ' nue rises linearly from 1.0 at a depth of 200 to 1.6 at 800. For example,
                    ' 500 gives 1 + 0.6 * 300 / 600 = 1.3. Slab-on-ground types always use 1.0.
                    If (m_dm_crit <= 200.0) Then
                        m_nue = 1.0
                    ElseIf (m_dm_crit <= 800.0) Then
                        m_nue = 1.0 + 0.6 * (m_dm_crit - 200.0) / 600.0
                    Else
                        m_nue = 1.6
                    End If

                    If (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) OrElse (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Then
                        m_nue = 1.0
                    End If

                    ' The steel area is the largest of three values: the static demand, the
                    ' maximum dynamic action, and the dynamic range over 70 / GAMMA_S. For
                    ' example, a range of 200 with GAMMA_S = 1.15 gives 200 / 60.87 = 3.29 times
                    ' nue.
                    m_AsC = m_VEd_BetaFak_VRdsy * m_nue / Me.m_fyd

                    m_AsC = Math.Max(m_AsC, m_VEddynMax * m_nue / Me.m_fyd)

                    m_AsC = Math.Max(m_AsC, (m_VEddynMax - m_VEddynMin) / (70.0 / m_GAMMA_S) * m_nue)

                    If (m_WithSteelShearHead And m_SlabTyp <> EnumDictionary.eSlabTyp.BottomPlate And m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation) Then
                        ' For example, VEd = 700 gives Asw = 1.0 and 1.0 * 0.8 * 434.78 * sin 45°
                        ' = 245.9.
                        m_VRds_bu_bars_req = m_Asw_bu_bars_req * 0.8 * 500.0 / 1.15 * Math.Sin(m_Alpha_BentUpBars / 180.0 * Math.PI)

                        ' With this flag, the maximum formed above is replaced by the static
                        ' demand less the bent-up bar resistance. The nue terms reduce this to
                        ' (VEd_BetaFak_VRdsy * nue - VRds) / fyd.
                        If ConsiderCollapseReinforcementForVRds Then
                            m_AsC = (m_VEd_BetaFak_VRdsy - m_VRds_bu_bars_req / m_nue) * m_nue / m_fyd
                        End If
                    End If


                    ' The run is marked as not predominantly static when either dynamic term
                    ' exceeds the static steel demand.
                    If (m_VEd_BetaFak_VRdsy * m_nue / Me.m_fyd < m_VEddynMax * m_nue / m_fyd) OrElse
                    (m_VEd_BetaFak_VRdsy * m_nue / Me.m_fyd < (m_VEddynMax - m_VEddynMin) / (70.0 / m_GAMMA_S) * m_nue) Then
                        m_DecisiveReinforcement = SOLRITO.Contracts.EDecisiveCalculation.NonPredominantlyStatic
                    End If
                    '**************************************************************************
                    '***Vorermittlung Dübelgeometrie
                    Get_Stud_ha_ld()
                    ' A positive AV.ErrorNr after Get_Stud_ha_ld ends the run with code 1000,
                    ' before costing.
                    If AV.ErrorNr > 0 Then
                        m_ErrorCode = 1000
                        Exit Sub
                    End If
                    '*************************************************************************

                    If m_DIN4149 Then
                        Get_AsDIN4149()
                    End If


                    ' A failed arrangement ends the run, so costing, bar lengths and the AA check
                    ' are skipped.
                    If Calculation_Arrangement() = False Then
                        Exit Sub
                    End If
            End Select
        Else
            ' No reinforcement is needed. A prefabricated slab then drops SOLRITO and only gets
            ' the bond check.
            m_Is_As_necessary = False
            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                m_WithHDB = False
                BondProofCalculation()
            End If
        End If

        ' Costing and minimum bar lengths run both when reinforcement was sized and when none was
        ' needed.
        Get_Cost()
        Calculation_Minimum_Bar_Length()


        ' A failed AA check sets 1420 without ending the run, so the final Refresh still happens.
        If IsVEd_AA_OK() = False Then
            m_ErrorCode = 1420

            If m_ShowMessage Or (Not m_IsDataWritingBack) Then
                OnRequesting(New OkSimpleRequest("NotIsVEd_AA_OK"))
            End If
        End If

        Refresh()
    End Sub
    ''' <summary>
    ''' The resulting factors feed m_vRd_ct_m_crit and the anchor values that CalculationMain uses
    ''' right after this call.
    ''' </summary>
    Protected Overridable Sub Calculation_CRdc()
        ' For example, with GAMMA_C = 1.5 the base value is 0.12. A perimeter u0 of 18 d scales it
        ' by 12 / 18 to 0.08, which is then raised to the floor of 0.10.
        m_CRdc_ucrit = 0.18 / m_GAMMA_C
        If (m_u0 > 12.0 * m_dm_crit) Then
            m_CRdc_ucrit *= (12.0 * m_dm_crit / m_u0)
            m_CRdc_ucrit = Math.Max(m_CRdc_ucrit, 0.15 / m_GAMMA_C)
        End If
        ' For slabs other than cases 8 and 9, a short perimeter below 4 d scales the factor. For
        ' example, u0 / d = 3 gives 0.12 * 0.9 = 0.108 with GAMMA_C = 1.5.
        If (m_Fall <> 8 And m_Fall <> 9) AndAlso ((m_SlabTyp = EnumDictionary.eSlabTyp.CastInSituSlab) Or (m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab)) Then
            If (m_u0 / m_dm_crit < 4.0) Then
                m_CRdc_ucrit = System.Math.Max(0.18 / m_GAMMA_C * (0.1 * m_u0 / m_dm_crit + 0.6), 0.15 / m_GAMMA_C)
            End If
        ElseIf (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) OrElse (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Then
            m_CRdc_ucrit = 0.15 / m_GAMMA_C
            If (m_DesignCode <> "ETAD") And Not ((m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) AndAlso (Me.ShearSlenderness <= 2.0)) Then
                m_CRdc_ucrit *= 1.2
            End If
        End If

        ' For example, C = 0.12, kappa = 1.894, rho = 1.0, fck = 30 and d = 250 give 0.12 * 1.894
        ' * 3.107 * 250 = 176.5, unless the minimum is larger.
        m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * m_dm_crit
        m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit)

        ' The values are saved before the "ETAD" override below, so the maximum-resistance path
        ' keeps the general factor while the edge and corner cases 2, 3, 4, 6 and 7 use 0.18 /
        ' GAMMA_C for vRd,ct.
        m_CRdc_VRdMax = m_CRdc_ucrit
        m_VRdc_VRdMax_m = m_vRd_ct_m_crit

        If m_DesignCode = "ETAD" AndAlso ((m_SlabTyp = EnumDictionary.eSlabTyp.CastInSituSlab) Or (m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab)) AndAlso (m_Fall = 2 Or m_Fall = 3 Or m_Fall = 4 Or m_Fall = 6 Or m_Fall = 7) Then
            'ETAD Innenrandstützen
            m_CRdc_ucrit = 0.18 / m_GAMMA_C

            m_vRd_ct_m_crit = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) * m_dm_crit
            m_vRd_ct_m_crit = Math.Max(m_vRd_ct_m_crit, m_min_vRd_ct_m_crit)
        End If

        ' The anchor values repeat the kappa and minimum rules with m_d instead of the critical
        ' depth, using the same 600 and 800 thresholds.
        Me.m_kappa_a = Math.Min(2.0, 1.0 + Math.Sqrt(200.0 / m_d))
        Me.m_min_vRd_ct_m_a = 0.0525 / m_GAMMA_C * m_kappa_a ^ 1.5 * System.Math.Sqrt(m_fck) * m_d

        If m_d >= 800.0 Then
            Me.m_min_vRd_ct_m_a = 0.0375 / m_GAMMA_C * m_kappa_a ^ 1.5 * System.Math.Sqrt(m_fck) * m_d
        ElseIf m_d > 600.0 Then
            Me.m_min_vRd_ct_m_a = (0.0525 - 0.015 * (m_d - 600.0) / 200.0) / m_GAMMA_C * m_kappa_a ^ 1.5 * System.Math.Sqrt(m_fck) * m_d
        End If


        ' The anchor factor is 0.15 / GAMMA_C, raised by 1.2 for any code other than "ETAD",
        ' regardless of slab type.
        Me.m_CRdc_a = 0.15 / m_GAMMA_C
        If m_DesignCode <> "ETAD" Then
            Me.m_CRdc_a *= 1.2
        End If
    End Sub

    ''' <summary>
    ''' The caller's steel area, length and zone factors replace the values this run would compute.
    ''' The parameterless arrangement then works on them, and the required length and ua are put
    ''' back afterwards.
    ''' </summary>
    Friend Function Calculation_Arrangement(ByVal asw_req As Double, ByVal ls_req As Double, ByVal zcf As Double, ByVal zdf As Double,
                                             ByVal decisiveReinforcement As SOLRITO.Contracts.EDecisiveCalculation) As Boolean
        m_dA = 0
        Get_Stud_ha_ld()
        m_AsC = asw_req

        ' These two requirements are saved here so that the arrangement and bar length steps
        ' cannot change what is reported.
        Dim erf_ls As Double = m_erf_ls
        Dim erf_ua As Double = m_erf_ua_HDB

        m_ls = ls_req
        m_zcf = zcf
        m_zdf = zdf
        Beta_red_Calculation()
        ' nue is recomputed with the same rules as in CalculationMain, because the arrangement
        ' uses it and this path does not pass through the sizing branch.
        If (m_dm_crit <= 200.0) Then
            m_nue = 1.0
        ElseIf (m_dm_crit <= 800.0) Then
            m_nue = 1.0 + 0.6 * (m_dm_crit - 200.0) / 600.0
        Else
            m_nue = 1.6
        End If

        If (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) OrElse (m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate) Then
            m_nue = 1.0
        End If


        Dim isArranged = Me.Calculation_Arrangement()

        Calculation_Minimum_Bar_Length()

        m_erf_ls = erf_ls
        m_erf_ua_HDB = erf_ua


        ' IsOk follows only the error code; the return value reports the arrangement result
        ' separately.
        IsOk = (m_ErrorCode = 0)

        ' The decisive type is set after the arrangement so that it is not replaced by any value
        ' the arrangement sets.
        m_DecisiveReinforcement = decisiveReinforcement

        Return isArranged

    End Function
#End Region
#End Region


End Class
