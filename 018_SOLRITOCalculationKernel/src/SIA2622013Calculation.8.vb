' Holds design checks and derived values for a slab or foundation support calculation, working on
' the instance fields shared by the rest of this partial class. Each check reads inputs such as
' the case number m_Fall, dimensions, depths and ratios. It writes results, m_ErrorCode and flags
' back into those fields. User decisions go through OnRequesting, and the request's Answer is read
' as soon as that call returns, so the handler must fill it in synchronously. m_IsDataWritingBack
' suppresses dialogs. m_IsRepeated tells the caller to run the calculation again with the chosen
' option.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter

Partial Public Class SIA2622013Calculation
    Inherits DesignCodeMethodBase
    Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
    Implements IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
    Implements IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)
    Implements IAnchorDistanceZoneC

    ''' <summary>
    ''' Returns True at approximation level 1 or when the geometric mean of the current ratios
    ''' reaches the mean of the minimum ratios. Example: minimums 0.50 and 0.32 give min_roh 0.40;
    ''' current 0.40 and 0.39 give 0.395, which is below 0.3999, so the check fails. On failure it
    ''' returns False, and it sets either error 100 or m_IsRepeated.
    ''' </summary>
    Private Function RohGreaterEqualMinRoh() As Boolean
        Dim roh As Double
        If m_ApproximationLevel = 1 Then
            Return True
        End If

        'determinate m_min_roh_x and m_min_roh_y
        Get_min_rohM()

        ' The values are rounded before the mean is formed, so the comparison uses the same
        ' two-decimal values that are passed to the requests below.
        m_min_roh_x = Math.Round(m_min_roh_x, 2)
        m_min_roh_y = Math.Round(m_min_roh_y, 2)

        Dim min_roh As Double = Math.Sqrt(m_min_roh_x * m_min_roh_y)

        'Rundungstoleranz ist definiert bei 0.0001
        Dim factor As Double = 0.0001
        If Math.Sqrt(m_roh_x * m_roh_y) < (min_roh - factor) Then
            ' Error 100 is set here when the larger minimum exceeds max_roh, independent of which
            ' branch follows.
            roh = Math.Max(m_min_roh_x, m_min_roh_y)
            If roh > max_roh Then
                m_ErrorCode = 100
            End If

            'Data_writing_back
            If m_IsDataWritingBack Then
                'es muss ein Errorcode geschrieben werden sonst wird der Wert in der CADOutput nicht angezeichnet
                m_ErrorCode = 100
                Return False
            Else
                If m_min_roh_x <= max_roh And m_min_roh_y <= max_roh Then
                    ' The third value passed is the rounded geometric mean of m_min_roh_Mx and
                    ' m_min_roh_My, not of the two rounded values passed before it.
                    Dim optionsRequest = GetReinforcementRationOptionsRequest("MinRoh", m_min_roh_x, m_min_roh_y, Math.Round(Math.Sqrt(m_min_roh_Mx * m_min_roh_My), 2), max_roh)
                    OnRequesting(optionsRequest)

                    ' Any answer except Cancel schedules a repeated run with the chosen option.
                    ' Cancel ends with error 100.
                    If optionsRequest.Answer.ID <> "Cancel" Then
                        m_IsRepeated = True
                        Return False
                    End If

                    m_ErrorCode = 100
                    Return False
                Else
                    ' If a minimum exceeds max_roh, no options are offered, only a yes/no notice.
                    ' The result is False whatever the answer; error 100 is already set above.
                    Dim request As New ParameterRequest(Of YesNoRequest)("RohGreaterEqualMinRoh", YesNoRequest.No)
                    request.Params.Add("min_roh_Mx", Me.m_min_roh_x)
                    request.Params.Add("min_roh_My", Me.m_min_roh_y)
                    request.Params.Add("max_roh_M", max_roh)
                    OnRequesting(request)
                    Return False
                End If
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Offers the required ratios m_erf_roh_x/y as options. It returns True only when messages are
    ''' enabled, data is not being written back, both minimum ratios are within max_roh and the user
    ''' does not cancel, and in that case it also sets m_IsRepeated.
    ''' </summary>
    Protected Overrides Function VEdGreaterVRdmaxIncreaseRohRequest() As Boolean
        If Not Me.m_ShowMessage OrElse m_IsDataWritingBack Then
            Return False
        End If
        If m_min_roh_x <= max_roh And m_min_roh_y <= max_roh Then
            Dim optionsRequest = GetReinforcementRationOptionsRequest("VEdGreaterVRdmax", m_erf_roh_x, m_erf_roh_y, Math.Round(Math.Sqrt(m_erf_roh_x * m_erf_roh_y), 2), max_roh)
            OnRequesting(optionsRequest)
            If optionsRequest.Answer.ID <> "Cancel" Then
                m_IsRepeated = True
                Return True
            End If
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Compares the entered depths, plus the penetration depth, with depths derived from thickness,
    ''' cover and bar diameters. A diameter of -1 on either axis skips the check and yields True.
    ''' Example: h 250, cover 30, diameters 16 and 14 give 250-8-30 = 212 for x and 250-7-30-16 =
    ''' 197 for y.
    ''' </summary>
    Protected Overloads Overrides Function CheckDmCorrespondingDiameter(tolerance As Double) As Boolean
        If (m_diameterX <> -1 AndAlso m_diameterY <> -1) Then
            If m_IsDataWritingBack Then
                Return False
            End If
            Dim c As Double = m_co
            ' Bottom plates and single foundations measure from the cover m_cu, while other slab
            ' types use m_co.
            If (Me.SlabTyp = EnumDictionary.eSlabTyp.BottomPlate OrElse Me.SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) Then
                c = m_cu
            End If
            Dim valuex As Double = m_h - m_diameterX / 2 - c
            Dim valuey As Double = m_h - m_diameterY / 2 - c - m_diameterX
            ' The layer with the larger entered depth is treated as the outer layer, so the other
            ' layer also loses the outer bar's full diameter.
            If m_dm_y > m_dm_x Then
                valuex = m_h - m_diameterX / 2 - c - m_diameterY
                valuey = m_h - m_diameterY / 2 - c
            End If
            Dim request As New ParameterRequest(Of YesNoRequest)("DmCorrespondingDiameter", YesNoRequest.No)
            If Math.Abs(m_dm_x + m_hA_PenetrationDepth - valuex) > tolerance Then
                request.Params.Add("approximateX", valuex)
            End If
            If Math.Abs(m_dm_y + m_hA_PenetrationDepth - valuey) > tolerance Then
                request.Params.Add("approximateY", valuey)
            End If
            If request.Params.Count > 0 Then
                ' If there are deviations but this is not the first calculation variant, they are
                ' accepted without asking.
                If Not m_IsFirstCalculationVariant OrElse m_IsDataWritingBack Then
                    Return True
                End If
                request.Params.Add("tolerance", tolerance)
                request.Params.Add("dmx", (m_dm_x + m_hA_PenetrationDepth))
                request.Params.Add("dmy", (m_dm_y + m_hA_PenetrationDepth))
                OnRequesting(request)

                ' Yes accepts the entered depths. No requests a repeated run and returns False.
                ' Any other answer falls through to True.
                Select Case request.Answer
                    Case YesNoRequest.Yes
                        Return True
                    Case YesNoRequest.No
                        m_IsRepeated = True
                        Return False
                End Select

            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks that sintx fits within m_A and sinty within m_B, each with a 0.001 tolerance. When
    ''' PlusService treats errors as warnings, the check is bypassed entirely.
    ''' </summary>
    Private Function CheckSintXSintY() As Boolean

        If Not PlusService Is Nothing AndAlso PlusService.Enabled AndAlso PlusService.IsErrorAsWarning Then
            Return True
        End If

        Dim txBool As Boolean
        Dim tyBool As Boolean

        txBool = m_sintx <= m_A + 0.001
        tyBool = m_sinty <= m_B + 0.001

        ' In cases 5 to 8, sinty is also limited by m_A instead of m_B.
        If m_Fall = 5 Or m_Fall = 6 Or m_Fall = 7 Or m_Fall = 8 Then

            tyBool = m_sinty <= m_A + 0.001

        End If

        If Not txBool Then

            m_ErrorCode = 1301

        End If
        If Not tyBool Then

            m_ErrorCode = 1302

        End If
        ' When both limits fail, 1303 overwrites the single-axis codes set just above.
        If Not txBool And Not tyBool Then

            m_ErrorCode = 1303

        End If

        Return txBool And tyBool

    End Function


#Region "EC2New"
    ''' <summary>
    ''' Single foundations need no collapse reinforcement and leave immediately. Otherwise k_beta is
    ''' taken from the ductility class and the reinforcement inclination. Class A, any other class,
    ''' or an inclination other than 0, 30 or 45 leaves it at 0, which raises error 2010 and stops.
    ''' The method then computes the control perimeter m_uint, the cap m_maxVRdres, the force
    ''' m_Vdres and the area m_Asres.
    ''' </summary>
    Private Sub SecuringAgainstTotalCollapse()

        If (m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation) Then
            m_IsAsres_necessary = False
            Exit Sub
        Else
            m_IsAsres_necessary = True
        End If

        m_k_beta = 0


        Select Case m_ductilityClass.Trim()
            Case "A"
            Case "B"
                Select Case m_reinforcementInclination
                    Case 0
                        m_k_beta = 0.37
                    Case 30
                        m_k_beta = 0.54
                    Case 45
                        m_k_beta = 0.69
                End Select
            Case "C"
                Select Case m_reinforcementInclination
                    Case 0
                        m_k_beta = 0.49
                    Case 30
                        m_k_beta = 0.58
                    Case 45
                        m_k_beta = 0.74
                End Select
        End Select

        If m_k_beta = 0 Then


            m_ErrorCode = 2010
            If m_ShowMessage And Not m_IsDataWritingBack Then

                Me.OnRequesting(New OkSimpleRequest("SecuringAgainstTotalCollapse_kbetaIsNull"))

            End If
            Exit Sub

        End If

        ' Cases 1, 5 and 10 count both side terms twice. Cases 2, 6 and 9 double the sinty/dintx
        ' term. Case 3 doubles the sintx/dinty term. Cases 4, 7 and 8 count each term once.
        ' Example, case 4 with sinty = sintx = 300 and dintx = dinty = 200: 300+314.16+300+314.16
        ' = 1228.3. Any other case leaves both fields unchanged.
        Select Case Me.m_Fall
            Case 1, 5, 10
                m_uint = 2 * (m_sinty + (Math.PI / 2) * m_dintx + m_sintx + (Math.PI / 2) * m_dinty)
                m_maxVRdres = (1.7 * m_tau_cd * ((m_sinty + ((Math.PI / 2) * m_dintx)) * m_dintx + (m_sintx + (Math.PI / 2) * m_dinty) * m_dinty) * 2)
            Case 2, 6, 9
                m_uint = 2 * (m_sinty + (Math.PI / 2) * m_dintx) + m_sintx + (Math.PI / 2) * m_dinty
                m_maxVRdres = (1.7 * m_tau_cd * ((m_sinty + ((Math.PI / 2) * m_dintx)) * m_dintx * 2 + (m_sintx + (Math.PI / 2) * m_dinty) * m_dinty))
            Case 3
                m_uint = m_sinty + (Math.PI / 2) * m_dintx + 2 * (m_sintx + (Math.PI / 2) * m_dinty)
                m_maxVRdres = 1.7 * m_tau_cd * ((m_sinty + (Math.PI / 2) * m_dintx) * m_dintx + (m_sintx + (Math.PI / 2) * m_dinty) * m_dinty * 2)
            Case 4, 7, 8
                m_uint = m_sinty + (Math.PI / 2) * m_dintx + m_sintx + (Math.PI / 2) * m_dinty
                m_maxVRdres = (1.7 * m_tau_cd * ((m_sinty + (Math.PI / 2) * m_dintx) * m_dintx + (m_sintx + (Math.PI / 2) * m_dinty) * m_dinty))
        End Select

        m_Vdres = m_VEd / 1.4
        ' k_beta is non-zero here because the zero case exited above.
        m_Asres = m_Vdres / (m_fsd * m_k_beta)

        ' Exceeding the cap only records error 2020 and an optional message, while m_Asres keeps
        ' its computed value.
        If m_Vdres > m_maxVRdres + 0.001 Then

            m_ErrorCode = 2020
            If m_ShowMessage And Not m_IsDataWritingBack Then

                Me.OnRequesting(New OkSimpleRequest("SecuringAgainstTotalCollapse_VdresGreaterMaxVRdres"))

            End If

        End If

    End Sub
    ''' <summary>
    ''' Applies only to single foundations that need reinforcement and returns True for everything
    ''' else. The longer cantilever governs. Its length beyond erf_ls plus half of dv_red is loaded
    ''' by the uniform pressure VEd_Input/(lx·ly). Example: lx = ly = 2000 and A = B = 400 give 800
    ''' each way. The lengths are equal, so y is used. With erf_ls 100 and dv_red 200 the loaded
    ''' length is 600 and the area is 600·2000.
    ''' </summary>
    Private Function IsVEd_AA_OK() As Boolean
        If m_SlabTyp <> EnumDictionary.eSlabTyp.SingleFoundation OrElse Not m_Is_As_necessary Then
            Return True
        End If
        Dim erf_ls_ As Double = m_erf_ls
        Dim dv_red_ As Double = m_dv_red

        Dim length_x_ As Double
        Dim length_y_ As Double
        ' Case 5 uses m_A for both directions.
        Select Case m_Fall
            Case 1, 10
                length_x_ = (m_lx - m_A) / 2
                length_y_ = (m_ly - m_B) / 2
            Case 5
                length_x_ = (m_lx - m_A) / 2
                length_y_ = (m_ly - m_A) / 2
        End Select

        Dim as_ As Double
        Dim length_y_tot_ As Double
        Dim l_ As Double
        Dim d_ As Double
        Dim mRd_ As Double
        If length_x_ > length_y_ Then
            '2.1  Nachweis in Richtung x
            length_y_tot_ = length_x_ - (erf_ls_ + 0.5 * dv_red_)
            as_ = length_y_tot_ * m_ly
            l_ = m_ly
            d_ = m_dm_y
            mRd_ = m_mRd_x
        Else
            '2.1  Nachweis in Richtung y
            length_y_tot_ = length_y_ - (erf_ls_ + 0.5 * dv_red_)
            as_ = length_y_tot_ * m_lx
            l_ = m_lx
            d_ = m_dm_x
            mRd_ = m_mRd_y
        End If

        m_VEd_AA = m_VEd_Input / (m_lx * m_ly) * as_

        ' This is the cantilever moment per unit width, pressure·length²/2. Its ratio to mRd_
        ' scales the strain used below.
        Dim m_ As Double = m_VEd_Input / (m_lx * m_ly) * length_y_tot_ ^ 2 / 2

        Dim eps_ As Double = m_fsd / m_Es * m_ / mRd_

        ' Above the resistance, the strain is fixed at 1.5 times fsd/Es instead of growing with
        ' the ratio. Approximation level 1 then overrides both with fsd/Es.
        If (m_ / mRd_) > 1.001 Then
            eps_ = m_fsd / m_Es * 1.5
        End If

        If m_ApproximationLevel = 1 Then
            eps_ = m_fsd / m_Es
        End If
        ' The factor decreases as strain, depth and m_kg grow. With eps·d·kg = 0.5 it is 1/1.5 ≈
        ' 0.667.
        Dim kd_aa_ As Double = 1 / (1 + eps_ * d_ * m_kg)
        m_VRdc_AA = (kd_aa_ * m_tau_cd) * dv_red_ * l_

        'Is there no Load for the inner region?
        If length_x_ <= erf_ls_ + 0.5 * dv_red_ AndAlso length_y_ <= erf_ls_ + 0.5 * dv_red_ Then
            m_VEd_AA = 0
            Return True
        End If
        m_VEd_AA_DIV_VRdc_AA = m_VEd_AA / m_VRdc_AA
        ' A ratio up to 1.0001 passes, as a rounding tolerance.
        Return m_VEd_AA_DIV_VRdc_AA < 1.0001

    End Function
#End Region

    ''' <summary>
    ''' Finds the smallest ls that satisfies VEddynMax/VRd ≤ min(0.9, 0.5 + 0.45·VEddynMin/VRd). It
    ''' first tries ls = 0. If that fails, it tries the maximum Maxls_n_x_dm·dv, and if even that
    ''' fails it reports error 1020. Otherwise it bisects between 0 and the maximum.
    ''' </summary>
    Protected Overrides Function Get_erfls_Dyn() As Boolean

        Dim ret As Boolean = True

        m_ls = 0.0
        m_lsDyn = m_ls

        ' Get_ua and Get_VRd_ct_a_Dyn are rerun after every change of m_ls, always in this order,
        ' so m_ua and m_VRd_ct_a_Dyn match the current ls.
        Get_ua()
        Get_VRd_ct_a_Dyn()

        If m_VEddynMax / m_VRd_ct_a_Dyn <= Math.Min(0.9, 0.5 + 0.45 * m_VEddynMin / m_VRd_ct_a_Dyn) Then

            PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")

            m_erf_ua_Dyn = m_ua

        Else

            m_ls = (Maxls_n_x_dm * m_dv)
            m_lsDyn = m_ls

            Get_ua()
            Get_VRd_ct_a_Dyn()

            If m_VEddynMax / m_VRd_ct_a_Dyn > Math.Min(0.9, 0.5 + 0.45 * m_VEddynMin / m_VRd_ct_a_Dyn) Then

                m_erf_ua_Dyn = m_ua
                ret = False
                m_ErrorCode = 1020
                If (Not m_IsDataWritingBack) Then
                    OnRequesting(New ParameterRequest(Of OkRequest)("lsGreaterMaxls", OkRequest.Ok,
                        New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)))
                End If

            Else

                Dim min As Double = 0
                Dim max As Double = (Maxls_n_x_dm * m_dv)

                m_ls = ((max - min) / 2) + min

                ' Bisection: passing values become the new upper bound and failing ones the new
                ' lower bound. Example: with a maximum of 400 it tests 200, then 100 or 300, and
                ' it stops once the bounds are within 0.01.
                While Math.Abs(max - min) > 0.01

                    Get_ua()
                    Get_VRd_ct_a_Dyn()

                    ' Inside the loop the comparison is strict, while the checks outside use ≤ and
                    ' >.
                    If m_VEddynMax / m_VRd_ct_a_Dyn < Math.Min(0.9, 0.5 + 0.45 * m_VEddynMin / m_VRd_ct_a_Dyn) Then

                        max = m_ls
                        m_ls = m_ls - ((m_ls - min) / 2)

                    Else

                        min = m_ls
                        m_ls = ((max - m_ls) / 2) + m_ls

                    End If
                End While

                ' The result is the last midpoint tried. m_erf_ua_Dyn comes from the evaluation at
                ' that ls.
                m_lsDyn = m_ls
                m_erf_ua_Dyn = m_ua
                PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")

            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Sets the dynamic reduction factor for the chosen basis, then takes the resistance m_VRdc(2)
    ''' from Get_VRd_a. For ZUL, the Max with 1 keeps the factor ≤ 1. With ke_dyn 1 and ls 0 it is
    ''' 1/1.17 ≈ 0.855, and a longer ls raises it toward 1. Any other basis keeps the previous
    ''' factor.
    ''' </summary>
    Private Sub Get_VRd_ct_a_Dyn()

        Select Case m_Basis_dyn

            Case SOLRITO.Contracts.EnumDictionary.QdynBasis.ZUL
                If (m_Fall = 4 Or m_Fall = 7) Then

                    m_Beta_dynRed = 1 / Math.Max(1.17 / m_ke_dyn / (1 + 0.2 * m_ls / m_d), 1)

                Else
                    m_Beta_dynRed = 1 / Math.Max(1.17 / m_ke_dyn / (1 + 0.15 * m_ls / m_d), 1)

                End If


            Case SOLRITO.Contracts.EnumDictionary.QdynBasis.Based_on_EC2_ConsiderConcreteStrength
                ' The lower bound of 1.1 caps this factor at 1/1.1 ≈ 0.909.
                m_Beta_dynRed = 1 / Math.Max(1.0 / m_ke_dyn / (1 + 0.1 * m_ls / m_d), 1.1)
            Case SOLRITO.Contracts.EnumDictionary.QdynBasis.DIN_1045_1
                m_Beta_dynRed = 1 / m_ke_dyn
        End Select

        Me.Get_VRd_a(EnumDictionary.eSIA262_Value.e_ua)

        m_VRd_ct_a_Dyn = m_VRdc(2)

    End Sub

    ''' <summary>
    ''' Minimum bar lengths per case, skipped for single foundations. When bars run both ways past
    ''' the column the length is min(max(A+2ls+5dv, A+6dv), 2rs). When they run one way it is
    ''' min(max(A+ls+2.5dv, A+3dv), rs+A/2), plus the edge distance m_c or m_E where added. Example:
    ''' A 300, ls 150, dv 20 and rs 500 give max(700, 420) = 700, then min(700, 1000) = 700.
    ''' </summary>
    Private Sub Calculation_Minimum_Bar_Length()
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
            Exit Sub
        End If
        Select Case Me.m_Fall
            Case 1, 10
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_x)
                m_l_bar_y = Math.Min(Math.Max(m_B + 2 * m_lsExisting + 5 * m_dv, m_B + 6 * m_dv), 2 * m_rs_y)
            Case 2
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_x)
                m_l_bar_y = Math.Min(Math.Max(m_B + m_lsExisting + 2.5 * m_dv, m_B + 3 * m_dv), m_rs_y + m_B / 2) + m_E
            Case 3
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_x + m_A / 2) + m_c
                m_l_bar_y = Math.Min(Math.Max(m_B + 2 * m_lsExisting + 5 * m_dv, m_B + 6 * m_dv), 2 * m_rs_y)
            Case 4
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_x + m_A / 2) + m_c
                m_l_bar_y = Math.Min(Math.Max(m_B + m_lsExisting + 2.5 * m_dv, m_B + 3 * m_dv), m_rs_y + m_B / 2) + m_E
            Case 5
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_x)
                m_l_bar_y = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_y)
            Case 6
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_x)
                m_l_bar_y = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_y + m_A / 2) + m_E
            Case 7
                m_l_bar_x_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_x + m_A / 2) + m_c
                m_l_bar_y = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_y + m_A / 2) + m_E
            Case 8
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_x + m_A / 2)
                m_l_bar_y = Math.Min(Math.Max(m_A + m_lsExisting + 2.5 * m_dv, m_A + 3 * m_dv), m_rs_y + m_A / 2)
                ' Cases 8 and 9 also keep the length beyond the column as Slablength, with its own
                ' formula.
                m_l_bar_x_Slablength = m_l_bar_x - m_A
                m_l_bar_x_Slablength_Formula = "{0} + l</BOT/bd/>"
            Case 9
                m_l_bar_x_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_y_Formula = "{0} + 2 * l</BOT/bd/>"
                m_l_bar_x = Math.Min(Math.Max(m_A + 2 * m_lsExisting + 5 * m_dv, m_A + 6 * m_dv), 2 * m_rs_x)
                m_l_bar_y = Math.Min(Math.Max(m_B + m_lsExisting + 2.5 * m_dv, m_B + 3 * m_dv), m_rs_y + m_B / 2)
                m_l_bar_y_Slablength = m_l_bar_y - m_B
                m_l_bar_y_Slablength_Formula = "{0} + l</BOT/bd/>"
        End Select
        ' The formula templates get a middle dot for multiplication and a spaced "/ bd/" token for
        ' display. Any other case leaves both formulas unchanged.
        m_l_bar_x_Formula = m_l_bar_x_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")
        m_l_bar_y_Formula = m_l_bar_y_Formula.Replace("*", "·").Replace("/bd/", "/ bd/")
    End Sub

    ''' <summary>
    ''' True when the position's name contains none of the filter strings, using case-sensitive
    ''' substring search. An empty filter lets every position through.
    ''' </summary>
    Private Function IsStudrailPositionNotFiltered(n As IStudrailPositions) As Boolean
        Return Not StudrailPositionsFilter.Where(Function(m) n.Name.IndexOf(m) > -1).Any()
    End Function

End Class
