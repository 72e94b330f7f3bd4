' Presents the results of a punching-shear calculation for slabs, single foundations and bottom
' plates through several result interfaces. Most properties just return m_ fields that other
' members of the class set, so what they report depends on that state being in place before they
' are read. Some getters derive their value on each read, and those choose a formula by m_SlabTyp,
' m_IsSigma0Auto or the presence of a steel shear head. InnerPerimeter and OuterPerimeter both
' return Me, so the inner, outer and overall result views are one object with shared state.
Option Explicit On
Option Strict On
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
<Serializable()>
Partial Public Class ETACalculation
    Inherits SOLRITO.Calculation.Kernel.Ec2FraCalculation
    Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis)
    Implements IInnerPerimeterResultETA(Of PerimeterType)
    Implements IOuterPerimeterResultETA(Of PerimeterType)
    Implements IAnchorDistanceZoneC


    ''' <summary>
    ''' Shared, so assigning it changes the setting for every instance in the process, not just one
    ''' calculation.
    ''' </summary>
    Public Shared AllowBetaRedCase1Case5Case10 As Boolean = True ' EFR-362
    ''' <summary>
    ''' Shared like the flag above, so it is process-wide and not tied to a single result object.
    ''' </summary>
    Public Shared AllowBetaRedCase8Case9 As Boolean = True ' EFR-362


#Region "IETAResult"


    Public ReadOnly Property VEd_BetaFak_VRdsy As Double Implements IETAResult(Of PerimeterType, QdynBasis).VEd_BetaFak_VRdsy
        Get
            Return m_VEd_BetaFak_VRdsy
        End Get
    End Property

    ''' <summary>
    ''' true= VRd,sy angesetzt wurde
    ''' </summary>
    Public ReadOnly Property IsUaRequired As Boolean Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis).IsUaRequired
        Get
            Return m_IsUaRequired
        End Get
    End Property


    ''' <summary>
    ''' Returns this same object rather than a separate result, so a caller holding the inner view
    ''' sees later changes to this instance's fields.
    ''' </summary>
    Public ReadOnly Property InnerPerimeter As Contracts.Calculation.Perimeter.IInnerPerimeterResultETA(Of PerimeterType) Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis).InnerPerimeter
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Also returns Me, so the outer view and the inner view are the same instance.
    ''' </summary>
    Public ReadOnly Property OuterPerimeter As Contracts.Calculation.Perimeter.IOuterPerimeterResultETA(Of PerimeterType) Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis).OuterPerimeter
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis).PerimeterType
        Get
            Return m_PerimeterType
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing here, so callers must check for Nothing before using the load-increase
    ''' results.
    ''' </summary>
    Public ReadOnly Property LoadIncreaseResults() As IETALoadIncreaseResults Implements Contracts.Calculation.IETAResult(Of PerimeterType, Contracts.EnumDictionary.QdynBasis).LoadIncreaseResults
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Adds the soil relief term Acrit·σ0·β to VRd,sy. Any slab type not listed in the Select
    ''' leaves the getter without a Return, so it yields the Double default 0.
    ''' </summary>
    Public ReadOnly Property VRdSyAddDeltaVEd As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdSyAddDeltaVEd
        Get

            'VERIFICATION OF ULTIMATE LIMIT STATES => Column foundations, 6.4.4(3)

            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                    Return m_VRd_sy + Me.m_Acrit * m_SIGMA_0 * m_BETAfak
                Case EnumDictionary.eSlabTyp.SingleFoundation

                    'Anpassungen für Einzelfundament:
                    If m_IsSigma0Auto Then
                        ' With σ0 derived automatically, the capacity is scaled up by the unloaded
                        ' share of the footprint instead of adding a term. Example: Acrit 1, lx·ly
                        ' 4 gives VRd,sy / 0.75, which is 1.333·VRd,sy. Acrit equal to lx·ly
                        ' divides by zero and gives Infinity.
                        Return m_VRd_sy / (1 - m_Acrit / (m_lx * m_ly))
                    Else
                        Return m_VRd_sy + Me.m_Acrit * m_SIGMA_0 * m_BETAfak
                    End If
                Case EnumDictionary.eSlabTyp.BottomPlate
                    ' For a bottom plate, the relief term is additionally multiplied by
                    ' m_SIGMA_0_RedFactor.
                    Return m_VRd_sy + Me.m_SIGMA_0_RedFactor * m_Acrit * m_SIGMA_0 * m_BETAfak
            End Select

        End Get
    End Property

    Public ReadOnly Property VEdDivAF() As Double Implements IETAResult(Of PerimeterType, QdynBasis).VEdDivAF
        Get
            ' Divides by the footprint lx·ly, so a zero dimension gives Infinity or NaN rather
            ' than an exception.
            Return Me.m_VEdInput / (m_lx * m_ly)
        End Get
    End Property

    Public ReadOnly Property d_crit() As Double Implements IETAResult(Of PerimeterType, QdynBasis).d_crit
        Get
            Return m_dm_crit
        End Get
    End Property

    Public ReadOnly Property u0_VRdmax() As Double Implements IETAResult(Of PerimeterType, QdynBasis).u0_VRdmax
        Get
            Return m_u0_VRd_max
        End Get
    End Property

    ''' <summary>
    ''' VRd,max in [MN]
    ''' </summary>
    Public ReadOnly Property VRdmax_u0() As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdmax_u0
        Get
            Return m_VRd_max_u0
        End Get
    End Property

    ''' <summary>
    ''' Builds display markup whose three branches match the single-foundation-auto,
    ''' foundation-or-plate and slab cases of VRdSyAddDeltaVEd. {0:0.0} prints 0.4 using the current
    ''' culture's decimal separator, and ChrW(183) is the middle-dot multiplication sign.
    ''' </summary>
    Public ReadOnly Property VRdmax_u0_Formula As String Implements IETAResult(Of PerimeterType, Contracts.EnumDictionary.QdynBasis).VRdmax_u0_Formula
        Get

            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation And m_IsSigma0Auto Then
                'Änderung für Einzelfundament
                Return String.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d / (1 - A</BOT/St,u0/> / (l</BOT/x/> {1} l</BOT/y/>))", 0.4, ChrW(183))

            ElseIf m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                Return String.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d + A</BOT/St,u0/> {1} </SYM/s/></BOT/0/>", 0.4, ChrW(183))
            Else
                Return String.Format("V</BOT/Rd,max,u0/> = {0:0.0} {1} </SYM/n/> {1} f</BOT/cd/> {1} u</BOT/0/> {1} d", 0.4, ChrW(183))
            End If

        End Get
    End Property

    ''' <summary>
    ''' Schlankheit
    ''' </summary>
    Public ReadOnly Property ShearSlenderness() As Double Implements IETAResult(Of PerimeterType, QdynBasis).ShearSlenderness
        Get

            ' With a steel shear head, the slenderness comes from the shear-head variant;
            ' otherwise it is a_x / d.
            If m_WithSteelShearHead Then
                Return Me.ShearSlendernessSteelShearHead
            Else
                Return m_ax / m_d
            End If

        End Get
    End Property

    ''' <summary>
    ''' Bewehrung nach Nachweisverfahren DIN 4149
    ''' </summary>
    Public ReadOnly Property minRohDIN4149() As Double Implements IETAResult(Of PerimeterType, QdynBasis).minRohDIN4149
        Get
            Return m_minRohDIN4149
        End Get
    End Property

    Public ReadOnly Property vorhRohDIN4149() As Double Implements IETAResult(Of PerimeterType, QdynBasis).vorhRohDIN4149
        Get


            Dim Abstand As Double ' [mm]
            Dim d_ui As Double
            Dim d_ua As Double

            ' Picks the element spacing: with one element row it is m_ld for that HDBArt and
            ' 0.75·d for the others; with several rows it is 0.5·d.
            If Elementteilung = 1 Then
                If m_HDBArt = EnumDictionary.eHDBArt.HALFENSTEIN Then
                    Abstand = m_ld / 1 ' Eigentlich r_el
                Else
                    Abstand = 0.75 * m_d / 1 ' Eigentlich r_el
                End If
            Else
                Abstand = 0.5 * m_d / 1 ' Eigentlich r_el
            End If

            ' m_dui and m_dua are captured here and written back after the computation, so the
            ' getter leaves them as they were on entry.
            d_ui = m_dui
            d_ua = m_dua
            ' Total bar area over spacing times u35h, scaled by 1000. Example: 10 elements of dA
            ' 10 give 785.4; with Abstand 150 and u35h 2000 that is 785.4 / 300000 · 1000 ≈ 2.62.
            vorhRohDIN4149 = (Elementanzahl * Math.PI / 4 * m_dA ^ 2 / (Abstand * m_u35h)) * 1000
            m_dui = d_ui
            m_dua = d_ua

        End Get
    End Property


#End Region

#Region "Inner Perimeter"
    ''' <summary>
    ''' Private, so it is reachable only through IInnerPerimeterResultETA, where it supplies that
    ''' interface's PerimeterType separately from the public one.
    ''' </summary>
    Private ReadOnly Property InnerPerimeterType As PerimeterType Implements IInnerPerimeterResultETA(Of PerimeterType).PerimeterType
        Get
            Return m_InnerPerimeterType
        End Get
    End Property

    ''' <summary>
    ''' Private interface implementation, readable only through the inner-perimeter interface.
    ''' </summary>
    Private ReadOnly Property InnerPerimeterType_Acrit As PerimeterType Implements IInnerPerimeterResultETA(Of PerimeterType).PerimeterType_Acrit
        Get
            Return m_InnerPerimeterType_Acrit
        End Get
    End Property

    Public ReadOnly Property ls_ACrit As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ls_ACrit
        Get
            Return m_ls_Acrit

        End Get
    End Property

    Public ReadOnly Property u0() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).u0
        Get
            Return m_u0
        End Get
    End Property


    ''' <summary>
    ''' zuständiger Umfang rund um das Stützenende
    ''' 4.4.2.2(3) [TGL 3]
    ''' </summary>
    Public ReadOnly Property u1() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).u1
        Get
            Return m_ucrit
        End Get
    End Property

    ''' <summary>
    ''' 4.3.2.3; Bemessung auf Durchstanzen  ;
    ''' 4.3.2.4 punktförmig gestützte Platten
    ''' </summary>
    Public ReadOnly Property ucrit_ls_ACrit() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ucrit_ls_ACrit
        Get
            Return m_ucrit_ls_Acrit
        End Get
    End Property

    Public ReadOnly Property vmin_m2() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vmin_m2
        Get
            ' The bottom-plate value is doubled only when soil pressure is not iterated. Example:
            ' min vRd,ct 0.5 over d 0.25 gives 2, or 4 for a non-iterative bottom plate.
            If Me.m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
                If m_IsSoilPressureIterative Then
                    Return (m_min_vRd_ct_m_crit / m_dm_crit)
                Else
                    Return (m_min_vRd_ct_m_crit / m_dm_crit) * 2
                End If
            End If
            Return m_min_vRd_ct_m_crit / m_dm_crit
        End Get
    End Property

    Public ReadOnly Property vmin_Factor() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vmin_Factor
        Get
            Return m_min_vRd_ct_Factor
        End Get
    End Property

    Public ReadOnly Property vRdc1_m2() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vRdc1_m2
        Get
            ' Computed on each read from CRdc, κ, ρ and fck. (1 / 3) is floating division in VB,
            ' so this is a true cube root.
            Dim dblResult As Double
            'gemäß 4.3.2.4(1) ist kein Gamma_C und kein 1/Gamma_C vorhanden! vRdc = CRdc*k*(100*ro_le*fck)^(1/3)
            dblResult = m_CRdc_ucrit * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3)

            ' For foundations the stress is scaled by 2d / ls_Acrit. Example: ls_Acrit equal to d
            ' doubles it, and ls_Acrit equal to 2d leaves it unchanged.
            If Me.m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or Me.m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                dblResult *= 2 * m_dm_crit / m_ls_Acrit
            End If
            Return dblResult

        End Get
    End Property

    Public ReadOnly Property VRdc() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vRdc
        Get
            Return m_VRd_ct
        End Get
    End Property

    ''' <summary>
    ''' zu vergleichen mit VEd + 
    ''' 6.4.4 3) Bausteintafel 4
    ''' </summary>
    Public ReadOnly Property VRdcAddDeltaVEd() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).VRdcAddDeltaVEd
        Get

            ' Same soil-relief pattern as VRdSyAddDeltaVEd, but the single foundation starts from
            ' m_VRdc_1_1 instead of m_VRd_ct and never uses the auto-σ0 division. Other slab types
            ' yield 0.
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                    Return m_VRd_ct + Me.m_Acrit * m_SIGMA_0 * m_BETAfak
                Case EnumDictionary.eSlabTyp.SingleFoundation
                    Return m_VRdc_1_1 + Me.m_Acrit * m_SIGMA_0 * m_BETAfak
                Case EnumDictionary.eSlabTyp.BottomPlate
                    Return m_VRd_ct + Me.m_SIGMA_0_RedFactor * Me.m_Acrit * m_SIGMA_0 * m_BETAfak
            End Select

        End Get
    End Property

