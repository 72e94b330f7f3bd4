Imports SOLRITO.Calculation.Kernel.Perimeter
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Kernel
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.DesignCode
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Loads
Imports SOLRITO.Contracts.SlabStack
Imports SellaVia.Measurement.UnitsExtension

Partial Public Class SIA2622013Calculation
    Inherits DesignCodeMethodBase
    Implements ISIA2622013Result(Of PerimeterType), IInnerPerimeterResultSIA2622013(Of PerimeterType), IOuterPerimeterResultSIA2622013(Of PerimeterType), IAnchorDistanceZoneC

    ''' <summary>
    ''' Works on the outer perimeter. m_ke and m_Acrit are overwritten for this pass and
    ''' restored before the end, so callers see them unchanged.
    ''' </summary>
    Private Sub Get_VRd_a(Index As eSIA262_Value)
        Dim ke As Double = m_ke
        Dim Acrit As Double = m_Acrit

        ' Bottom Plate or SingleFoundation
        Select Case m_SlabTyp
            Case eSlabTyp.BottomPlate
                'nach SIA 262 Ziffer 16.4.3 (1)
                If m_WithSteelShearHead Then
                    ' Without a shear head, the perimeter also moves out by half the
                    ' penetration depth.
                    m_Acrit = GetAcrit(m_ls + 0.5 * m_dm_red)
                Else
                    m_Acrit = GetAcrit(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
                End If
            Case eSlabTyp.SingleFoundation
                'nach SIA 262 Ziffer 16.4.3 (1)
                If m_WithSteelShearHead Then
                    m_Acrit = GetAcrit(m_ls + 0.5 * m_dm_red)
                Else
                    m_Acrit = GetAcrit(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
                End If
            Case Else
                'nach SIA 262 Ziffer 16.4.5.2 (1)
                If m_WithSteelShearHead Then
                    m_Acrit = GetAcrit(m_ls + 0.5 * m_dm_red)
                Else
                    m_Acrit = GetAcrit(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
                End If
        End Select
        'nach SIA 262 Ziffer 16.4.2.3 (2) Der Einfluss der Normalkraft (ke) darf unveraendert bleiben
        m_ke_out_prov = Calculation_ke_red()
        m_ke = m_ke_out_prov
        ''''Standardquerkraftueberpruefung
        Select Case m_ApproximationLevel
            Case 1
                'nach SIA 262 Ziffer 16.4.2.3 (1)  Nachweis des Bestands
                m_Psi_x(Index) = 3 / 2 * m_rs_x / m_dm_x_Input * m_fsd / m_Es
                m_Psi_y(Index) = 3 / 2 * m_rs_y / m_dm_y_Input * m_fsd / m_Es
                ' kr is capped at 2. Larger Psi, dm or kg lower kr.
                m_kr_x(Index) = Math.Min(1 / (0.45 + 0.18 * m_Psi_x(Index) * m_dm_x_Input * m_kg), 2)
                m_kr_y(Index) = Math.Min(1 / (0.45 + 0.18 * m_Psi_y(Index) * m_dm_y_Input * m_kg), 2)
                m_VRdc_x(Index) = m_kr_x(Index) * m_tau_cd * m_dv_red * m_ua * m_ke
                m_VRdc_y(Index) = m_kr_y(Index) * m_tau_cd * m_dv_red * m_ua * m_ke
                If m_SlabTyp = eSlabTyp.SingleFoundation And m_IsSigma0Auto Then
                    ' Ground pressure is derived from the governing resistance spread over the
                    ' footing area outside Acrit. lx*ly must exceed m_Acrit. It is computed
                    ' before the deductions below, which use it.
                    m_SIGMA_0 = Math.Min(m_VRdc_x(Index), m_VRdc_y(Index)) / (m_lx * m_ly - m_Acrit)
                End If
            Case 2
                'nach SIA 262 Ziffer 16.4.2.3 (1)  Bemessung Neu
                Calculation_VRdc(Index, 1, m_ua, m_dv_red, m_dm_x_Input, m_dm_y_Input)
            Case 3
                'nach SIA 262 Ziffer 16.4.2.3 (1)  Bemessung praeziser
                m_Psi_x(Index) = 6 / 5 * m_rs_x / m_dm_x_Input * m_fsd / m_Es * (m_mSd_x(Index) / m_mRd_x) ^ (3 / 2)
                m_Psi_y(Index) = 6 / 5 * m_rs_y / m_dm_y_Input * m_fsd / m_Es * (m_mSd_y(Index) / m_mRd_y) ^ (3 / 2)
                m_kr_x(Index) = Math.Min(1 / (0.45 + 0.18 * m_Psi_x(Index) * m_dm_x_Input * m_kg), 2)
                m_kr_y(Index) = Math.Min(1 / (0.45 + 0.18 * m_Psi_y(Index) * m_dm_y_Input * m_kg), 2)
                m_VRdc_x(Index) = m_kr_x(Index) * m_tau_cd * m_dv_red * m_ua * m_ke
                m_VRdc_y(Index) = m_kr_y(Index) * m_tau_cd * m_dv_red * m_ua * m_ke
                If m_SlabTyp = eSlabTyp.SingleFoundation And m_IsSigma0Auto Then
                    m_SIGMA_0 = Math.Min(m_VRdc_x(Index), m_VRdc_y(Index)) / (m_lx * m_ly - m_Acrit)
                End If
        End Select

        Select Case m_SlabTyp
            Case eSlabTyp.BottomPlate
                'nach SIA 262 Ziffer 18.3.2 (1) bis (5)  Verhalten am Plattenpilz
                m_deltaVEdSlab_a = 0.0#
                m_deltaVEdSigma0_qD_a = m_SIGMA_0 * m_Acrit
                m_VEd = m_VEd_Input - m_deltaVEdSigma0_qD_a
                m_VEddynMax = m_VEddynMax_Input - m_deltaVEdSigma0_qD_a
                m_VEddynMin = m_VEddynMin_Input - m_deltaVEdSigma0_qD_a
            Case eSlabTyp.SingleFoundation
                ' Getting the load out of perimeter
                m_deltaVEdSlab_a = 0.0#
                m_deltaVEdSigma0_qD_a = m_SIGMA_0 * m_Acrit

                m_VEd = m_VEd_Input - m_deltaVEdSigma0_qD_a
                m_VEddynMax = m_VEddynMax_Input - m_deltaVEdSigma0_qD_a
                m_VEddynMin = m_VEddynMin_Input - m_deltaVEdSigma0_qD_a
            Case Else
                'nach SIA 262 Ziffer 16.4.5.8 (2) Gewicht und Aufbeton
                m_deltaVEdSlab_a = 0.000025 * (m_Acrit + (m_Acrit + GetAcrit(m_ls)) / 2.0#) * m_h / 2.0#
                m_deltaVEdSigma0_qD_a = m_SIGMA_0 * m_Acrit
                m_VEd = m_VEd_Input - m_deltaVEdSigma0_qD_a - m_deltaVEdSlab_a
                m_VEddynMax = m_VEddynMax_Input - m_deltaVEdSigma0_qD_a - m_deltaVEdSlab_a
                m_VEddynMin = m_VEddynMin_Input - m_deltaVEdSigma0_qD_a - m_deltaVEdSlab_a
        End Select

        ' Only m_VEd is clamped at zero. The dynamic values may stay negative after the
        ' deduction.
        m_VEd = Math.Max(m_VEd, 0)
        'nach SIA 262 Ziffer 16.4.2.3 (1)  Nachweis des Bestands
        m_ke = ke
        m_Acrit = Acrit
        ' The weaker direction governs. On a tie, kr is taken from x.
        m_VRdc(Index) = Math.Min(m_VRdc_x(Index), m_VRdc_y(Index))
        If m_VRdc_x(Index) <= m_VRdc_y(Index) Then
            m_kr(Index) = m_kr_x(Index)
        Else
            m_kr(Index) = m_kr_y(Index)
        End If
    End Sub

    ''' <summary>
    ''' dui must be set before get_ua
    ''' calculates ua
    ''' </summary>
    Protected Overrides Sub Get_ua()
        ' m_PerimeterID and m_dui are saved because Get_u works under the "ua" ID and changes
        ' m_dui. Both are restored after m_dua is taken.
        Dim PerimeterIDBuffer As String = m_PerimeterID
        m_PerimeterID = "ua"
        Dim duiBuf As Double = m_dui
        If m_WithSteelShearHead Then
            m_ua = Get_u(m_ls + 0.5 * m_dm_red)
        Else
            m_ua = Get_u(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
        End If
        m_OuterPerimeterType = m_TempPerimeterType
        'nach SIA 262 CH:2012 Ziffer 16.4.5.2.5        fuer ebene Bauteile genuegt nach Strassenbrucken-Richtlinie Ziffer 6.2.6.2 (4) ks = 1.0
        m_dua = m_dui
        'nach SIA 262 Ziffer 16.4.5.5 (1)
        m_dui = duiBuf
        m_PerimeterID = PerimeterIDBuffer
    End Sub

    ''' <summary>
    ''' calculates vorh(ua) at ls0 = lsExisting after setting a ls0
    ''' it alsocalculates the deltaVEdsigma0 and the deltaVEdsla
    ''' return the information if the user is changing perimeter to calculate the vorh(ua)
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Get_vorhua() As Boolean
        Dim PerimeterHasChanged As Boolean
        Dim deltaVEdSlab_a_bak = m_deltaVEdSlab_a
        Dim deltaVEdSigma0_qD_a_bak = m_deltaVEdSigma0_qD_a
        ''Keep values to get ua and not impact final values
        m_ke_out_req = m_ke_out_prov 'since we are changing ls
        Dim ls_bak = m_ls
        ' The existing perimeter is evaluated at m_lsExisting. m_ls is restored before the
        ' second Get_ua call, so m_ua again reflects the required ls.
        m_ls = m_lsExisting
        Get_ua()
        m_vorh_ua = m_ua
        Dim VEd_bak As Double
        VEd_bak = m_VEd
        Get_VRd_a(eSIA262_Value.e_ua_vorh)
        ' Get_VRd_a rewrites m_VEd, so the value from before the existing-perimeter pass is
        ' put back.
        m_VEd = VEd_bak
        m_OuterPerimeterType = m_TempPerimeterType
        Dim PerimeterID_Bak As String
        PerimeterID_Bak = m_PerimeterID
        m_PerimeterID = "ua"
        'The behaviour here is slightly different.
        'We would like to keep the perimeter that is existing
        ' But we will keep it only if user has not changed the ua perimeter.
        If m_WithSteelShearHead Then
            ' For single foundations, the UI perimeter is set only when m_ax lies beyond the
            ' perimeter offset.
            If m_IsUaRequired AndAlso (m_SlabTyp <> eSlabTyp.SingleFoundation OrElse m_ax > lsExisting + 0.5 * m_dm_red) Then
                PerimeterCalculationSetUiPerimeter(m_PerimeterID, m_ls + 0.5 * m_dm_red)
            End If
        Else
            If m_IsUaRequired AndAlso (m_SlabTyp <> eSlabTyp.SingleFoundation OrElse m_ax > lsExisting + 0.5 * (m_dm_red + m_hA_PenetrationDepth)) Then
                PerimeterCalculationSetUiPerimeter(m_PerimeterID, m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
            End If
        End If
        m_PerimeterID = PerimeterID_Bak
        m_ls = ls_bak
        'Resetting as it is required that the vorhua remains the highest and the first.
        Get_ua()
        ' The deductions computed at the existing perimeter are discarded, and the saved ones
        ' are kept.
        m_deltaVEdSlab_a = deltaVEdSlab_a_bak
        m_deltaVEdSigma0_qD_a = deltaVEdSigma0_qD_a_bak
        Return PerimeterHasChanged
    End Function

    Protected Overrides Sub Calculation()
        'QSVB-373
        If (m_WithSteelShearHead) Then
            ' With a steel shear head, the penetration depth is added to the depths only while
            ' CalculationMain runs. It is subtracted afterwards, so the stored depths are
            ' unchanged on return.
            m_dm_x += m_hA_PenetrationDepth
            m_dm_y += m_hA_PenetrationDepth
            m_dv += m_hA_PenetrationDepth
        End If

        CalculationMain()
        'QSVB-373
        If (m_WithSteelShearHead) Then
            m_dm_x -= m_hA_PenetrationDepth
            m_dm_y -= m_hA_PenetrationDepth
            m_dv -= m_hA_PenetrationDepth
        End If
    End Sub
End Class
