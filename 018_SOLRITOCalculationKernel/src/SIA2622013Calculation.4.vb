' Runs one punching-shear design pass for a slab–column connection. Three input checks must pass
' first. It then prepares geometry and actions and lets the chosen approximation level fill the
' concrete resistance and rotation arrays. After that it either finishes without shear
' reinforcement or sizes stud reinforcement. All state lives in class fields: index 0 of the
' m_VRdc/m_Psi arrays feeds the concrete check, index 1 is the upper resistance limit, and index 4
' feeds the reinforcement design. The reinforcement path turns a required steel area per bar
' diameter into bar counts, stud counts and spacings, places the studs, checks anchor distances
' and names the type. Errors go to m_ErrorCode and OnRequesting prompts, and many of them end the
' pass early, leaving later fields untouched.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.Calculation.ConcreteParameter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Common
Imports SellaVia.Common.Helper
Imports SellaVia.Math
Imports SellaVia.Measurement

Partial Public Class SIA2622013Calculation : Inherits DesignCodeMethodBase : Implements ISIA2622013Result(Of PerimeterType), IInnerPerimeterResultSIA2622013(Of PerimeterType), IOuterPerimeterResultSIA2622013(Of PerimeterType), IAnchorDistanceZoneC
#Region "Private methods"
    ''' <summary>
    ''' Returns nothing; callers read m_ErrorCode, IsOk, m_nStud, m_reqAs_* and the other fields
    ''' afterwards. Later blocks depend on fields written earlier. For example, m_dv is reduced for
    ''' a steel shear head before m_ucrit, m_Acrit and every resistance are computed, so the blocks
    ''' must keep their order.
    ''' </summary>
    Private Sub CalculationMain()
        ' All three checks must pass. If any fails, the method returns without writing a single
        ' field, so results from an earlier pass stay as they were.
        If RohGreaterEqualMinRoh() AndAlso RohGreaterMaxRoh() AndAlso CheckSintXSintY() Then
            VARIABLE.D = m_A
            VARIABLE.B = m_B
            'Anfangswerte Initialisieren (neue Auto Berechnungen)
            InitValues()
            ' Reset on every pass. Near the end it decides whether an HDBcomplete result is named
            ' through Get_Typ_Name or through Get_Typ_Name_complete.
            m_HDBcompleteAs2er3er = False
            ' The factor never drops below 1. A grain size of 16 gives 48/32 = 1.5, a size of 32
            ' gives 48/48 = 1, and a size of 48 gives 48/64 = 0.75, which Math.Max raises to 1.
            m_kg = Math.Max(1, 48 / (m_MostGrainSize + 16))
            ' Runs again after a steel shear head reduces m_dv, so m_IsBladeColumn always reflects
            ' the depth actually used.
            IsBladeColumn()
            ' Cases 1, 5 and 10 map to EckSt, cases 2, 3, 6 and 11 to WandSt, and cases 4/7, 8 and
            ' 9 to Matrix1/2/3. Any other m_Fall value leaves m_PerimeterType as it was. m_Fall is
            ' read again near the end to count secondary elements.
            Select Case m_Fall
                Case 1, 5, 10
                    m_PerimeterType = PerimeterType.EckSt
                Case 2, 3, 6, 11
                    m_PerimeterType = PerimeterType.WandSt
                Case 4, 7
                    m_PerimeterType = PerimeterType.Matrix1
                Case 8
                    m_PerimeterType = PerimeterType.Matrix2
                Case 9
                    m_PerimeterType = PerimeterType.Matrix3
            End Select
            ' Clears indices 0 to 4 of every per-stage array. The approximation-level routine is
            ' expected to fill indices 0 and 1, and the reinforcement path fills index 4. Anything
            ' a routine does not write stays 0 rather than keeping a value from an earlier pass.
            For i As Integer = 0 To 4
                m_kr(i) = 0
                m_kr_x(i) = 0
                m_kr_y(i) = 0
                m_mSd_x(i) = 0
                m_mSd_y(i) = 0
                m_VRdc(i) = 0
                m_VRdc_x(i) = 0
                m_VRdc_y(i) = 0
                m_Psi_x(i) = 0
                m_Psi_y(i) = 0
            Next
            Get_Stud_ha_ld()
            ' A nonzero ErrorNr after Get_Stud_ha_ld stops the pass with code 1000, before any
            ' resistance is computed.
            If AV.ErrorNr > 0 Then
                m_ErrorCode = 1000
                Exit Sub
            End If
            ' The reduced depth subtracts m_co for single foundations and bottom plates and m_cu
            ' for every other slab type. The 30 percent reduction block further down makes the
            ' same split.
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.SingleFoundation, EnumDictionary.eSlabTyp.BottomPlate
                    m_dm_red = m_dv - m_co
                Case Else
                    m_dm_red = m_dv - m_cu
            End Select
            ' m_dmMin starts equal to m_dm_red and can only shrink, through the steel shear head
            ' branch. The steel shear head stud count divides by it.
            m_dmMin = m_dm_red
            ' With a steel shear head, m_dv is shortened by m_cSSH in place. Every later use of
            ' m_dv sees the reduced depth, including m_ucrit, m_Acrit, m_nue's slab checks, the
            ' spacings and VRd. m_ke_From is switched to input mode here.
            If m_WithSteelShearHead Then
                m_dmMin = Math.Min(m_dv - m_cSSH, m_dm_red)

                m_dv -= m_cSSH
                m_ke_From = EnumDictionary.eLEF_InputCalculation.LEF_Input
                PL.hm = m_dv / 10
                IsBladeColumn()
                ' Error 1200 is recorded but the pass keeps going, so the later steps may
                ' overwrite the code.
                If m_IsBladeColumn And m_IsSharedCriticalSectionAllowed = False Then
                    m_ErrorCode = 1200
                End If
                ST.IsBladeColumn = m_IsBladeColumn
                StudrailPositionsFilter.Clear()
            End If
            ' m_ucrit must exist before Get_Acrit and before the resistances. m_Acrit feeds the
            ' sigma-0 and slab deductions that follow.
            m_ucrit = GetU()
            Get_Acrit()
            ' Values at or below 0.0000009 count as zero, so only a real compressive stress
            ' reduces m_VEd. For example, m_Acrit 2,000,000 and m_SIGMA_0 0.00002 remove 40 from
            ' m_VEd.
            If m_SIGMA_0 > 0.0000009 Then
                m_deltaVEdSigma0_qD = m_Acrit * m_SIGMA_0
                m_VEd -= m_deltaVEdSigma0_qD
            Else
                m_deltaVEdSigma0_qD = 0
            End If
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.Balcony, EnumDictionary.eSlabTyp.RidgePlate
                    ' Balconies and ridge plates subtract a load from the slab area. For example,
                    ' m_Acrit 1,000,000, ST.a·100 = 200,000 and m_h 250 give
                    ' 0.000025·1,600,000·125 = 5000. Both branches use the same expression.
                    Dim gamma_Dyn As Double = 0.000025
                    If m_IsBladeColumn Then
                        m_deltaVEdSlab = gamma_Dyn * (m_Acrit + (m_Acrit + ST.a * 100) / 2) * m_h / 2
                    Else
                        m_deltaVEdSlab = gamma_Dyn * (m_Acrit + (m_Acrit + ST.a * 100) / 2) * m_h / 2
                    End If
                    m_VEd -= m_deltaVEdSlab
                Case Else
                    m_deltaVEdSlab = 0
            End Select
            ' A single foundation with automatic sigma-0 rebuilds m_VEd from m_VEd_Input, which
            ' drops the deductions made above. For example, m_Acrit 1e6 on a 4e6 footprint keeps
            ' 75 percent of the input action.
            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation AndAlso m_IsSigma0Auto = True Then
                m_VEd = m_VEd_Input * (1 - m_Acrit / (m_lx * m_ly))
            End If
            ' Clamping at zero keeps the later divisions and stud counts from working with a
            ' negative action.
            m_VEd = Math.Max(m_VEd, 0) 'Bei einem negativen Wert 0 einsetzen (wie VBA)
            ' The ratios are stored in percent, hence the division by 100. For example, 1.0
            ' percent, m_fsd 435 and m_fcd 20 give 0.01·435/20 = 0.2175.
            m_Omega_x = m_roh_x / 100 * m_fsd / m_fcd
            m_Omega_y = m_roh_y / 100 * m_fsd / m_fcd
            ' The selected level fills the index-0 and index-1 entries of m_VRdc and m_Psi. A
            ' level outside 1–3 runs no routine, so those entries stay 0 from the reset loop.
            Select Case m_ApproximationLevel
                Case 1
                    CalculationApproximationLevel_1()
                Case 2
                    CalculationApproximationLevel_2()
                Case 3
                    CalculationApproximationLevel_3()
            End Select
            ' Index 0 is published for the no-reinforcement case. The reinforcement branch later
            ' replaces it with index 4.
            m_PsiX = m_Psi_x(0)
            m_PsiY = m_Psi_y(0)
            ' The 0.7 factor is applied unless the plus service is enabled and its option to skip
            ' the reduction is set. This block only ever lowers m_cv_Factor; its starting value
            ' comes from earlier state.
            If Not (PlusService IsNot Nothing AndAlso PlusService.Enabled) OrElse Not PlusService.SIA262Option.SIA2622013Without30PercentReduction Then
                Dim additoneldistance As Double = 0
                ' When the space between the two covers is smaller than m_ha, each cover is
                ' reduced by 2.5 before it is compared with m_dv/6.
                If m_h - m_co - m_cu < m_ha Then
                    additoneldistance = (2.5)
                End If
                Select Case m_SlabTyp
                    Case EnumDictionary.eSlabTyp.SingleFoundation, EnumDictionary.eSlabTyp.BottomPlate
                        ' For example, m_dv 240 gives a limit of 40, so a cover of 45, or a
                        ' penetration depth above 40, selects the 0.7 factor.
                        If m_co - additoneldistance > m_dv / 6 Or m_hA_PenetrationDepth > m_dv / 6 Then
                            m_cv_Factor = 0.7 ' SIA 2622013 u.a. Faktor 0.7
                        End If
                    Case Else
                        If m_cu - additoneldistance > m_dv / 6 Or m_hA_PenetrationDepth > m_dv / 6 Then
                            m_cv_Factor = 0.7
                        End If
                End Select
            End If
            ' Only the index-1 upper limit is scaled here. The concrete check at index 0 stays
            ' unscaled, and the reinforcement formulas divide by m_cv_Factor themselves.
            m_VRdc(1) *= m_cv_Factor
            m_VRdc_x(1) *= m_cv_Factor
            m_VRdc_y(1) *= m_cv_Factor
            ' For articles of type 03, the deformation-capacity request is dropped when concrete
            ' alone carries m_VEd but the larger rotation exceeds 0.02.
            If m_IsArt03 And m_VRdc(0) >= m_VEd And m_IsReinforcementToEnsureTheDeformationCapacity And Math.Max(m_Psi_x(0), m_Psi_y(0)) > 0.02 Then
                m_IsReinforcementToEnsureTheDeformationCapacity = False
            End If
            ' Bottom plates and single foundations never keep the deformation-capacity request.
            If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                m_IsReinforcementToEnsureTheDeformationCapacity = False
            End If
            ' The ratio of the dynamic action to the concrete resistance. Any value above 0.0001
            ' sends the pass into the reinforcement branch below.
            m_VEddynMax_Vrdct = Math.Abs(m_VEddynMax / m_ke_dyn) / Math.Abs(m_VRdc(0))
            ' The limit ranges from 0.5 up to a cap of 0.9. For example, a ratio of 0.6 between
            ' the minimum dynamic action and resistance gives 0.5 + 0.27 = 0.77.
            m_LimitDynSigmaMin_fcdflat = Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_VEddynMin / m_ke_dyn) / Math.Abs(m_VRdc(0)))
            ' Reinforcement is designed when concrete is insufficient, when either flag requests
            ' it, or when a dynamic action is present. Otherwise the Else branch at the end
            ' handles only collapse securing, openings and cost.
            If m_VRdc(0) < m_VEd Or m_IsReinforcementToEnsureTheDeformationCapacity Or m_IsReinforcementInsteadSecuring Or m_VEddynMax_Vrdct > 0.0001 Then
                ' If concrete alone is insufficient, the two optional reasons are cleared, so
                ' reinforcement is driven only by strength.
                If m_VRdc(0) < m_VEd Then
                    m_IsReinforcementInsteadSecuring = False
                    m_IsReinforcementToEnsureTheDeformationCapacity = False
                End If
                ' When m_VEd exceeds the reduced upper limit, the pass always ends here with error
                ' 10. Before that it may try raising the flexural reinforcement ratio.
                If m_VEd > m_VRdc(1) Then 'erf_roh bei vorhanden schubtragfähigkeit
                    m_ErrorCode = 10 'VEd > VRdmax
                    Dim VEdVrdmax As Double = Math.Max(4 * m_tau_cd, 4) * m_dv * m_ucrit * m_ke * m_cv_Factor
                    If Not (m_IsArt03) Then
                        VEdVrdmax = 3.5 * m_tau_cd * m_tau_cd * m_dv * m_ucrit * m_ke * m_cv_Factor
                    End If
                    ' Increasing the reinforcement ratio is only attempted while m_VEd is below
                    ' the bound computed above.
                    If m_VEd < VEdVrdmax Then
                        'Roh erhöhen
                        Calculation_RohVRdmax()
                        ' The proposal is used only when both directions need a positive ratio
                        ' within their maxima. It is then lifted to the minima before the user is
                        ' asked. A True answer ends the pass immediately.
                        If m_erf_roh_x <= m_max_roh_x And m_erf_roh_y <= m_max_roh_y And m_erf_roh_x > 0 And m_erf_roh_y > 0 Then
                            m_erf_roh_x = Math.Max(m_erf_roh_x, m_min_roh_x)
                            m_erf_roh_y = Math.Max(m_erf_roh_y, m_min_roh_y)
                            If VEdGreaterVRdmaxIncreaseRohRequest() Then Exit Sub
                        End If
                    End If
                    ' Both paths exit. The message is shown only when messages are on and data is
                    ' not being written back.
                    If m_ShowMessage And Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                        Exit Sub
                    End If
                    Exit Sub
                ElseIf m_VEddynMax > 0.001 AndAlso m_VEddynMax_Vrdct <= m_LimitDynSigmaMin_fcdflat AndAlso m_VRdc(0) >= m_VEd Then 'VEd_dyn>VRdmin Error170
                    m_ErrorCode = 170 'VEd_dyn>VRdmin
                    If Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("DynamicStructuralReinforcement"))
                    End If
                    m_ErrorCode = 0
                End If
                ' m_nue is held between 1 and 1.6. For example, m_dv_Input 300 gives 1.1, 100
                ' gives 0.9, which is raised to 1, and 1000 gives 1.8, which is capped at 1.6.
                ' Foundations and bottom plates force 1, and a manual scale factor overrides
                ' everything.
                m_nue = Math.Max(1, Math.Min(0.8 + m_dv_Input / 1000.0, 1.6))
                If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Or m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
                    m_nue = 1
                End If
                If _IsScaleFactorManually Then
                    m_nue = _ScaleFactorManually
                End If
                ' If the required length cannot be found, the pass ends with IsOk False.
                If Not (Get_erfls()) Then : IsOk = False : Exit Sub : End If
                m_OuterPerimeterType = m_TempPerimeterType
                ' Case 2 below reads m_mSd_x(4) and m_mSd_y(4) after this call. Both were zeroed
                ' in the reset loop.
                Get_mSd(m_VEd, EnumDictionary.eSIA262_Value.e_tmp)
                ' Level 1 uses a factor of 1.5 without a moment ratio. Level 2 multiplies by
                ' (m_mSd(4)/m_mRd)^1.5, and level 3 uses the input moments with a factor of 1.2.
                ' For example, at level 1, m_rs_x 2000, m_dm_x_Input 200, m_fsd 435 and m_Es
                ' 205000 give 1.5·10·435/205000 ≈ 0.0318.
                Select Case m_ApproximationLevel
                    Case 1
                        m_Psi_x(4) = 1.5 * m_rs_x / m_dm_x_Input * m_fsd / m_Es
                        m_Psi_y(4) = 1.5 * m_rs_y / m_dm_y_Input * m_fsd / m_Es
                    Case 2
                        m_Psi_x(4) = 1.5 * m_rs_x / m_dm_x_Input * m_fsd / m_Es * (m_mSd_x(4) / m_mRd_x) ^ 1.5
                        m_Psi_y(4) = 1.5 * m_rs_y / m_dm_y_Input * m_fsd / m_Es * (m_mSd_y(4) / m_mRd_y) ^ 1.5
                    Case 3
                        m_Psi_x(4) = 1.2 * m_rs_x / m_dm_x_Input * m_fsd / m_Es * (m_mSd_x_Input / m_mRd_x) ^ 1.5
                        m_Psi_y(4) = 1.2 * m_rs_y / m_dm_y_Input * m_fsd / m_Es * (m_mSd_y_Input / m_mRd_y) ^ 1.5
                End Select
                m_PsiX = m_Psi_x(4)
                m_PsiY = m_Psi_y(4)
                ' For articles of type 03, the steel carries the whole action, scaled by m_nue.
                ' All eight diameters get the same area, and no concrete contribution is
                ' subtracted.
                If m_IsArt03 Then
                    m_Vd_s = m_VEd
                    m_AsC = m_Vd_s * m_nue / m_HDBfsd / m_cv_Factor / ke
                    m_reqAs_10 = m_AsC
                    m_reqAs_12 = m_AsC
                    m_reqAs_14 = m_AsC
                    m_reqAs_16 = m_AsC
                    m_reqAs_18 = m_AsC
                    m_reqAs_20 = m_AsC
                    m_reqAs_24 = m_AsC
                    m_reqAs_25 = m_AsC
                Else
                    ' kr is capped at 2. For example, a rotation of 0.01, m_dm_x_Input 200 and
                    ' m_kg 1 give 1/(0.45 + 0.36) ≈ 1.23.
                    m_kr_x(4) = Math.Min(1 / (0.45 + 0.18 * m_Psi_x(4) * m_dm_x_Input * m_kg), 2)
                    m_kr_y(4) = Math.Min(1 / (0.45 + 0.18 * m_Psi_y(4) * m_dm_y_Input * m_kg), 2)
                    m_VRdc_x(4) = m_kr_x(4) * m_tau_cd * m_dv * m_ucrit * m_ke ' CV Faktor wird berücksiechtigt in m_AsC oder Elenzahl
                    m_VRdc_y(4) = m_kr_y(4) * m_tau_cd * m_dv * m_ucrit * m_ke
                    ' The weaker direction governs. On a tie, the kr of the x direction is used.
                    m_VRdc(4) = Math.Min(m_VRdc_x(4), m_VRdc_y(4)) ' to get kr
                    If m_VRdc_x(4) <= m_VRdc_y(4) Then
                        m_kr(4) = m_kr_x(4)
                    Else
                        m_kr(4) = m_kr_y(4)
                    End If
                    ' The share left for the steel is m_VEd minus the concrete resistance. It can
                    ' be negative when concrete carries more, and the minimum-area checks further
                    ' down then take over.
                    m_Vd_s = m_VEd - m_VRdc(4)
                    m_Vd_s_x = m_VEd - m_VRdc_x(4)
                    m_Vd_s_y = m_VEd - m_VRdc_y(4)
                    ' When concrete already carries m_VEd and only deformation capacity was
                    ' requested, but the rotation exceeds 0.02, no reinforcement is sized. The
                    ' pass finishes like the no-reinforcement branch.
                    If m_VRdc(0) >= m_VEd And m_IsReinforcementToEnsureTheDeformationCapacity And Math.Max(m_Psi_x(4), m_Psi_y(4)) > 0.02 Then
                        m_IsReinforcementToEnsureTheDeformationCapacity = False
                        m_Is_As_necessary = False
                        Call SecuringAgainstTotalCollapse()
                        CheckOpenings()
                        Get_Cost()
                        Exit Sub
                    End If
                    If Not (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) Then
                        ' The minimum area is half of m_VEd at full steel stress. Every direction
                        ' and diameter below it is lifted to it.
                        m_A_sw_min = m_VEd / 2 / (ke * m_HDBfsd)
                        m_VRdc_Vd = m_VRdc(4)
                        ' The stress is Es·ψ/6·(1 + fbd/fsd·dm/ds), capped at m_HDBfsd. For
                        ' example, 205000·0.006/6 = 205, and with fbd/fsd 0.005, dm 200 and ds 10
                        ' it becomes 205·1.1 = 225.5. Smaller diameters get a higher stress from
                        ' the bond term.
                        m_SigmaSd_10_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 10), m_HDBfsd)
                        m_SigmaSd_10_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 10), m_HDBfsd)
                        m_SigmaSd_12_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 12), m_HDBfsd)
                        m_SigmaSd_12_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 12), m_HDBfsd)
                        m_SigmaSd_14_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 14), m_HDBfsd)
                        m_SigmaSd_14_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 14), m_HDBfsd)
                        m_SigmaSd_16_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 16), m_HDBfsd)
                        m_SigmaSd_16_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 16), m_HDBfsd)
                        m_SigmaSd_18_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 18), m_HDBfsd)
                        m_SigmaSd_18_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 18), m_HDBfsd)
                        m_SigmaSd_20_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 20), m_HDBfsd)
                        m_SigmaSd_20_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 20), m_HDBfsd)
                        m_SigmaSd_24_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 24), m_HDBfsd)
                        m_SigmaSd_24_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 24), m_HDBfsd)
                        m_SigmaSd_25_x = Math.Min(m_Es * m_Psi_x(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_x_Input / 25), m_HDBfsd)
                        m_SigmaSd_25_y = Math.Min(m_Es * m_Psi_y(4) / 6 * (1 + m_fbd / m_HDBfsd * m_dm_y_Input / 25), m_HDBfsd)
                        ' Both directions then use the larger of the two stresses for each
                        ' diameter, which gives the smaller required area.
                        m_SigmaSd_10_x = Math.Max(m_SigmaSd_10_x, m_SigmaSd_10_y)
                        m_SigmaSd_10_y = m_SigmaSd_10_x
                        m_SigmaSd_12_x = Math.Max(m_SigmaSd_12_x, m_SigmaSd_12_y)
                        m_SigmaSd_12_y = m_SigmaSd_12_x
                        m_SigmaSd_14_x = Math.Max(m_SigmaSd_14_x, m_SigmaSd_14_y)
                        m_SigmaSd_14_y = m_SigmaSd_14_x
                        m_SigmaSd_16_x = Math.Max(m_SigmaSd_16_x, m_SigmaSd_16_y)
                        m_SigmaSd_16_y = m_SigmaSd_16_x
                        m_SigmaSd_18_x = Math.Max(m_SigmaSd_18_x, m_SigmaSd_18_y)
                        m_SigmaSd_18_y = m_SigmaSd_18_x
                        m_SigmaSd_20_x = Math.Max(m_SigmaSd_20_x, m_SigmaSd_20_y)
                        m_SigmaSd_20_y = m_SigmaSd_20_x
                        m_SigmaSd_24_x = Math.Max(m_SigmaSd_24_x, m_SigmaSd_24_y)
                        m_SigmaSd_24_y = m_SigmaSd_24_x
                        m_SigmaSd_25_x = Math.Max(m_SigmaSd_25_x, m_SigmaSd_25_y)
                        m_SigmaSd_25_y = m_SigmaSd_25_x
                        ' A negative steel share gives a negative area here. The minimum-area
                        ' checks below always replace it.
                        m_reqAs_10_x = m_Vd_s_x / (ke * m_SigmaSd_10_x) / m_cv_Factor
                        m_reqAs_12_x = m_Vd_s_x / (ke * m_SigmaSd_12_x) / m_cv_Factor
                        m_reqAs_14_x = m_Vd_s_x / (ke * m_SigmaSd_14_x) / m_cv_Factor
                        m_reqAs_16_x = m_Vd_s_x / (ke * m_SigmaSd_16_x) / m_cv_Factor
                        m_reqAs_18_x = m_Vd_s_x / (ke * m_SigmaSd_18_x) / m_cv_Factor
                        m_reqAs_20_x = m_Vd_s_x / (ke * m_SigmaSd_20_x) / m_cv_Factor
                        m_reqAs_24_x = m_Vd_s_x / (ke * m_SigmaSd_24_x) / m_cv_Factor
                        m_reqAs_25_x = m_Vd_s_x / (ke * m_SigmaSd_25_x) / m_cv_Factor
                        m_reqAs_10_y = m_Vd_s_y / (ke * m_SigmaSd_10_y) / m_cv_Factor
                        m_reqAs_12_y = m_Vd_s_y / (ke * m_SigmaSd_12_y) / m_cv_Factor
                        m_reqAs_14_y = m_Vd_s_y / (ke * m_SigmaSd_14_y) / m_cv_Factor
                        m_reqAs_16_y = m_Vd_s_y / (ke * m_SigmaSd_16_y) / m_cv_Factor
                        m_reqAs_18_y = m_Vd_s_y / (ke * m_SigmaSd_18_y) / m_cv_Factor
                        m_reqAs_20_y = m_Vd_s_y / (ke * m_SigmaSd_20_y) / m_cv_Factor
                        m_reqAs_24_y = m_Vd_s_y / (ke * m_SigmaSd_24_y) / m_cv_Factor
                        m_reqAs_25_y = m_Vd_s_y / (ke * m_SigmaSd_25_y) / m_cv_Factor
                        'Asmin berücksichtigen
                        If m_reqAs_10_x < m_A_sw_min Then
                            m_reqAs_10_x = m_A_sw_min
                            m_SigmaSd_10_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_12_x < m_A_sw_min Then
                            m_reqAs_12_x = m_A_sw_min
                            m_SigmaSd_12_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_14_x < m_A_sw_min Then
                            m_reqAs_14_x = m_A_sw_min
                            m_SigmaSd_14_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_16_x < m_A_sw_min Then
                            m_reqAs_16_x = m_A_sw_min
                            m_SigmaSd_16_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_18_x < m_A_sw_min Then
                            m_reqAs_18_x = m_A_sw_min
                            m_SigmaSd_18_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_20_x < m_A_sw_min Then
                            m_reqAs_20_x = m_A_sw_min
                            m_SigmaSd_20_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_24_x < m_A_sw_min Then
                            m_reqAs_24_x = m_A_sw_min
                            m_SigmaSd_24_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_25_x < m_A_sw_min Then
                            m_reqAs_25_x = m_A_sw_min
                            m_SigmaSd_25_x = m_HDBfsd
                            m_Vd_s_x = m_VEd / 2
                        End If
                        If m_reqAs_10_y < m_A_sw_min Then
                            m_reqAs_10_y = m_A_sw_min
                            m_SigmaSd_10_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_12_y < m_A_sw_min Then
                            m_reqAs_12_y = m_A_sw_min
                            m_SigmaSd_12_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_14_y < m_A_sw_min Then
                            m_reqAs_14_y = m_A_sw_min
                            m_SigmaSd_14_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_16_y < m_A_sw_min Then
                            m_reqAs_16_y = m_A_sw_min
                            m_SigmaSd_16_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_18_y < m_A_sw_min Then
                            m_reqAs_18_y = m_A_sw_min
                            m_SigmaSd_18_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_20_y < m_A_sw_min Then
                            m_reqAs_20_y = m_A_sw_min
                            m_SigmaSd_20_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_24_y < m_A_sw_min Then
                            m_reqAs_24_y = m_A_sw_min
                            m_SigmaSd_24_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        If m_reqAs_25_y < m_A_sw_min Then
                            m_reqAs_25_y = m_A_sw_min
                            m_SigmaSd_25_y = m_HDBfsd
                            m_Vd_s_y = m_VEd / 2
                        End If
                        ' The larger directional share becomes the governing share for the later
                        ' minimum-reinforcement test.
                        m_Vd_s = Math.Max(m_Vd_s_x, m_Vd_s_y)
                        ' Each diameter keeps the direction that needs more area, along with its
                        ' stress. On a tie, y is used.
                        If m_reqAs_10_x > m_reqAs_10_y Then
                            m_reqAs_10 = m_reqAs_10_x
                            m_SigmaSd_10 = m_SigmaSd_10_x
                        Else
                            m_reqAs_10 = m_reqAs_10_y
                            m_SigmaSd_10 = m_SigmaSd_10_y
                        End If
                        If m_reqAs_12_x > m_reqAs_12_y Then
                            m_reqAs_12 = m_reqAs_12_x
                            m_SigmaSd_12 = m_SigmaSd_12_x
                        Else
                            m_reqAs_12 = m_reqAs_12_y
                            m_SigmaSd_12 = m_SigmaSd_12_y
                        End If
                        If m_reqAs_14_x > m_reqAs_14_y Then
                            m_reqAs_14 = m_reqAs_14_x
                            m_SigmaSd_14 = m_SigmaSd_14_x
                        Else
                            m_reqAs_14 = m_reqAs_14_y
                            m_SigmaSd_14 = m_SigmaSd_14_y
                        End If
                        If m_reqAs_16_x > m_reqAs_16_y Then
                            m_reqAs_16 = m_reqAs_16_x
                            m_SigmaSd_16 = m_SigmaSd_16_x
                        Else
                            m_reqAs_16 = m_reqAs_16_y
                            m_SigmaSd_16 = m_SigmaSd_16_y
                        End If
                        If m_reqAs_18_x > m_reqAs_18_y Then
                            m_reqAs_18 = m_reqAs_18_x
                            m_SigmaSd_18 = m_SigmaSd_18_x
                        Else
                            m_reqAs_18 = m_reqAs_18_y
                            m_SigmaSd_18 = m_SigmaSd_18_y
                        End If
                        If m_reqAs_20_x > m_reqAs_20_y Then
                            m_reqAs_20 = m_reqAs_20_x
                            m_SigmaSd_20 = m_SigmaSd_20_x
                        Else
                            m_reqAs_20 = m_reqAs_20_y
                            m_SigmaSd_20 = m_SigmaSd_20_y
                        End If
                        If m_reqAs_24_x > m_reqAs_24_y Then
                            m_reqAs_24 = m_reqAs_24_x
                            m_SigmaSd_24 = m_SigmaSd_24_x
                        Else
                            m_reqAs_24 = m_reqAs_24_y
                            m_SigmaSd_24 = m_SigmaSd_24_y
                        End If
                        If m_reqAs_25_x > m_reqAs_25_y Then
                            m_reqAs_25 = m_reqAs_25_x
                            m_SigmaSd_25 = m_SigmaSd_25_x
                        Else
                            m_reqAs_25 = m_reqAs_25_y
                            m_SigmaSd_25 = m_SigmaSd_25_y
                        End If
                    Else 'SingleFoundation
                        ' MaxValue makes every area exceed m_AsC_min below, so single foundations
                        ' always end up with the all-steel area and the only-steel flags.
                        m_reqAs_10 = Double.MaxValue
                        m_reqAs_12 = Double.MaxValue
                        m_reqAs_14 = Double.MaxValue
                        m_reqAs_16 = Double.MaxValue
                        m_reqAs_18 = Double.MaxValue
                        m_reqAs_20 = Double.MaxValue
                        m_reqAs_24 = Double.MaxValue
                        m_reqAs_25 = Double.MaxValue
                    End If
                    ' Every diameter is limited to the area needed if steel alone carried m_VEd at
                    ' full stress. At approximation level 1 that area is used outright, and the
                    ' flag records that concrete is ignored.
                    Dim m_AsC_min As Double = m_VEd / (ke * m_HDBfsd) / m_cv_Factor
                    If m_reqAs_10 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_10 = m_AsC_min
                        m_SigmaSd_10 = m_HDBfsd
                        m_IsOnlySteelContributing_10 = True
                    End If
                    If m_reqAs_12 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_12 = m_AsC_min
                        m_SigmaSd_12 = m_HDBfsd
                        m_IsOnlySteelContributing_12 = True
                    End If
                    If m_reqAs_14 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_14 = m_AsC_min
                        m_SigmaSd_14 = m_HDBfsd
                        m_IsOnlySteelContributing_14 = True
                    End If
                    If m_reqAs_16 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_16 = m_AsC_min
                        m_SigmaSd_16 = m_HDBfsd
                        m_IsOnlySteelContributing_16 = True
                    End If
                    If m_reqAs_18 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_18 = m_AsC_min
                        m_SigmaSd_18 = m_HDBfsd
                        m_IsOnlySteelContributing_18 = True
                    End If
                    If m_reqAs_20 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_20 = m_AsC_min
                        m_SigmaSd_20 = m_HDBfsd
                        m_IsOnlySteelContributing_20 = True
                    End If
                    If m_reqAs_24 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_24 = m_AsC_min
                        m_SigmaSd_24 = m_HDBfsd
                        m_IsOnlySteelContributing_24 = True
                    End If
                    If m_reqAs_25 > m_AsC_min Or m_ApproximationLevel = 1 Then
                        m_reqAs_25 = m_AsC_min
                        m_SigmaSd_25 = m_HDBfsd
                        m_IsOnlySteelContributing_25 = True
                    End If
                    ' A provisional value only. It is replaced by the area of the diameter
                    ' actually chosen, once Get_Typ has set m_dA.
                    m_AsC = m_reqAs_25
                    ' The band of m_d sets the largest allowed bar diameter and the stud spacing
                    ' factor. For example, m_d 150 allows up to 12, and m_d below 139.98 allows
                    ' none, which deselects every diameter further down.
                    Select Case m_d
                        Case Is < 139.98 : m_ds_Limit = 0 : m_zdf = 0.6
                        Case Is < 160.99 : m_ds_Limit = 12 : m_zdf = 0.6
                        Case Is < 180.99 : m_ds_Limit = 14 : m_zdf = 0.66
                        Case Is < 220.99 : m_ds_Limit = 16 : m_zdf = 0.75
                        Case Is < 260.99 : m_ds_Limit = 18 : m_zdf = 0.75
                        Case Is < 340.99 : m_ds_Limit = 20 : m_zdf = 0.75
                        ' For deep members the spacing depends on m_dv. For example, m_dv 600
                        ' gives (200 + 100)/600 = 0.5.
                        Case Is <= 600.01 : m_ds_Limit = 26 : m_zdf = (2 * 100 + m_dv / 6) / m_dv
                        Case Is > 600.01 : m_ds_Limit = 30 : m_zdf = (2 * 100 + m_dv / 6) / m_dv
                    End Select
                    ' m_zdf_Limit only decreases here, so it keeps the tightest spacing any pass
                    ' has found.
                    m_zdf_Limit = Math.Min(m_zdf_Limit, m_zdf)
                    ' nc only grows here: ceil(zcf·dv / min(300, zdf·dv)). For example, zcf 1,
                    ' dv 450 and zdf 0.611 give ceil(450/275) = 2. A value above 2 moves
                    ' SOLRITO2er3er to HDBcomplete.
                    m_nc = Math.Max(m_nc, MathPlus.RoundUp(Of Integer)(m_zcf * m_dv / Math.Min(300, m_zdf * m_dv)))
                    If m_nc > 2 AndAlso m_HDBArt = eHDBArt.HDB2er3er Then m_HDBArt = eHDBArt.HDBcomplete
                End If
                'Gamma_d anpassen Bug 10247
                If m_VEddynMax > 0.1 Then
                    ' The dynamic area is the larger of two terms: the peak dynamic action at full
                    ' stress, and the dynamic range over 70/γs. Any diameter below it is raised to
                    ' it and flagged as governed by the dynamic action.
                    Dim AsC_Dyn As Double = Math.Max(m_VEddynMax / m_ke_dyn * m_nue / m_HDBfsd, (m_VEddynMax - m_VEddynMin) / m_ke_dyn / (70.0 / m_GAMMA_S))
                    m_AsC = Math.Max(m_AsC, AsC_Dyn)
                    If m_reqAs_10 < AsC_Dyn Then
                        m_reqAs_10 = AsC_Dyn
                        m_IsDynamicDecisive_10 = True
                    End If
                    If m_reqAs_12 < AsC_Dyn Then
                        m_reqAs_12 = AsC_Dyn
                        m_IsDynamicDecisive_12 = True
                    End If
                    If m_reqAs_14 < AsC_Dyn Then
                        m_reqAs_14 = AsC_Dyn
                        m_IsDynamicDecisive_14 = True
                    End If
                    If m_reqAs_16 < AsC_Dyn Then
                        m_reqAs_16 = AsC_Dyn
                        m_IsDynamicDecisive_16 = True
                    End If
                    If m_reqAs_18 < AsC_Dyn Then
                        m_reqAs_18 = AsC_Dyn
                        m_IsDynamicDecisive_18 = True
                    End If
                    If m_reqAs_20 < AsC_Dyn Then
                        m_reqAs_20 = AsC_Dyn
                        m_IsDynamicDecisive_20 = True
                    End If
                    If m_reqAs_24 < AsC_Dyn Then
                        m_reqAs_24 = AsC_Dyn
                        m_IsDynamicDecisive_24 = True
                    End If
                    If m_reqAs_25 < AsC_Dyn Then
                        m_reqAs_25 = AsC_Dyn
                        m_IsDynamicDecisive_25 = True
                    End If
                End If
                'zdf auf Rechenwerte abrunden
                m_zdf = Math.Min(m_zdf, m_zdf_Limit)
                ' m_zdf·m_dv is first rounded to a whole number and then passed to the helper with
                ' a step of 5. m_zcf is handled the same way but on half its length, scaled back
                ' by 2, so m_zcf·m_dv is stepped in units of 10.
                m_zdf = Math.Round((m_zdf * m_dv), 0) / m_dv
                m_zcf = 2 * MathPlus.RoundDownCommonFactor(Of Double)(m_zcf * m_dv / 2, 5) / m_dv
                m_zdf = MathPlus.RoundDownCommonFactor(Of Double)(m_zdf * m_dv, 5) / m_dv
                ' For the 2er3er type, both spacings are derived from m_ld. For example, m_ld 300
                ' and m_dv 250 give m_zcf 1.8 and m_zdf min(1.2, limit). For other articles, an
                ' m_ld/m_dv above 1.02 times the limit switches the type to HDBcomplete instead.
                If m_HDBArt = eHDBArt.HDB2er3er Then 'SOLRITO2er3er; Bug 10905
                    If m_IsArt03 Then
                        m_zcf = 1.5 * m_ld / m_dv
                        m_zdf = Math.Min(m_ld / m_dv, m_zdf_Limit)
                    Else
                        '20220222 wenn ld>zdf_Limit machen wir HDBcomplete
                        If m_ld / m_dv <= m_zdf_Limit * 1.02 Then
                            m_zcf = 1.5 * m_ld / m_dv
                            m_zdf = Math.Min(m_ld / m_dv, m_zdf_Limit)
                        Else
                            m_HDBArt = eHDBArt.HDBcomplete
                        End If
                    End If
                End If
                ' At most 8 studs are allowed per element, and three-stud central placement starts
                ' disabled for this pass.
                m_max_nStud = 8 ' Bug#3250 auf 8 geändert
                m_ThreeStudC_accept = False
                ' Each divisor equals π·ds²/4 for the diameter in the name (25π ≈ 78.54 for 10).
                ' So each m_nds value is the bar count needed to reach that area.
                m_nds10 = MathPlus.RoundUp(Of Integer)(m_reqAs_10 / 78.53981633974483)
                m_nds12 = MathPlus.RoundUp(Of Integer)(m_reqAs_12 / 113.09733552923255)
                m_nds14 = MathPlus.RoundUp(Of Integer)(m_reqAs_14 / 153.93804002589985)
                m_nds16 = MathPlus.RoundUp(Of Integer)(m_reqAs_16 / 201.06192982974676)
                m_nds18 = MathPlus.RoundUp(Of Integer)(m_reqAs_18 / 254.46900494077323)
                m_nds20 = MathPlus.RoundUp(Of Integer)(m_reqAs_20 / 314.1592653589793)
                m_nds24 = MathPlus.RoundUp(Of Integer)(m_reqAs_24 / 452.3893421169302)
                m_nds25 = MathPlus.RoundUp(Of Integer)(m_reqAs_25 / 490.8738521234052)
                ' Diameters above m_ds_Limit are deselected. This code never sets them back to
                ' True.
                If m_ds_Limit < 10 Then m_select10 = False
                If m_ds_Limit < 12 Then m_select12 = False
                If m_ds_Limit < 14 Then m_select14 = False
                If m_ds_Limit < 16 Then m_select16 = False
                If m_ds_Limit < 18 Then m_select18 = False
                If m_ds_Limit < 20 Then m_select20 = False
                If m_ds_Limit < 24 Then m_select24 = False
                If m_ds_Limit < 25 Then m_select25 = False
                'Temp ohne Verankerung (Anzahl DB)
                If m_WithSteelShearHead Then
                    ' With a steel shear head, the length already covered by the head is
                    ' subtracted first, the rest is divided by m_dmMin, and at least 3 studs are
                    ' used. Elements are split in two.
                    m_nStud = MathPlus.RoundUp(Of Integer)(((m_ls - ((m_SteelShearHead.A.Value(Linear.mm)) - m_SteelShearHead.X.Value(Linear.mm) + dAk) / 2) / m_dmMin - m_zcf) / m_zdf + 3)
                    If m_nStud < 3 Then m_nStud = 3
                    Elementteilung = 2
                Else
                    ' Example: m_ls 1200, m_dv 300, m_zcf 1 and m_zdf 0.75 give (4 − 1)/0.75 + 2 =
                    ' 6 studs, the minimum being 2.
                    m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_dv - m_zcf) / m_zdf + 2)
                    If m_nStud < 2 Then m_nStud = 2
                End If
                ' A three-stud arrangement adds one stud to the count.
                Get_Is3Stud()
                If m_Is3Stud Then m_nStud += 1
                If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                    If m_ls > m_maxls + 0.01 Then
                        ' When a single foundation's length exceeds m_maxls, the count is based on
                        ' m_maxls. The spacing is then widened, but never beyond m_zdf_Limit, so
                        ' the (nStud − 2) intervals reach m_maxls + 0.25·m_dv. Reinforcement in
                        ' the outer perimeter is then no longer required.
                        m_nStud = MathPlus.RoundUp(Of Integer)((m_maxls / m_dv - m_zcf) / m_zdf + 2) : If m_nStud - 2 > 0 Then m_zdf = Math.Min(m_zdf_Limit, ((m_maxls + 0.25 * m_dv) / m_dv - m_zcf) / (m_nStud - 2))
                        m_IsUaRequired = False
                    End If
                End If
                ' Too many studs, or a length beyond Maxls_n_x_dm·m_dv, ends the pass with IsOk
                ' False and code 1020.
                If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_dv Then
                    Dim _ErrorCode As Integer = m_ErrorCode
                    m_ErrorCode = 1020
                    ' Only a 2er3er layout whose length is within the limit gets the question.
                    ' Answering No restores the previous code and marks the pass as repeated.
                    If m_HDBArt = eHDBArt.HDB2er3er And m_ls <= Maxls_n_x_dm * m_dv AndAlso m_ShowMessage And Not m_IsDataWritingBack Then 'show message for increasing Ra requirement
                        Dim pairs As KeyValuePair(Of String, Double)() = {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)}
                        Dim request As New ParameterRequest(Of YesNoRequest)("LengthHDB2er3erGreaterN_x_dm", YesNoRequest.No, pairs)
                        OnRequesting(request)
                        If request.Answer = YesNoRequest.No Then
                            m_ErrorCode = _ErrorCode
                            m_IsRepeated = True
                        End If
                    End If
                    IsOk = False : Exit Sub
                End If
                ' The existing length is the inverse of the stud count. For example, 6 studs with
                ' 0.75 and 1 at m_dv 300 give (4·0.75 + 1)·300 = 1200. With a steel shear head,
                ' the head's half-length is added and m_dmMin is used.
                If m_WithSteelShearHead Then
                    If Not m_Is3Stud Then
                        m_lsExisting = (m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm) + dAk) / 2 + ((m_nStud - 3) * m_zdf + m_zcf) * m_dmMin
                    Else
                        m_lsExisting = (m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm) + dAk) / 2 + ((m_nStud - 4) * m_zdf + m_zcf) * m_dmMin
                    End If
                Else
                    If Not (m_Is3Stud) Then
                        m_lsExisting = ((m_nStud - 2) * m_zdf + m_zcf) * m_dv
                    Else
                        m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dv
                    End If
                End If
                ' Two studs without a head also allow the three-stud central arrangement.
                If m_nStud = 2 And Not m_WithSteelShearHead Then m_ThreeStudC_accept = True ' Bug#3716 show zentrale Spalte on AVOR
                ' m_anord is saved so that each later rerun of Get_Typ starts from the arrangement
                ' held before the first call.
                Dim MemoryAnOrd = m_anord
                ' Without a StudrailPosition the pass stops here, before any type is chosen.
                ' Positions are created for the existing length plus 50.
                If StudrailPosition IsNot Nothing Then
                    SetDistanceLimits()
                    StudrailPosition.Create(m_Combination, m_lsExisting + 50, zulElemabst, m_SteelShearHead)
                    If m_IsBladeColumn Then Get_u(0.5 * m_dv)
                Else
                    Exit Sub
                End If
                Get_Typ()
                ' An m_dA below 1 means Get_Typ chose no diameter. One retry is made with the
                ' three-stud arrangement allowed. If it still fails, error 40 is raised further
                ' down.
                If m_dA < 1 AndAlso Not m_WithSteelShearHead Then
                    m_ThreeStudC_accept = True
                    m_anord = MemoryAnOrd
                    Get_Typ()
                End If
                ' For small intervals on split elements, the spacing is limited to 0.5, rounded
                ' again, and the count recomputed with at least 3 studs. The single-foundation cap
                ' is applied once more, and Get_Typ reruns.
                If m_Small_Interval And Elementteilung = 2 Then
                    m_zdf = Math.Min(m_zdf_Limit, 0.5)
                    m_zdf = MathPlus.RoundDownCommonFactor(Of Double)(m_zdf * m_dv, 5) / m_dv
                    m_nStud = Math.Max(MathPlus.RoundUp(Of Integer)((m_ls / m_dv - m_zcf) / m_zdf + 3), 3)
                    If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                        If m_ls > m_maxls + 0.01 Then
                            m_nStud = Math.Max(MathPlus.RoundUp(Of Integer)((m_maxls / m_dv - m_zcf) / m_zdf + 3), 3) : If m_nStud - 3 > 0 Then m_zdf = Math.Min(m_zdf_Limit, ((m_maxls + 0.25 * m_dv) / m_dv - m_zcf) / (m_nStud - 3))
                        End If
                    End If
                    m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dv
                    m_anord = MemoryAnOrd
                    Get_Typ()
                    ' After the rerun, one stud is removed again unless the three-stud arrangement
                    ' is active.
                    If Not (m_Is3Stud) Then m_nStud -= 1
                End If
                ' With a steel shear head, the existing length is rebuilt from the head
                ' half-length plus an offset. That offset is 40 for diameter 25 and 1.5·m_dA
                ' otherwise, for example 24 for diameter 16.
                If m_WithSteelShearHead Then
                    Dim U_ab_ASH As Double
                    Select Case m_dA
                        Case 25 : U_ab_ASH = 2 * 20
                        Case Else : U_ab_ASH = 1.5 * m_dA
                    End Select
                    m_lsExisting = (m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) / 2 + U_ab_ASH + ((m_nStud - 3) * m_zdf + m_zcf) * m_dv
                End If
                ' Split elements carry at least 3 studs in the inner group, and every extra m_nc
                ' stud is added to the count. For example, Elementteilung 1 with m_nc 4 adds 2
                ' studs and switches to split elements.
                If Elementteilung = 2 Then m_nc = Math.Max(m_nc, 3)
                If (Elementteilung = 1 And m_nc > 2) Or (Elementteilung = 2 And m_nc > 3) Then
                    If Elementteilung = 2 Then
                        m_nStud = m_nStud + m_nc - 3
                    Else
                        m_nStud = m_nStud + m_nc - 2
                        Elementteilung = 2
                    End If
                End If
                ' VRd_sy = nc·π/4·dA²·stress·elements/1000·cv, divided by m_nue for articles of
                ' type 03. For example, 2 studs of 10 at 435 on 8 elements with m_nue 1 and cv 1
                ' give about 546.6.
                If m_IsArt03 Then
                    If Elementteilung = 1 Then
                        m_VRd_sy = m_nc * Math.PI / 4 * (m_dA ^ 2) * m_HDBfsd * m_Elementanzahl / (m_nue * 1000) * m_cv_Factor
                    Else
                        m_VRd_sy = m_nc * Math.PI / 4 * (m_dA ^ 2) * m_HDBfsd * m_Elementanzahl / (m_nue * 1000) * m_cv_Factor
                    End If
                Else
                    ' Stress and area follow the chosen diameter. An unlisted diameter leaves the
                    ' values of the previous pass in m_SigmaSd and leaves As_disposed at 0.
                    Dim As_disposed As Double
                    Select Case m_dA
                        Case 10 : m_SigmaSd = m_SigmaSd_10 : As_disposed = m_reqAs_10
                        Case 12 : m_SigmaSd = m_SigmaSd_12 : As_disposed = m_reqAs_12
                        Case 14 : m_SigmaSd = m_SigmaSd_14 : As_disposed = m_reqAs_14
                        Case 16 : m_SigmaSd = m_SigmaSd_16 : As_disposed = m_reqAs_16
                        Case 18 : m_SigmaSd = m_SigmaSd_18 : As_disposed = m_reqAs_18
                        Case 20 : m_SigmaSd = m_SigmaSd_20 : As_disposed = m_reqAs_20
                        Case 24 : m_SigmaSd = m_SigmaSd_24 : As_disposed = m_reqAs_24
                        Case 25 : m_SigmaSd = m_SigmaSd_25 : As_disposed = m_reqAs_25
                        Case 11, 13, 15, 17, 19
                    End Select
                    If Elementteilung = 1 Then
                        m_VRd_sy = m_nc * Math.PI / 4 * (m_dA ^ 2) * m_SigmaSd * m_Elementanzahl / 1000 * m_cv_Factor
                    Else
                        m_VRd_sy = m_nc * Math.PI / 4 * (m_dA ^ 2) * m_SigmaSd * m_Elementanzahl / 1000 * m_cv_Factor
                    End If
                    ' Minimum reinforcement is reported only when the chosen area equals
                    ' m_A_sw_min and the governing share equals m_VEd/2, both within 0.001.
                    m_IsMinimumReinforcement = Math.Abs(As_disposed - m_A_sw_min) < 0.001 And Math.Abs(m_Vd_s - m_VEd / 2) < 0.001
                End If
                ' The required length is recorded before the checks below, which may still end the
                ' pass.
                m_erf_ls = m_ls
                Dim onlysteelbool As Boolean = False
                ' No usable diameter gives error 40 and ends the pass, whether or not the message
                ' is shown.
                If m_dA < 1 Then
                    m_ErrorCode = 40
                    If m_ShowMessage And Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("MoreCombinations"))
                        Exit Sub
                    End If
                    Exit Sub
                Else
                    Select Case m_dA
                        Case 10 : m_AsC = m_reqAs_10 : onlysteelbool = m_IsOnlySteelContributing_10
                        Case 12 : m_AsC = m_reqAs_12 : onlysteelbool = m_IsOnlySteelContributing_12
                        Case 14 : m_AsC = m_reqAs_14 : onlysteelbool = m_IsOnlySteelContributing_14
                        Case 16 : m_AsC = m_reqAs_16 : onlysteelbool = m_IsOnlySteelContributing_16
                        Case 18 : m_AsC = m_reqAs_18 : onlysteelbool = m_IsOnlySteelContributing_18
                        Case 20 : m_AsC = m_reqAs_20 : onlysteelbool = m_IsOnlySteelContributing_20
                        Case 24 : m_AsC = m_reqAs_24 : onlysteelbool = m_IsOnlySteelContributing_24
                        Case 25 : m_AsC = m_reqAs_25 : onlysteelbool = m_IsOnlySteelContributing_25
                        Case 11, 13, 15, 17, 19
                    End Select
                End If
                ' If the chosen diameter was capped to the all-steel area, the steel share
                ' reported becomes the full m_VEd.
                If onlysteelbool Then m_Vd_s = m_VEd
                ' An inner anchor distance above the allowed value always ends the pass with code
                ' 50.
                If Bemess.ElemabstD > zulElemabst Then
                    m_ErrorCode = 50 'Innerer Verankerungsabstand zu groß
                    If m_ShowMessage And Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                        Exit Sub
                    End If
                    Exit Sub
                End If
                ' For an outer anchor distance that is too large, answering No keeps the result
                ' and restores the previous code. Answering Yes, or running without messages,
                ' clears the result and ends with 160. While data is written back, the result is
                ' kept.
                If Bemess.ElemabstDaus > zulElemabst_Aussen Then
                    Dim _ErrorCode As Integer = m_ErrorCode
                    m_ErrorCode = 160 'Äusserer Verankerungsabstand zu gross
                    If m_ShowMessage Then
                        If Not m_IsDataWritingBack Then
                            Dim pairs As KeyValuePair(Of String, Double)() = {
                           New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                           New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen)
                       }
                            Dim request As New ParameterRequest(Of YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge", YesNoRequest.No, pairs)
                            Me.OnRequesting(request)
                            If request.Answer = YesNoRequest.No Then
                                m_ErrorCode = _ErrorCode
                            Else
                                Me.Clear() : m_ErrorCode = 160 : Exit Sub
                            End If
                        Else
                            m_ErrorCode = _ErrorCode
                        End If
                    Else
                        Me.Clear() : m_ErrorCode = 160 : Exit Sub
                    End If
                End If
                ' For a diameter AV reports as special, m_SK is set. Nothing here ever resets it
                ' to False.
                If AV.IsSpecialHa(m_dA) Then m_SK = True
                ' Naming follows the final stud type. HDBcomplete uses the steel shear head
                ' variant, or the 2er3er naming when m_HDBcompleteAs2er3er is set.
                Select Case m_HDBArt
                    Case eHDBArt.HDB2er3er
                        Get_Typ_Name()
                    Case eHDBArt.HDB_F, eHDBArt.LANLADEX_RISS_31
                        Get_Typ_Name_complete()
                    Case eHDBArt.HDBcomplete
                        If m_WithSteelShearHead Then
                            Call Get_Typ_Name_complete_SteelShearHead()
                        Else
                            If m_HDBcompleteAs2er3er Then
                                Call Get_Typ_Name()
                            Else
                                Call Get_Typ_Name_complete()
                            End If
                        End If
                End Select
                ' Collapse securing runs only when m_IsAsres_necessary is set. The
                ' no-reinforcement branch below always runs it.
                If m_IsAsres_necessary Then
                    SecuringAgainstTotalCollapse()
                End If
                ' Secondary elements exist only for split elements with more than 3 studs. For
                ' example, in cases 1–4, 8 and 9, 8 elements with m_nSecCorner 2 give 0.5·8/2 = 2.
                If m_Accept_Secoundary And Elementteilung = 2 And m_nStud > 3 Then
                    Select Case m_Fall
                        Case 1, 2, 3, 4, 8, 9 : m_nSecoundary = MathPlus.RoundUp(Of Integer)(0.5 * m_Elementanzahl / m_nSecCorner)
                        Case 5 : m_nSecoundary = 1
                        Case 6, 7, 10, 11 : m_nSecoundary = 1
                    End Select
                Else
                    m_nSecoundary = 0
                End If
                ' The perimeter is checked after the layout is final, and the outer-perimeter
                ' refresh is enabled before the opening and cost steps.
                Get_vorhua()
                m_allowRefreshPerimeterUa = True
                CheckOpenings()
                Get_Cost()
            Else
                ' Without reinforcement, the area flag is cleared and only collapse securing,
                ' openings and cost are computed.
                m_Is_As_necessary = False
                Call SecuringAgainstTotalCollapse()
                CheckOpenings()
                Get_Cost()
            End If
            ' Runs after both branches, except after the early exits above. A failing combined
            ' check records 1420 and prompts unless data is written back.
            Calculation_Minimum_Bar_Length()
            If Not (IsVEd_AA_OK()) Then
                m_ErrorCode = 1420
                If Not m_IsDataWritingBack Then
                    OnRequesting(New OkSimpleRequest("NotIsVEd_AA_OK"))
                End If
            End If
        End If
    End Sub
#End Region
End Class