#End Region

#Region "Outer Perimeter"
    Public ReadOnly Property VRdmax() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).VRdmax
        Get
            Return m_VRd_max_HDB
        End Get
    End Property

    ''' <summary>
    ''' Reports the same field that vRdc1_m2 uses as its CRdc factor.
    ''' </summary>
    Public ReadOnly Property CRdc() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).CRdc
        Get
            Return m_CRdc_ucrit
        End Get
    End Property
    Public ReadOnly Property CRdc_VRdMax() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).CRdc_VRdMax
        Get
            Return m_CRdc_VRdMax
        End Get
    End Property
    ''' <summary>
    ''' Private, so the outer perimeter type exists only behind IOuterPerimeterResultETA.
    ''' </summary>
    Private ReadOnly Property OuterPerimeterType_Acrit As PerimeterType Implements IOuterPerimeterResultETA(Of PerimeterType).PerimeterType_Acrit
        Get
            Return m_OuterPerimeterType_Acrit
        End Get
    End Property

#End Region


    Public ReadOnly Property ACrit() As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ACrit
        Get
            Return m_Acrit
        End Get
    End Property


    Public ReadOnly Property l_bar_x() As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x
        Get
            Return m_l_bar_x
        End Get
    End Property

    Public ReadOnly Property l_bar_x_Formula() As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Formula
        Get
            Return m_l_bar_x_Formula
        End Get
    End Property


    Public ReadOnly Property l_bar_y() As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y
        Get
            Return m_l_bar_y

        End Get
    End Property


    Public ReadOnly Property l_bar_y_Formula() As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Formula
        Get
            Return m_l_bar_y_Formula
        End Get
    End Property


    Private ReadOnly Property l_bar_x_Slablength() As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Slablength
        Get
            Return m_l_bar_x_Slablength

        End Get
    End Property


    Private ReadOnly Property l_bar_y_Slablength() As Double Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Slablength
        Get
            Return m_l_bar_y_Slablength

        End Get
    End Property


    Public ReadOnly Property l_bar_x_Slablength_Formula() As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_x_Slablength_Formula
        Get
            Return m_l_bar_x_Slablength_Formula

        End Get
    End Property


    Public ReadOnly Property l_bar_y_Slablength_Formula() As String Implements IETAResult(Of PerimeterType, QdynBasis).l_bar_y_Slablength_Formula
        Get
            Return m_l_bar_y_Slablength_Formula

        End Get
    End Property


    Public ReadOnly Property CRdc_a() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).CRdc_a
        Get
            Return m_CRdc_a
        End Get
    End Property

    Public ReadOnly Property vmin_a_m2() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).vmin_a_m2
        Get
            ' Divides by m_d, whereas the inner vmin_m2 divides by m_dm_crit.
            Return m_min_vRd_ct_m_a / m_d
        End Get
    End Property

    Public ReadOnly Property vRdc_a_m2() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).vRdc_a_m2
        Get
            ' Uses the outer κ and CRdc but the same ρ and fck as the inner stress, and applies no
            ' foundation 2d/a factor.
            Return m_CRdc_a * m_kappa_a * (m_roh_crit * m_fck) ^ (1 / 3)
        End Get
    End Property

    Public ReadOnly Property VRdc_a() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).VRdc_a
        Get
            Return m_VRd_ct_a_HDB
        End Get
    End Property

    Public ReadOnly Property Acrit_lsw() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).Acrit_lsw
        Get
            Return m_Acrit_lsw
        End Get
    End Property


    Public ReadOnly Property VRdc_aAddDeltaVEd() As Double Implements IOuterPerimeterResultETA(Of PerimeterType).VRdc_aAddDeltaVEd
        Get

            ' Plain slabs get no soil term at all on the outer perimeter. The foundation terms use
            ' Acrit_lsw and, unlike the inner checks, no BETAfak.
            Select Case m_SlabTyp
                Case EnumDictionary.eSlabTyp.CastInSituSlab, EnumDictionary.eSlabTyp.PrefabricatedSlab
                    Return m_VRd_ct_a_HDB
                Case EnumDictionary.eSlabTyp.SingleFoundation
                    'Anpassungen für Einzelfundament:
                    If m_IsSigma0Auto Then
                        ' Example: VRd,ct,a 500, Acrit_lsw 2, lx·ly 9 gives 500 / (1 − 2/9) ≈
                        ' 642.9.
                        Return m_VRd_ct_a_HDB / (1 - m_Acrit_lsw / (m_lx * m_ly))
                    Else
                        Return m_VRd_ct_a_HDB + Me.m_Acrit_lsw * m_SIGMA_0
                    End If
                Case EnumDictionary.eSlabTyp.BottomPlate
                    ' UseBottomPlateWithBETA_red decides whether the bottom-plate soil term is
                    ' reduced by m_BETA_red.
                    If UseBottomPlateWithBETA_red Then
                        Return m_VRd_ct_a_HDB + Me.m_Acrit_lsw * m_SIGMA_0 * m_BETA_red
                    Else
                        Return m_VRd_ct_a_HDB + Me.m_Acrit_lsw * m_SIGMA_0
                    End If
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Anchor distance for zone C: d when the HDB layout is completely 2er/3er, otherwise m_zcf·d.
    ''' </summary>
    Private ReadOnly Property AnchorDistanceZoneC As Double Implements IAnchorDistanceZoneC.AnchorDistanceZoneC
        Get
            If m_HDBcompleteAs2er3er Then
                Return m_dm_crit
            Else
                Return m_zcf * m_dm_crit
            End If

        End Get
    End Property

    Private ReadOnly Property DynUCritValue1() As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUCritValue1
        Get

            ' Ratio of the factored maximum dynamic load to vRd,ct·u_crit, with both sides taken
            ' as absolute values. A zero denominator gives Infinity or NaN.
            DynUCritValue1 = Math.Abs(m_Beta_dynFak * m_VEddynMax) / Math.Abs(m_vRd_ct_m_crit * m_ucrit) ' nur wenn >0.05.

        End Get
    End Property

    Private ReadOnly Property DynUCritValue2() As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUCritValue2
        Get
            ' 0.5 + 0.45·r, capped at 0.9; the cap applies from r ≈ 0.889. Example: r 0.5 gives
            ' 0.725.
            DynUCritValue2 = Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_Beta_dynFak * m_VEddynMin) / Math.Abs(m_vRd_ct_m_crit * m_ucrit))

        End Get
    End Property

    Private ReadOnly Property DynUaValue1() As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUaValue1
        Get
            ' Unlike the u_crit pair, no absolute values are taken here, so a negative load or
            ' capacity keeps its sign.
            DynUaValue1 = Me.m_Beta_dynRed * m_VEddynMax / (Me.m_VRd_ct_a_Dyn) ' nur wenn >0.05.

        End Get
    End Property

    Private ReadOnly Property DynUaValue2() As Double Implements IETAResult(Of PerimeterType, QdynBasis).DynUaValue2
        Get
            ' Same 0.5 + 0.45·r rule capped at 0.9, but with a signed ratio over the outer dynamic
            ' capacity.
            DynUaValue2 = Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / (Me.m_VRd_ct_a_Dyn))

        End Get

    End Property


    Private ReadOnly Property BaseDyn() As QdynBasis Implements IETAResult(Of PerimeterType, QdynBasis).BaseDyn
        Get
            Return m_Basis_dyn
        End Get
    End Property

    Private ReadOnly Property BetaDynRed() As Double Implements IETAResult(Of PerimeterType, QdynBasis).BetaDynRed
        Get
            Return m_Beta_dynRed
        End Get
    End Property

    Public ReadOnly Property VRdsydyn() As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRdsydyn
        Get
            ' Replaces the fyd stress level in VRd,sy with 70 / γs. Example: VRd,sy 435, fyd 435,
            ' γs 1.15 gives about 60.9.
            Return m_VRd_sy / m_fyd * (70 / m_GAMMA_S)
        End Get
    End Property

    Public ReadOnly Property maxVEddynBetaDynFactor() As Double Implements IETAResult(Of PerimeterType, QdynBasis).maxVEddynBetaDynFactor
        Get
            Return m_Beta_dynFak * m_VEddynMax
        End Get
    End Property



    Private ReadOnly Property IsDynamicsCalculated() As Boolean Implements IETAResult(Of PerimeterType, QdynBasis).IsDynamicsCalculated
        Get
            ' Dynamics count as calculated only when the maximum dynamic load exceeds 0.1; a value
            ' of exactly 0.1 reports False.
            Return m_VEddynMax > 0.1

        End Get
    End Property

    Public ReadOnly Property DecisiveReinforcement() As EDecisiveCalculation Implements IETAResult(Of PerimeterType, QdynBasis).DecisiveReinforcement
        Get
            Return m_DecisiveReinforcement
        End Get
    End Property

    Private ReadOnly Property IETAResult_HDBArt() As SOLRITO.Contracts.EnumDictionary.HDBArt Implements Contracts.Calculation.IETAResult(Of PerimeterType, QdynBasis).HDBArt
        Get
            ' CType between two enum types converts by underlying numeric value, so the two HDBArt
            ' enums must number their members alike.
            Return CType(Me.HDBArt, SOLRITO.Contracts.EnumDictionary.HDBArt)
        End Get
    End Property

    ''' <summary>
    ''' Private, so the steel shear head is exposed only through ISteelShearHeadResults.
    ''' </summary>
    Private ReadOnly Property ISteelShearHeadResults_SteelShearHead As ISSHProperties Implements ISteelShearHeadResults.SteelShearHead
        Get
            Return Me.m_SteelShearHead
        End Get
    End Property

    Private ReadOnly Property c_DURA() As Double Implements IETAResult(Of PerimeterType, QdynBasis).c_DURA
        Get
            Return Me.m_cSSH
        End Get
    End Property

    Private ReadOnly Property Alpha_BentUpBars() As Double Implements IETAResult(Of PerimeterType, QdynBasis).Alpha_BentUpBars
        Get
            Return m_Alpha_BentUpBars
        End Get
    End Property

    ''' <summary>
    ''' kpu_sl and kpu_fo both return m_VRdMaxPreFactor, so slab and foundation report the same
    ''' factor.
    ''' </summary>
    Public ReadOnly Property kpu_sl As Double Implements IETAResult(Of PerimeterType, QdynBasis).kpu_sl
        Get
            Return m_VRdMaxPreFactor

        End Get
    End Property

    Public ReadOnly Property kpu_fo As Double Implements IETAResult(Of PerimeterType, QdynBasis).kpu_fo
        Get
            Return m_VRdMaxPreFactor
        End Get
    End Property

    Public ReadOnly Property max_u0_d As Double Implements IETAResult(Of PerimeterType, QdynBasis).max_u0_d
        Get
            ' Constant 12, the same for every instance.
            Return 12
        End Get
    End Property

    Public ReadOnly Property r_out_req As Double Implements IETAResult(Of PerimeterType, QdynBasis).r_out_req
        Get
            Return m_r_out_req
        End Get
    End Property

    Public ReadOnly Property r_out_prov As Double Implements IETAResult(Of PerimeterType, QdynBasis).r_out_prov
        Get
            Return m_r_out_prov
        End Get
    End Property

    Public ReadOnly Property a_crit_Distance_Column_u1() As Double Implements IETAResult(Of PerimeterType, QdynBasis).a_crit_Distance_Column_u1

        Get


            ' Foundations report ls_Acrit directly; slabs report u_crit factor times d, e.g. 2 ·
            ' 0.2 = 0.4.
            If Me.m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Or Me.m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then

                Return m_ls_Acrit
            Else

                Return Me.m_ucrit_fac * Me.m_dm_crit
            End If
        End Get

    End Property
    Public ReadOnly Property Asw_bu_bars_req As Double Implements IETAResult(Of PerimeterType, QdynBasis).Asw_bu_bars_req
        Get
            Return m_Asw_bu_bars_req
        End Get
    End Property


    ''' <summary>
    ''' Same value as VRd_s_HDS, read in N. Returns 0 when there is no steel shear head.
    ''' </summary>
    Public ReadOnly Property VRd_HDS As Double Implements IETAResult(Of PerimeterType, QdynBasis).VRd_HDS
        Get
            ' Reads the shear head's Rd in newtons via Pointload.N and returns 0 without a head.
            If Me.m_SteelShearHead IsNot Nothing Then
                Return Me.m_SteelShearHead.Rd.Value(Pointload.N)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same body as VRd_HDS but not part of any interface, so both must be changed together.
    ''' </summary>
    Public ReadOnly Property VRd_s_HDS() As Double
        Get
            If Me.m_SteelShearHead IsNot Nothing Then
                Return Me.m_SteelShearHead.Rd.Value(Pointload.N)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property VRdc_a_req() As Double
        Get

            Return m_VRdc_a_req
        End Get
    End Property

    Public ReadOnly Property SteelShearHeadName() As String
        Get
            ' Without a shear head the name is String.Empty, not Nothing.
            If m_SteelShearHead IsNot Nothing Then
                Return m_SteelShearHead.Name
            End If
            Return String.Empty

        End Get
    End Property

    Public ReadOnly Property DetailingProposalForInclindedBars() As IETADetailingProposalForInclindedBars() Implements IETAResult(Of PerimeterType, QdynBasis).DetailingProposalForInclindedBars
        Get
            ' Hands out the stored array itself, so a caller changing its elements changes this
            ' object's data.
            Return Me.m_DetailingProposalForInclindedBars
        End Get
    End Property

    Public ReadOnly Property lbu1() As Double Implements IETAResult(Of PerimeterType, QdynBasis).lbu1
        Get

            ' Shear head length A in millimetres plus 60, or 0 without a head. Example: A 200
            ' gives 260.
            If Not m_SteelShearHead Is Nothing Then
                Return Me.m_SteelShearHead.A.Value(Linear.mm) + 60
            Else
                Return 0
            End If

        End Get
    End Property

End Class
