' Punching-shear design steps for a column in a slab or foundation: find the required reinforced
' length ls by bisection on the anchor-zone resistance, turn it into a stud count and rail layout,
' and check the maximum resistance and the reinforcement ratio it needs. Get_erfls wraps
' Calculation_erfls, which searches ls. Calculation_Arrangement then derives the stud count,
' builds the rail layout through StudrailPosition, picks a diameter through Get_Typ and sets error
' codes and user requests on failure. Get_VRdct computes the critical perimeter and the concrete
' resistance, Calculation_RohVRdmax bisects the ratio at which IsVEdGreaterVRdmax passes, and the
' u0 and du helpers subtract opening losses from perimeters. The methods share state through the
' class's m_ fields, and m_VEd is lowered in place by the soil terms, so callers reset it from
' m_VEdInput or restore a saved copy.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Math.MathPlus

Imports SellaVia.Common
Imports SellaVia.Common.Exceptions
Imports SellaVia.Measurement

Partial Public Class ETACalculation
    Inherits Ec2FraCalculation
    Implements IETAResult(Of PerimeterType, QdynBasis), IInnerPerimeterResultETA(Of PerimeterType), IOuterPerimeterResultETA(Of PerimeterType), IAnchorDistanceZoneC

#Region "Berechnung"

    ''' <summary>
    ''' Turns the required length m_ls into a stud count per rail and checks it against the limits,
    ''' then lays out the rails, picks a diameter, checks the anchor spacings and sets the type
    ''' names and the secondary rail count. Returns False with m_ErrorCode set (1020, 40, 50, 160 or
    ''' a code from BondProofCalculation), or when StudrailPosition is Nothing. Returns True only
    ''' after Get_vorhua has run.
    ''' </summary>
    Protected Function Calculation_Arrangement() As Boolean

        ' Allows at most eight studs per rail. The three-stud C variant stays off until the
        ' diameter search below retries with it.
        m_max_nStud = 8
        m_ThreeStudC_accept = False
        ' Gives the number of bars of each diameter needed to reach m_AsC, with each bar counting
        ' π·d²/4. Example: m_AsC = 500 and d = 10 give 500 / 78.54 = 6.37, rounded up to 7.
        m_nds10 = RoundUp(m_AsC / (Math.PI * (10 ^ 2) / 4))
        m_nds12 = RoundUp(m_AsC / (Math.PI * (12 ^ 2) / 4))
        m_nds14 = RoundUp(m_AsC / (Math.PI * (14 ^ 2) / 4))
        m_nds16 = RoundUp(m_AsC / (Math.PI * (16 ^ 2) / 4))
        m_nds18 = RoundUp(m_AsC / (Math.PI * (18 ^ 2) / 4))
        m_nds20 = RoundUp(m_AsC / (Math.PI * (20 ^ 2) / 4))
        m_nds25 = RoundUp(m_AsC / (Math.PI * (25 ^ 2) / 4))
        Get_Is3Stud()
        ' A three-stud layout halves the stud spacing factor before the counts below use it.
        If m_Is3Stud Then
            m_zdf = 0.5
        End If

        If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate OrElse m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then 'BodenplatteBodenplatte()
            ' Counts studs from the length in units of dm_crit: the first spacing zcf, then one
            ' zdf per further stud, plus two. Example: ls/dm_crit = 3, zcf = 0.5 and zdf = 0.75
            ' give (3 − 0.5)/0.75 + 2 = 5.33, rounded up to 6.
            m_nStud = RoundUp((m_ls / m_dm_crit - m_zcf) / m_zdf + 2)
            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation AndAlso m_ls > m_maxls + 0.01 Then
                ' A single foundation longer than m_maxls is capped at m_maxls plus
                ' m_DistanceFactor_ua·d, less 0.99·dm_crit. The "ua" perimeter is then removed
                ' from the shared PerimeterService list and marked as not required.
                m_nStud = RoundUp(((m_maxls + m_DistanceFactor_ua * m_d - m_dm_crit * 0.99) / m_dm_crit - m_zcf) / m_zdf + 2)
                m_IsUaRequired = False
                Dim ua As SOLRITO.Contracts.IPerimeter = PerimeterService.PerimeterList.Where(Function(n) n.ID = "ua").FirstOrDefault
                If ua IsNot Nothing Then
                    PerimeterService.PerimeterList.Remove(ua)
                End If
            End If
        Else
            Select Case m_HDBArt
                Case EnumDictionary.eHDBArt.HDB2er3er
                    ' Counts rails in steps of m_ld, with half a step at the start. Example: ls =
                    ' 450 and ld = 200 give 2.25 + 0.5 = 2.75, rounded up to 3.
                    m_nStud = RoundUp(m_ls / m_ld + 1 / 2)
                Case EnumDictionary.eHDBArt.HDBcomplete
                    ' A complete rail without a steel shear head that needs at most three studs is
                    ' sized like the 2er3er kind. m_HDBcompleteAs2er3er then steers the length,
                    ' the rail length and the type name below.
                    If m_WithSteelShearHead = False AndAlso RoundUp(m_ls / m_ld + 1 / 2) <= 3 Then
                        m_nStud = RoundUp(m_ls / m_ld + 1 / 2)
                        m_HDBcompleteAs2er3er = True
                    Else
                        m_nStud = RoundUp((m_ls / m_dm_crit - m_zcf) / m_zdf + 2)
                    End If
                Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                    m_nStud = RoundUp((m_ls / m_dm_crit - m_zcf) / m_zdf + 2)
            End Select
        End If

        ' At least two studs are kept whatever the formula gives, including for zero or negative
        ' lengths.
        If m_nStud < 2 Then
            m_nStud = 2
        End If

        ' The extra stud is added after the minimum is applied, so a three-stud layout always has
        ' at least three studs.
        If m_Is3Stud Then
            m_nStud += 1
        End If

        ' Once the extra stud pushes the count above three, the complete kind can no longer be
        ' handled as 2er3er.
        If m_nStud > 3 And m_HDBcompleteAs2er3er = True Then
            m_HDBcompleteAs2er3er = False
        End If

        ' Fails on too many studs or too long a length; both limits are checked before any layout
        ' is built.
        If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_dm_crit Then
            m_ErrorCode = 1020
            ' The user is asked only for the 2er3er kind, within the length limit and when running
            ' interactively. Answering No clears the error code and sets m_IsRepeated, but the
            ' method still returns False.
            If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er And m_ls <= Maxls_n_x_dm * m_dm_crit And m_ShowMessage = True And m_IsDataWritingBack = False Then
                Dim request As New ParameterRequest(Of YesNoRequest)("LengthHDB2er3erGreaterN_x_dm", YesNoRequest.Unknown, {
                                New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)})
                OnRequesting(request)
                If request.Answer = YesNoRequest.No Then
                    m_ErrorCode = 0
                    m_IsRepeated = True
                End If
            End If
            IsOk = False
            Return False
        Else

            ' Computes the length actually covered by the chosen count by inverting the count
            ' formulas above, so it is at least m_ls. Example: three 2er3er studs at ld = 200
            ' cover (0.5 + 2)·200 = 500 for ls = 450. The formulas subtract 3 instead of 2 when
            ' the extra three-stud stud was added.
            If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate OrElse m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                If m_Is3Stud = False Then
                    m_lsExisting = ((m_nStud - 2) * m_zdf + m_zcf) * m_dm_crit
                Else
                    m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dm_crit
                End If
            Else
                If m_Is3Stud = False Then
                    Select Case m_HDBArt
                        Case EnumDictionary.eHDBArt.HDB2er3er
                            m_lsExisting = (1 / 2 + m_nStud - 1) * m_ld
                        Case EnumDictionary.eHDBArt.HDBcomplete
                            If m_HDBcompleteAs2er3er = True Then
                                m_lsExisting = (1 / 2 + m_nStud - 1) * m_ld
                            Else
                                m_lsExisting = ((m_nStud - 2) * m_zdf + m_zcf) * m_dm_crit
                            End If
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                            m_lsExisting = ((m_nStud - 2) * m_zdf + m_zcf) * m_dm_crit
                    End Select
                Else
                    Select Case m_HDBArt
                        Case EnumDictionary.eHDBArt.HDB2er3er
                            m_lsExisting = (1 / 2 + m_nStud - 2) * m_ld
                        Case EnumDictionary.eHDBArt.HDBcomplete
                            If m_HDBcompleteAs2er3er = True Then
                                m_lsExisting = (1 / 2 + m_nStud - 2) * m_ld
                            Else
                                m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dm_crit
                            End If
                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                            m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dm_crit
                    End Select
                End If
            End If


            ' Keeps the arrangement from before any Get_Typ call, so each retry below starts from
            ' the same value.
            Dim _anord As Integer = m_anord
            If StudrailPosition Is Nothing Then Return False
            ' Prefabricated slabs whose bond proof disallows intermediate rails allow four
            ' diagonals; every other case allows two.
            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                If m_BondProof IsNot Nothing AndAlso m_BondProof.IntermediaRailsAllow = False Then
                    StudrailPosition.MaxDiagonalsCount = 4
                Else
                    StudrailPosition.MaxDiagonalsCount = 2
                End If
            Else
                StudrailPosition.MaxDiagonalsCount = 2
            End If
            ' Distance limits are set before Create, which takes zulElemabst and the rail length
            ' from RailLength.
            SetDistanceLimits()
            StudrailPosition.Create(m_Combination, RailLength(), zulElemabst, m_SteelShearHead)

            Get_Typ()
            ' An m_dA below 1 means Get_Typ found no diameter. The search is then repeated, first
            ' accepting the three-stud C variant, and then, only with a specified diameter and a
            ' specified or special arrangement, with a forced three-stud layout.
            If m_dA < 1 Then
                m_ThreeStudC_accept = True
                m_anord = _anord
                Get_Typ()
                If m_dA < 1 AndAlso m_IsSpecificationOfDiameter AndAlso (m_IsSpecificationOfArrangement Or m_IsSpecialArrangement) Then
                    m_Is3Stud = True
                    m_anord = _anord
                    Get_Typ()
                End If
            End If

            ' With small intervals and Elementteilung 2, the count is redone with spacing factor
            ' 0.5 and three studs added (at least 3). The length is recomputed from that count and
            ' the type is chosen again. Afterwards one stud is removed unless the layout is
            ' three-stud.
            If m_Small_Interval = True And Elementteilung = 2 Then
                m_zdf = 0.5
                m_nStud = Math.Max(RoundUp((m_ls / m_dm_crit - m_zcf) / m_zdf + 3), 3)
                If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation AndAlso m_ls > m_maxls + 0.01 Then
                    m_nStud = Math.Max(RoundUp(((m_maxls + m_DistanceFactor_ua * m_d - m_dm_crit * 0.99) / m_dm_crit - m_zcf) / m_zdf + 3), 3)
                End If
                m_lsExisting = ((m_nStud - 3) * m_zdf + m_zcf) * m_dm_crit
                m_anord = _anord
                Get_Typ()
                If m_Is3Stud = False Then m_nStud -= 1
            End If

            ' Prefabricated slabs set the type name first and then blank the type strings again;
            ' the names are set once more after the checks below. The bond proof runs when a
            ' diameter was found or when there is no HDB, and any error code it sets ends the
            ' method.
            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                Select Case m_HDBArt
                    Case EnumDictionary.eHDBArt.HDB2er3er
                        Get_Typ_Name()
                    Case EnumDictionary.eHDBArt.HDBcomplete
                        If m_WithSteelShearHead = True Then
                            Get_Typ_Name_complete_SteelShearHead()
                        ElseIf m_HDBcompleteAs2er3er = True Then
                            Get_Typ_Name()
                        Else
                            Get_Typ_Name_complete()
                        End If
                    Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                        Get_Typ_Name_complete()
                End Select
                m_typ = String.Empty
                m_typinnen = String.Empty
                m_typaussen = String.Empty

                If m_dA <> 0 Or m_WithHDB = False Then
                    BondProofCalculation()
                End If
                If m_ErrorCode <> 0 Then
                    Return False
                End If
            End If

            ' Elementteilung 1 counts two bar sections per element, as Get_Stud_select chose dA for;
            ' otherwise three (3/4·π·dA²). Example: dA = 10 gives 157.1 or 235.6 per element.
            If Elementteilung = 1 Then
                m_VRd_sy = Math.PI * (m_dA ^ 2) / 2 * m_fyd * m_Elementanzahl / m_nue
                m_vorhAsC = Math.PI * (m_dA ^ 2) / 2 * m_Elementanzahl
            Else
                m_VRd_sy = 3 / 4 * Math.PI * (m_dA ^ 2) * m_fyd * m_Elementanzahl / m_nue
                m_vorhAsC = 3 / 4 * Math.PI * (m_dA ^ 2) * m_Elementanzahl
            End If
            ' With a steel shear head, the required collapse bars may count towards VRd,sy.
            If m_WithSteelShearHead = True AndAlso m_ConsiderCollapseReinforcementForVRds Then
                m_VRd_sy += m_VRds_bu_bars_req
            End If
            ' The checks run in this order (no diameter, inner anchor spacing, outer anchor
            ' spacing), so only the first failing check sets its code.
            If m_dA < 1 Then
                m_ErrorCode = 40
                If m_ShowMessage = True AndAlso m_IsDataWritingBack = False Then
                    Me.OnRequesting(New OkSimpleRequest("MoreCombinations"))
                End If
                Return False
            ElseIf Bemess.ElemabstD > zulElemabst Then
                m_ErrorCode = 50
                If m_ShowMessage = True AndAlso m_IsDataWritingBack = False Then
                    Me.OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                End If
                Return False
            ElseIf Bemess.ElemabstDaus > zulElemabst_Aussen Then
                m_ErrorCode = 160
                If m_ShowMessage = True Then
                    If Not m_IsDataWritingBack Then
                        Dim request As New ParameterRequest(Of YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge", YesNoRequest.Unknown, {
                                New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                                New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen)})
                        OnRequesting(request)
                        If request.Answer = YesNoRequest.No Then
                            m_ErrorCode = 0
                        Else
                            Clear()
                            m_ErrorCode = 160
                            Return False
                        End If
                    Else
                        m_ErrorCode = 0
                    End If
                Else
                    Clear()
                    m_ErrorCode = 160
                    Return False
                End If
            End If
            If AV.IsSpecialHa(m_dA) Then
                m_SK = True
            End If

            Select Case m_HDBArt
                Case EnumDictionary.eHDBArt.HDB2er3er
                    Get_Typ_Name()
                Case EnumDictionary.eHDBArt.HDBcomplete
                    If m_WithSteelShearHead = True Then
                        Get_Typ_Name_complete_SteelShearHead()
                    ElseIf m_HDBcompleteAs2er3er = True Then
                        Get_Typ_Name()
                    Else
                        Get_Typ_Name_complete()
                    End If
                Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                    Get_Typ_Name_complete()
            End Select

            ' Secondary rails are counted only for accepted secondaries, Elementteilung 2 and more
            ' than three studs. Any m_Fall value not listed leaves the count unchanged.
            If m_Accept_Secoundary = True And Elementteilung = 2 And m_nStud > 3 Then
                Select Case m_Fall
                    Case 1, 2, 3, 4, 8, 9, 10
                        ' Shares half the elements across the corner count. Example: 10 elements
                        ' and m_nSecCorner = 2 give 5/2 = 2.5, rounded up to 3.
                        m_nSecoundary = RoundUp(1 / 2 * m_Elementanzahl / (m_nSecCorner))
                    Case 5
                        m_nSecoundary = 1
                    Case 6, 7
                        m_nSecoundary = 1
                End Select
            Else
                m_nSecoundary = 0
            End If

            ' Runs only on the success path, after the count, the covered length and the type are
            ' fixed.
            Get_vorhua()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Gives the rail length for StudrailPosition.Create: the covered length plus m_lu for the
    ''' 2er3er kind and for complete rails handled as such, and the covered length plus 75 for the
    ''' other listed kinds.
    ''' </summary>
    Private Function RailLength() As Double
        Select Case m_HDBArt
            Case EnumDictionary.eHDBArt.HDB2er3er
                Return m_lsExisting + m_lu
            Case EnumDictionary.eHDBArt.HDBcomplete
                If m_HDBcompleteAs2er3er = True Then Return m_lsExisting + m_lu Else Return m_lsExisting + 75
            Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                Return m_lsExisting + 75
        End Select
    End Function

    ''' <summary>
    ''' Tests whether β times the input VEd exceeds VRd,max for the slab type. The input load is
    ''' used so that earlier soil reductions of m_VEd do not enter the test.
    ''' </summary>
    Protected Overridable Function IsVEdGreaterVRdmax() As Boolean
        Dim VRdmax As Double
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                ' Replaces the concrete coefficient in vRd,ct on the critical perimeter by
                ' m_CRdc_VRdMax, then scales the result by m_VRdMaxPreFactor and the perimeter
                ' length.
                VRdmax = m_VRdMaxPreFactor * (m_vRd_ct_m_crit / m_CRdc_ucrit) * m_CRdc_VRdMax * m_ucrit
            Case EnumDictionary.eSlabTyp.SingleFoundation
                Dim eTAD_Factor = 1.0#
                ' Under the ETAD code, the base resistance of a single foundation is raised by 1.2
                ' only when the shear slenderness exceeds 2. For a bottom plate the factor always
                ' applies.
                If m_DesignCode = "ETAD" AndAlso ShearSlenderness > 2.0# Then eTAD_Factor = 1.2
                If m_IsSigma0Auto = True Then
                    ' With automatic soil pressure, the pressure is VEd/(lx·ly), so Acrit relieves
                    ' the share Acrit/(lx·ly) of the load. Dividing by 1 minus that share turns
                    ' the limit into one for the full load. Example: a share of 0.2 raises the
                    ' limit by 1/0.8 = 1.25.
                    VRdmax = m_VRdMaxPreFactor * (Math.Max((eTAD_Factor * vRdc1_m2), vmin_m2)) * m_ucrit * m_d / (1 - (m_Acrit / (m_lx * m_ly)))
                Else
                    ' With a given soil pressure, the relief Acrit·σ0, scaled by β like the load,
                    ' is added to the resistance.
                    VRdmax = m_VRdMaxPreFactor * (Math.Max((eTAD_Factor * vRdc1_m2), vmin_m2)) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
            Case EnumDictionary.eSlabTyp.BottomPlate
                Dim eTAD_Factor = 1.0#
                If m_DesignCode = "ETAD" Then eTAD_Factor = 1.2
                If m_IsSoilPressureIterative = False Then
                    ' Only the non-iterative soil pressure reduces the relief by
                    ' m_SIGMA_0_RedFactor, which matches the deduction made in Get_VRdct.
                    VRdmax = m_VRdMaxPreFactor * (Math.Max((eTAD_Factor * vRdc1_m2), vmin_m2)) * m_ucrit * m_d _
                       + m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
                Else
                    VRdmax = m_VRdMaxPreFactor * (Math.Max((eTAD_Factor * vRdc1_m2), vmin_m2)) * m_ucrit * m_d + m_Acrit * m_SIGMA_0 * m_BETAfak
                End If
        End Select
        Return (m_BETAfak * m_VEdInput > VRdmax)
    End Function

    ''' <summary>
    ''' Finds the least reinforcement ratio at which VRd,max holds, rounded up to two decimals, and
    ''' stores it in m_erf_roh. The value stays −1 when even max_roh fails. At the end, m_roh_crit
    ''' and every field set by a trial return to the original ratio.
    ''' </summary>
    Private Sub Calculation_RohVRdmax()
        Dim _roh_crit = m_roh_crit
        Dim min_vRd_ct = m_min_vRd_ct_Factor / m_GAMMA_C * (m_kappa ^ (3 / 2)) * Math.Sqrt(m_fck) * m_dm_crit
        m_erf_roh = -1.0#
        m_roh_crit = Math.Round(max_roh, 2)
        ' One trial: the resistances on the critical perimeter and in the anchor zone at the
        ' ratio roh, VEd again from the input, then the VRd,max test. True when VRd,max holds.
        Dim fm = Function(roh As Double) As Boolean
                     m_min_vRd_ct_m_crit = min_vRd_ct
                     ' Get_VRdct subtracts the soil relief from m_VEd in place, so each trial
                     ' starts again from the input load.
                     m_VEd = m_VEdInput
                     m_vRd_ct_m_crit = Math.Max(m_CRdc_ucrit * m_kappa * (roh * m_fck) ^ (1 / 3) * m_dm_crit, m_min_vRd_ct_m_crit)
                     m_vRd_ct_m_a = Math.Max(m_CRdc_a * m_kappa_a * (roh * m_fck) ^ (1 / 3) * m_d, m_min_vRd_ct_m_a)
                     m_vRd_ct_m = m_vRd_ct_m_crit
                     Get_VRdct()
                     Return Not IsVEdGreaterVRdmax()
                 End Function

        ' Bisects between 0 and max_roh, on the basis that a larger ratio passes whenever a
        ' smaller one does. A passing trial lowers the upper bound and a failing one raises the
        ' lower bound, until the bounds lie 0.0001 apart. Example: a max_roh of 0.02 tries 0.01,
        ' then 0.005 if that passed, then 0.0075 if 0.005 failed.
        If fm(m_roh_crit) Then
            Dim lowerLimit As Double = 0.0#
            Dim upperLimit As Double = m_roh_crit
            m_roh_crit = (upperLimit - lowerLimit) / 2 + lowerLimit
            Do While (Math.Abs(upperLimit - lowerLimit) > 0.0001)
                If fm(m_roh_crit) Then
                    upperLimit = m_roh_crit
                    m_roh_crit -= (m_roh_crit - lowerLimit) / 2
                Else
                    lowerLimit = m_roh_crit
                    m_roh_crit = (upperLimit - m_roh_crit) / 2 + m_roh_crit
                End If
            Loop
            ' Rounding up to two decimals keeps the stored ratio at or above the bisection result.
            m_erf_roh = RoundUp(m_roh_crit, 2)
        End If
        ' Running the trial again with the original ratio leaves the resistances and m_VEd as they
        ' were before the search.
        m_roh_crit = _roh_crit
        fm.Invoke(m_roh_crit)
    End Sub

    ''' <summary>
    ''' Computes the critical perimeter, the concrete resistance m_VRd_ct and the design load on
    ''' that perimeter for the current m_Fall and slab type. It lowers m_VEd by the soil relief in
    ''' place, so callers must reset or restore m_VEd before calling again.
    ''' </summary>
    Protected Overrides Sub Get_VRdct()
        Select Case m_Fall
            Case 2
                m_CalAsInternColumn = False
            Case 10
                m_CalAsInternColumn = False
            Case Else
                m_CalAsInternColumn = False
        End Select
        ' m_Abs1052_9 is set for Fall 2, 3, 4, 6 and 7 when m_E or m_c, as each case tests them,
        ' is below dm_crit.
        m_Abs1052_9 = False
        ' Resets the area so that the column case, which computes no Acrit, keeps no area from an
        ' earlier call.
        m_ls_Acrit = 0
        m_Acrit = 0
        Select Case m_Fall
            Case 2
                If m_E < m_dm_crit Then m_Abs1052_9 = True
            Case 3
                If m_c < m_dm_crit Then m_Abs1052_9 = True
            Case 4
                If m_c < m_dm_crit Or m_E < m_dm_crit Then m_Abs1052_9 = True
            Case 6
                If m_E < m_dm_crit Then m_Abs1052_9 = True
            Case 7
                If m_c < m_dm_crit Or m_E < m_dm_crit Then m_Abs1052_9 = True
            Case Else
        End Select

        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.BottomPlate
                ' For non-iterative soil pressure, the perimeter and Acrit are taken at dm_crit
                ' and the load is lowered by the reduced relief. The VRd,sy load starts from the
                ' input load, so it does not depend on earlier reductions.
                If m_IsSoilPressureIterative = False Then
                    If WithSteelShearHead = True Then
                        m_ls_Acrit = m_dm_crit
                        m_ucrit = Get_u(m_ls_Acrit)
                    Else
                        m_ucrit = Get_u(m_dm_crit)
                        m_ls_Acrit = m_dm_crit
                    End If
                    m_ucrit_ls_Acrit = m_ucrit

                    m_Acrit = GetAcrit(m_ls_Acrit)
                    m_VEd -= m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0
                    m_VRd_ct = m_vRd_ct_m_crit * m_ucrit * 2
                    m_VEd_BetaFak_VRdsy = (m_VEdInput - m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0) * m_BETAfak
                Else
                    Get_VRdc_acrit()
                    ' The concrete resistance on the perimeter is never taken below the minimum
                    ' vRd,ct times the perimeter length.
                    If m_VRdc_1_1 < m_min_vRd_ct_m_crit * m_ucrit Then
                        m_VRdc_1_1 = m_min_vRd_ct_m_crit * m_ucrit
                    End If
                    m_VRd_ct = m_VRdc_1_1
                    m_VEd -= m_Acrit * m_SIGMA_0
                End If
            Case EnumDictionary.eSlabTyp.SingleFoundation
                Get_VRdc_acrit()
                If m_VRdc_1_1 < m_min_vRd_ct_m_crit * m_ucrit Then
                    m_VRdc_1_1 = m_min_vRd_ct_m_crit * m_ucrit
                    ' When the minimum governs and the soil pressure is automatic, σ0 is set so
                    ' that VRdc/(1 − r) equals VRdc plus σ0·Acrit·β, with r = Acrit/(lx·ly).
                    ' Example: r = 0.2 and VRdc = 800 give an added 200, so σ0 = 200/(Acrit·β).
                    If m_IsSigma0Auto Then
                        m_SIGMA_0 = (m_VRdc_1_1 / (1 - m_Acrit / (m_lx * m_ly)) - m_VRdc_1_1) / m_Acrit / m_BETAfak
                    End If
                End If
                m_VRd_ct = m_VRdc_1_1
                m_VEd = m_VEd - m_Acrit * m_SIGMA_0
            Case Else
                ' interne Stütze
                If WithSteelShearHead = True Then
                    ' For a column without soil, the perimeter lies at m_ucrit_fac·dm_crit and no
                    ' Acrit is deducted.
                    m_ucrit = Get_u(m_ucrit_fac * m_dm_crit)
                Else
                    m_ucrit = Get_u(m_ucrit_fac * m_dm_crit)
                End If
                m_VRd_ct = m_vRd_ct_m_crit * m_ucrit
                m_VEd_BetaFak_VRdsy = m_VEd * m_BETAfak
        End Select
        m_VEd_BetaFak = m_VEd * m_BETAfak
        ' Gives the design shear per unit length of the critical perimeter.
        m_vEdcrit_m = m_VEd_BetaFak / m_ucrit
        m_InnerPerimeterType = m_TempPerimeterType
    End Sub


    ''' <summary>
    ''' Stores in m_dui the length, in mm, that openings remove from the perimeter at distance lp.
    ''' The value is 0 when there are no openings.
    ''' </summary>
    Protected Overrides Sub Get_du_holes(lp As Double, Optional affin As Boolean = True)
        m_dui = 0
        If Not Öffnungen.Count = 0 Then
            ' The −1 marks that no value has been found yet. It stays when PerimeterCalculation is
            ' Nothing, and a negative deltaU also sends the code on to the fallback.
            m_dui = -1
            If Not (PerimeterCalculation Is Nothing) Then
                PerimeterCalculation.SetUiPerimeter(m_PerimeterID, lp, affin)
                Dim per As SOLRITO.Contracts.IPerimeter = PerimeterService.Item(m_PerimeterID)
                m_dui = per.deltaU(Linear.mm)
            End If
            If m_dui < 0 Then
                m_dui = 0
                ' The fallback uses OpeningFunctions: lp goes in divided by 10 and each opening's
                ' dui comes back multiplied by 10, which keeps the total in the same mm units as
                ' the first path. Openings are indexed from 1.
                CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_delta_ui(lp / 10.0#, affin)
                For t As Integer = 1 To Öffnungen.Count Step 1
                    m_dui = m_dui + Öffnungen.Item(t).dui * 10
                Next t
            End If
        End If
    End Sub

    ''' <summary>
    ''' Measures the opening loss at the column face: the perimeter is set at a near-zero distance,
    ''' and m_du0 is its gross minus its net length in mm.
    ''' </summary>
    Protected Overrides Sub Get_du0_holes()
        m_du0 = 0
        If Not Öffnungen.Count = 0 Then
            Dim per As String = m_PerimeterID
            Dim lp As Double = 0.0001
            Select Case m_Fall
                Case 1
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                Case 2
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                Case 3
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                Case 4
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                Case 5
                    PerimeterCalculation.SetUiPerimeter(per, lp, 5)
                Case 6
                    PerimeterCalculation.SetUiPerimeter(per, lp, 5)
                Case 7
                    PerimeterCalculation.SetUiPerimeter(per, lp, 5)
                ' The perimeter is built with B equal to A, and B is restored afterwards, matching
                ' the 4·A used for case 8 in Get_u0_Value.
                Case 8
                    '  A <-> B
                    Dim buff As Double = m_B
                    m_B = m_A
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                    m_B = buff
                Case 9
                    PerimeterCalculation.SetUiPerimeter(per, lp, 1)
                Case 10
                    PerimeterCalculation.SetUiPerimeter(per, lp, 10)
            End Select
            m_du0 = PerimeterService.Item(per).Gross.length(Linear.mm) - PerimeterService.Item(per).Net.length(Linear.mm)
        End If
    End Sub

    ''' <summary>
    ''' Computes the column perimeter u0 for the m_Fall shape, less opening losses; it stays 0 for
    ''' other m_Fall values.
    ''' </summary>
    Protected Overrides Sub Get_u0_Value()
        m_u0 = 0
        Dim PerimeterModel = m_PerimeterModel

        ' With openings, the geometry model is rebuilt for u0 before the losses are measured. The
        ' default builder and the saved m_PerimeterModel are put back at the end, so later
        ' perimeters use the usual model.
        If Not Öffnungen.Count = 0 Then
            CreateGeometryModelAction = AddressOf CreateGeometryModel_u0
            CreateGeometryModelAction?.Invoke()
        End If

        Select Case m_Fall
            Case 1
                Get_du0_holes()
                ' u0 runs along the sides a1 and b1 that IsBladeColumn limits. Example: A = 400 and
                ' B = 300 give 2·(400 + 300) = 1400 before opening losses.
                m_u0 = 2 * (m_a1 + m_b1) - m_du0
            Case 2
                Get_du0_holes()
                m_u0 = 2 * (m_a1 + m_b1) - m_du0
            Case 3
                Get_du0_holes()
                m_u0 = 2 * (m_a1 + m_b1) - m_du0
            Case 4
                Get_du0_holes()
                m_u0 = 2 * (m_a1 + m_b1) - m_du0
            Case 5
                Get_du0_holes()
                ' A circular column of diameter A has perimeter π·A. Example: A = 400 gives
                ' 1256.6.
                m_u0 = Math.PI * m_A - m_du0
            Case 6
                Get_du0_holes()
                m_u0 = Math.PI * m_A - m_du0
            Case 7
                Get_du0_holes()
                m_u0 = Math.PI * m_A - m_du0
            Case 8
                ' A square column of side A.
                m_u0 = 4 * m_A
                Get_du0_holes()
                m_u0 -= m_du0
            Case 9
                m_u0 = 2 * (m_a1 + m_b1)
                Get_du0_holes()
                m_u0 -= m_du0
            Case 10
                Get_du0_holes()
                ' Takes two half circles across the short side plus the straight parts of the long
                ' side. Example: a1 = 600 and b1 = 200 give 200·π + 2·400 = 1428.3.
                If m_A >= m_B Then
                    m_u0 = m_b1 * Math.PI + 2 * (m_a1 - m_b1) - m_du0
                Else
                    m_u0 = m_a1 * Math.PI + 2 * (m_b1 - m_a1) - m_du0
                End If
        End Select

        If Not Öffnungen.Count = 0 Then
            CreateGeometryModelAction = AddressOf CreateGeometryModel
            m_PerimeterModel = PerimeterModel
        End If
    End Sub

    ''' <summary>
    ''' Bemessung (Ermittlung von ls für min. Schubspannung)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function Calculation_erfls() As Boolean

        ' Finds the least ls at which the anchor-zone resistance m_VRd_ct_a_HDB reaches β_red·VEd.
        ' Returns False when the dynamic check fails, or when even Maxls_n_x_dm·d is not enough,
        ' which sets code 1020.
        Dim b_ls_erf As Boolean = True
        If Get_erfls_Dyn() = False Then Return False

        m_ls = 0
        Get_ua_TMP()

        Get_VRd_ct_a()
        ' Überprüfen, ob VRdc <VEdBeta: ls einsetzen
        If m_VEd * m_BETA_red <= m_VRd_ct_a_HDB Then
            SetGet_erflsValues()
            Reporting.WriteLine($"kappa_a = {m_Ka}")
            Reporting.WriteLine($"Beta_red = {m_BETA_red}")
            Reporting.WriteLine($"{NameOf(m_d)} = {m_d}")
            Return True
        End If

        ' Sets the upper bound of the search; failing here ends the method before any bisection.
        m_ls = Maxls_n_x_dm * m_d
        Get_ua_TMP()
        Get_VRd_ct_a()
        If m_VEd * m_BETA_red > m_VRd_ct_a_HDB Then
            b_ls_erf = False
            m_ErrorCode = 1020
            If m_ShowMessage = True AndAlso m_IsDataWritingBack = False Then
                Me.OnRequesting(
                    New ParameterRequest(Of OkRequest)("lsGreaterMaxls", OkRequest.Ok, {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)}))
            End If
            Reporting.WriteLine($"kappa_a = {m_Ka}")
            Reporting.WriteLine($"Beta_red = {m_BETA_red}")
            Reporting.WriteLine($"{NameOf(m_d)} = {m_d}")
            Return b_ls_erf
        End If

        Dim lowerLimit As Double = 0.0#
        Dim upperLimit As Double = Maxls_n_x_dm * m_d

        m_ls = (upperLimit - lowerLimit) / 2 + lowerLimit
        ' Bisects to 0.001: a resistance above the load lowers the upper bound, and otherwise the
        ' lower bound rises. Get_ua_TMP is used during the search and Get_ua only for the final
        ' ls. Example: an upper bound of 1000 starts at 500, then tries 250 or 750.
        Do While (Math.Abs(upperLimit - lowerLimit) > 0.001)
            Get_ua_TMP()
            Get_VRd_ct_a()
            If m_VEd * m_BETA_red < m_VRd_ct_a_HDB Then
                upperLimit = m_ls
                m_ls -= (m_ls - lowerLimit) / 2
            Else
                lowerLimit = m_ls
                m_ls = (upperLimit - m_ls) / 2 + m_ls
            End If
        Loop

        Get_ua()
        SetGet_erflsValues()
        ' Keeps the resistance at the found ls as the required value.
        m_VRdc_a_req = m_VRd_ct_a_HDB
        Reporting.WriteLine($"kappa_a = {m_Ka}")
        Reporting.WriteLine($"Beta_red = {m_BETA_red}")
        Reporting.WriteLine($"{NameOf(m_d)} = {m_d}")

        Return b_ls_erf
    End Function

    ''' <summary>
    ''' Runs Calculation_erfls and then restores m_VEd, because the run changes it. Single
    ''' foundations with automatic soil pressure first iterate σ0 to a fixed point.
    ''' </summary>
    Protected Overrides Function Get_erfls() As Boolean
        Dim _vedBuffer = m_VEd
        Dim retVal As Boolean
        Select Case m_SlabTyp
            Case EnumDictionary.eSlabTyp.SingleFoundation
                If m_IsSigma0Auto Then
                    Dim storedSigma = m_SIGMA_0
                    ' Starts σ0 at the input load spread evenly over the footing area.
                    m_SIGMA_0 = m_VEdInput / (m_lx * m_ly)
                    Dim backupVeddynMax = m_VEddynMax
                    Dim backupVeddynMin = m_VEddynMin
                    ' Dynamic loads are zeroed during the iteration and restored for the final
                    ' run.
                    m_VEddynMax = 0.0#
                    m_VEddynMin = 0.0#
                    Dim oldSigma As Double
                    Do
                        oldSigma = m_SIGMA_0
                        retVal = Calculation_erfls()
                        ' Computes the new σ0 from the anchor resistance at the found ls plus the
                        ' relief over the outer Acrit, divided by the footing area. This repeats
                        ' until σ0 changes by less than 1e-6 or the calculation fails.
                        m_SIGMA_0 = (m_VRd_ct_a_HDB + GetAcrit_out(m_ls) * m_SIGMA_0 * m_BETA_red) / (m_lx * m_ly) / m_BETA_red
                    Loop While Not (Math.Abs(m_SIGMA_0 - oldSigma) < 0.000001 Or retVal = False)
                    m_VEddynMax = backupVeddynMax
                    m_VEddynMin = backupVeddynMin
                    ' The final run uses the restored dynamic loads and the iterated σ0; the
                    ' stored σ0 is put back only after this run.
                    retVal = Calculation_erfls()
                    m_SIGMA_0 = storedSigma
                Else
                    retVal = Calculation_erfls()
                End If
            Case Else
                retVal = Calculation_erfls()
        End Select
        m_VEd = _vedBuffer
        Return retVal
    End Function

#End Region

End Class
