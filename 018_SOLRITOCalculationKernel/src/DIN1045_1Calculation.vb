' Runs a punching-shear design of a slab around a column and exposes the results through many
' result interfaces, all backed by the same private fields. Calculation first checks the entered
' reinforcement ratio against a minimum and a maximum. It then derives resistances per unit length
' on the critical perimeter and decides whether shear reinforcement is needed. Without m_WithHDB
' it adds rows of conventional reinforcement until the outer perimeter carries the load; with
' m_WithHDB it finds an anchor length, anchor counts and a rail layout, and for prefabricated
' slabs it runs a bond proof that may add anchors or change the diameter. Questions go through
' OnRequesting unless m_IsDataWritingBack is set, in which case error codes are set and the run
' stops or takes the default path.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts
Imports HDBNorm.DIN1045_1
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement
Imports System.Math

''' <summary>
''' Every result view (InnerPerimeter, OuterPerimeter, IItem) returns Me, so all interfaces read the
''' same fields, and their values mean something only after Calculation has run.
''' </summary>
Public Class DIN1045_1Calculation

    Inherits DesignCodeMethodBase
    Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis), IInnerPerimeterResultHDBDIN10451(Of PerimeterType), IOuterPerimeterResultHDBDIN10451(Of PerimeterType), IDIN10451Result(Of PerimeterType), IMultiPerimeterResultDIN10451, IReinforcementRatioResult

    ''' <summary>
    ''' Row selected by the last IItem call. Asw, IsMinAsw, LsReq, U, VEd, VEda, VRdCtA and BetaRed
    ''' all read it, so a caller must finish reading one row before selecting the next.
    ''' </summary>
    Private m_perimeterIndex As Integer = 0

    ''' <summary>
    ''' Returns the instance itself, so the inner-perimeter view reads the same m_ucrit, m_vEdcrit_m
    ''' and related fields as every other interface; Shadows hides a base member of the same name.
    ''' </summary>
    Private Shadows ReadOnly Property InnerPerimeter As IInnerPerimeterResultHDBDIN10451(Of PerimeterType) Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultHDBDIN10451(Of PerimeterType), IOuterPerimeterResultHDBDIN10451(Of PerimeterType)).InnerPerimeter
        Get
            Return Me
        End Get
    End Property

    Private Shadows ReadOnly Property OuterPerimeter As IOuterPerimeterResultHDBDIN10451(Of PerimeterType) Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultHDBDIN10451(Of PerimeterType), IOuterPerimeterResultHDBDIN10451(Of PerimeterType)).OuterPerimeter
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property PerimeterType3 As PerimeterType Implements IPerimeterResultBase(Of PerimeterType, IInnerPerimeterResultHDBDIN10451(Of PerimeterType), IOuterPerimeterResultHDBDIN10451(Of PerimeterType)).PerimeterType
        Get
            Return m_PerimeterType
        End Get
    End Property

    ''' <summary>
    ''' Always Nothing here, so callers of this interface member must cope with a null result.
    ''' </summary>
    Public ReadOnly Property LoadIncreaseResults As IHDBDIN10451LoadIncreaseResults Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).LoadIncreaseResults
        Get
            Return Nothing
        End Get
    End Property

#Region " IInnerPerimeterResultHDBDIN10451(Of PerimeterType) "

    ''' <summary>
    ''' Values on the critical perimeter: m_ucrit is its length and the other members in this region
    ''' are per unit length of it.
    ''' </summary>
    Private ReadOnly Property UCrit1 As Double Implements IInnerPerimeterResultBase.UCrit
        Get
            Return m_ucrit
        End Get
    End Property

    ''' <summary>
    ''' Design shear per unit length on the critical perimeter, as compared against m_vRd_ct_m_crit
    ''' in Calculation.
    ''' </summary>
    Private ReadOnly Property VEdM As Double Implements IInnerPerimeterResultBase.VEdM
        Get
            Return m_vEdcrit_m
        End Get
    End Property

    Private ReadOnly Property VRdCtM As Double Implements IInnerPerimeterResultBase.VRdCtM
        Get
            Return m_vRd_ct_m_crit
        End Get
    End Property

    Private ReadOnly Property VRdMaxM As Double Implements IInnerPerimeterResultBase.VRdMaxM
        Get
            Return m_vRd_max_m
        End Get
    End Property

    Private ReadOnly Property PerimeterType1 As PerimeterType Implements IInnerPerimeterResultHDBDIN10451(Of PerimeterType).PerimeterType
        Get
            Return m_InnerPerimeterType
        End Get
    End Property

#End Region


#Region "IOuterPerimeterResultHDBDIN10451(Of PerimeterType) "

    ''' <summary>
    ''' Implements the inner-perimeter member although it sits in the outer region; it returns
    ''' m_Acrit unchanged.
    ''' </summary>
    Public ReadOnly Property ACrit As Double Implements IInnerPerimeterResultBase.ACrit
        Get
            Return m_Acrit
        End Get
    End Property

    Private ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultBase.LsAvailable
        Get
            Return m_ls
        End Get
    End Property

    ''' <summary>
    ''' Returns the required anchor length erf_ls_HDB, whereas the multi-perimeter LsReq further
    ''' down returns a row distance from m_lw.
    ''' </summary>
    Private ReadOnly Property LsReq1 As Double Implements IOuterPerimeterResultBase.LsReq
        Get
            Return erf_ls_HDB
        End Get
    End Property

    Private ReadOnly Property UReq As Double Implements IOuterPerimeterResultBase.UReq
        Get
            Return m_erf_ua_HDB
        End Get
    End Property

    Private ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultBase.UAvailable
        Get
            Return m_vorh_ua
        End Get
    End Property

    ''' <summary>
    ''' Shear per unit length on the outer perimeter: load times reduced factor over available
    ''' length, e.g. 500000 N × 1.1 / 5000 mm = 110 N/mm. If m_vorh_ua is still 0, the Double
    ''' division gives infinity instead of throwing.
    ''' </summary>
    Private ReadOnly Property VEdM1 As Double Implements IOuterPerimeterResultBase.VEdM
        Get
            Return m_VEd * m_BETA_red / m_vorh_ua
        End Get
    End Property

    ''' <summary>
    ''' Outer resistance is the base value m_vRd_ct_m scaled by m_Ka, which Get_VRd_ct_a_Dyn sets to
    ''' max(1/(1+0.1·ls/d), 0.714); with ls = d the factor is 1/1.1 ≈ 0.909.
    ''' </summary>
    Private ReadOnly Property VRdCtM1 As Double Implements IOuterPerimeterResultBase.VRdCtM
        Get
            Return m_vRd_ct_m * m_Ka
        End Get
    End Property

    Private ReadOnly Property PerimeterType2 As PerimeterType Implements IOuterPerimeterResultHDBDIN10451(Of PerimeterType).PerimeterType
        Get
            Return m_OuterPerimeterType
        End Get
    End Property

#End Region


#Region " IDIN10451Result(Of PerimeterType) "

    Private ReadOnly Property IsInternColumn As Boolean Implements IDefaultResult.IsInternColumn
        Get
            Return m_CalAsInternColumn
        End Get
    End Property

    Private ReadOnly Property IsReinforcementRequired1 As Boolean Implements IDefaultResult.IsReinforcementRequired
        Get
            Return m_Is_As_necessary
        End Get
    End Property

    Private ReadOnly Property VEdBetaFactor As Double Implements IDefaultResult.VEdBetaFactor
        Get
            Return m_VEd_BetaFak
        End Get
    End Property

    Private ReadOnly Property Kappa1 As Double Implements IDefaultResult.Kappa
        Get
            Return m_kappa
        End Get
    End Property

    Private ReadOnly Property VEd1 As Double Implements IDefaultResult.VEd
        Get
            Return m_VEd
        End Get
    End Property

    Private ReadOnly Property VRdCt1 As Double Implements IDefaultResult.VRdCt
        Get
            Return VRd_ct
        End Get
    End Property

    Private ReadOnly Property VRdMaxHDB As Double Implements IDefaultResult.VRdMaxHDB
        Get
            Return m_VRd_max_HDB
        End Get
    End Property

    Private ReadOnly Property VRdCtAHDB As Double Implements IDefaultResult.VRdCtAHDB
        Get
            Return VRd_ct_a_HDB
        End Get
    End Property

    Private ReadOnly Property BetaRed1 As Double Implements IDefaultResult.BetaRed
        Get
            Return m_BETA_red
        End Get
    End Property

    Public ReadOnly Property Nue As Double Implements IDefaultResult.Nue
        Get
            Return m_nue
        End Get
    End Property

    Private ReadOnly Property VRdSy As Double Implements IDefaultResult.VRdSy
        Get
            Return m_VRd_sy
        End Get
    End Property

    Private ReadOnly Property BetaFactor1 As Double Implements IDefaultResult.BetaFactor
        Get
            Return m_BETAfak
        End Get
    End Property

    ''' <summary>
    ''' Rescales m_VRd_sy, which was built with m_fyd, to the stress 70/m_GAMMA_S. With fyk 500 and
    ''' γS 1.15, fyd ≈ 434.8 and 70/1.15 ≈ 60.9, so the result is about 0.14 × m_VRd_sy; the same
    ''' 70/γS appears in the fatigue term of m_AsC.
    ''' </summary>
    Public ReadOnly Property VRdsydyn As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).VRdsydyn
        Get
            Return m_VRd_sy / m_fyd * (70 / m_GAMMA_S)
        End Get
    End Property

#Region " For DIN4149 "

    ''' <summary>
    ''' Minimum ratio picked from the concrete grade by Get_AsDIN4149, on a per-mille scale (it is
    ''' divided by 1000 there); Clear resets it to 0.
    ''' </summary>
    Dim m_minRohDIN4149 As Double

    Public ReadOnly Property minRohDIN4149 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).minRohDIN4149
        Get
            Return m_minRohDIN4149
        End Get
    End Property

    ''' <summary>
    ''' Area per anchor position for the two-anchor spacing H and the three-anchor spacing;
    ''' Get_AsDIN4149 multiplies them by 2 and 3 before comparing with m_AsC.
    ''' </summary>
    Private m_As2DIN4149 As Double
    Private m_As3DIN4149 As Double
    ''' <summary>
    ''' When True, Calculation always takes the reinforcement branch, lowers PreFactorVRdmax to 1.5,
    ''' lengthens ls to at least 3.5·h and calls Get_AsDIN4149.
    ''' </summary>
    Public m_DIN4149 As Boolean = False

    ''' <summary>
    ''' Provided ratio in the same per-mille scale as m_minRohDIN4149: total bar area over spacing H
    ''' times the perimeter at 3.5·h. Example: 10 bars of 14 mm give 1539 mm²; with H = 150 and u =
    ''' 4000, the ratio is 1539/(150·4000)·1000 ≈ 2.57.
    ''' </summary>
    Public ReadOnly Property vorhRohDIN4149 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).vorhRohDIN4149
        Get
            'eigentlich Achsabstand H
            Dim H As Double

            Dim dui As Double
            Dim dua As Double

            ' One bar per element uses the rail spacing (ld for HDB2er3er, else 0.75·d); otherwise
            ' 0.5·d, matching the three-anchor spacing in Get_AsDIN4149 with m_Small_Interval.
            If Elementteilung = 1 Then
                If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er Then
                    H = m_ld
                Else
                    H = 0.75 * m_d
                End If
            Else
                H = 0.5 * Me.m_d
            End If

            ' m_dui and m_dua are saved before Get_u and written back after, so reading this
            ' property leaves both fields as they were even if Get_u writes them.
            dui = m_dui
            dua = m_dua

            Dim ReturnValue As Double = Elementanzahl * Math.PI / 4 * m_dA ^ 2 / (H * Get_u(3.5 * m_h)) * 1000

            m_dui = dui
            m_dua = dua

            Return ReturnValue

        End Get
    End Property

    ''' <summary>
    ''' The setter ignores its value; the result comes from m_ConstructiveDIN4149, which
    ''' Get_AsDIN4149 sets when neither static nor dynamic load needs reinforcement.
    ''' </summary>
    Public Property IsConstructiveDIN4149 As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsConstructiveDIN4149
        Get
            Return m_ConstructiveDIN4149
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public Property DIN4149 As Boolean
        Get
            Return m_DIN4149
        End Get
        Set(value As Boolean)
            m_DIN4149 = value
        End Set
    End Property

#End Region

#End Region

#Region "IHDBDIN10451Result"
    ''' <summary>
    ''' Dynamic peak load with its factor over the critical resistance m_vRd_ct_m_crit·m_ucrit,
    ''' recomputed on each read; it equals m_VEddynMax_Vrdct from Calculation. Abs makes the load
    ''' sign irrelevant, and the setter does nothing.
    ''' </summary>
    Private Property DynUCritValue1 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUCritValue1
        Get
            Return Math.Abs(m_Beta_dynFak * m_VEddynMax) / Math.Abs(m_vRd_ct_m_crit * m_ucrit)
        End Get
        Set(value As Double)
        End Set
    End Property

    ''' <summary>
    ''' Limit for the value above: 0.5 + 0.45·(minimum dynamic ratio), capped at 0.9. A ratio of 0.2
    ''' gives 0.59, and any ratio from about 0.889 up gives 0.9.
    ''' </summary>
    Private Property DynUCritValue2 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUCritValue2
        Get
            Return Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_Beta_dynFak * m_VEddynMin) / Math.Abs(m_vRd_ct_m_crit * m_ucrit))
        End Get
        Set(value As Double)
        End Set
    End Property

    Private Property IsDIN10529_1 As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsDIN10529
        Get
            Return m_Abs1052_9
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' True when the load-increase factor was not entered directly and the case is neither 1 nor 5.
    ''' Those two cases also skip the distance reduction of m_BETA_red in Get_un_DIN1045_1.
    ''' </summary>
    Private Property IsLEFVisible1 As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsLEFVisible
        Get
            Return beta_From <> eLEF_InputCalculation.LEF_Input AndAlso m_Fall <> 1 AndAlso m_Fall <> 5
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private Property PreFactorVRdmax As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).PreFactorVRdmax
        Get
            Return m_PreFactorVRdmax
        End Get
        Set(value As Double)
        End Set
    End Property

    Private Property UaHDB As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).UaSOLRITO
        Get
            Return ua_HDB
        End Get
        Set(value As Double)
        End Set
    End Property

    Private Property Ka As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).Ka
        Get
            Return m_Ka
        End Get
        Set(value As Double)
        End Set
    End Property

#Region "Dyn Nachweis"

    ''' <summary>
    ''' Same test as DynUCritValue1, but at the outer perimeter with the reduced factor
    ''' m_Beta_dynRed and m_VRd_ct_a_Dyn. It is meaningful only after Get_VRd_ct_a_Dyn has run;
    ''' Get_erfls_Dyn accepts an ls when this is at most DynUaValue2.
    ''' </summary>
    Property DynUaValue1 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUaValue1

        Get
            Return m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn
        End Get
        Set(value As Double)
        End Set
    End Property

    ''' <summary>
    ''' Outer-perimeter counterpart of DynUCritValue2, with the same 0.9 cap.
    ''' </summary>
    Property DynUaValue2 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUaValue2

        Get
            Return Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn)

        End Get
        Set(value As Double)
        End Set
    End Property

    Property BaseDyn As QdynBasis Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BaseDyn
        Get
            Return m_Basis_dyn
        End Get
        Set(value As QdynBasis)
        End Set
    End Property


    Property BetaDynRed As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BetaDynRed
        Get
            Return m_Beta_dynRed
        End Get
        Set(value As Double)
        End Set
    End Property

    ReadOnly Property ls As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).ls
        Get
            Return m_ls
        End Get
    End Property

    ''' <summary>
    ''' True when anchors are used, static shear is within m_vRd_ct_m, a dynamic load above 0.001
    ''' exists and its ratio stays within the limit. This is the combination for which Calculation
    ''' reports the dynamic-only case.
    ''' </summary>
    ReadOnly Property IsDynConstructiveHDB As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsDynConstructiveSOLRITO
        Get
            Return m_WithHDB And m_vEdcrit_m <= m_vRd_ct_m And m_VEddynMax > 0.001 And m_VEddynMax_Vrdct <= m_LimitDynSigmaMin_fcdflat

        End Get
    End Property

    ReadOnly Property maxVEddynBetaDynFactor As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).maxVEddynBetaDynFactor
        Get
            Return m_Beta_dynFak * m_VEddynMax
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Number of reinforcement rows built by Get_un_DIN1045_1; rows sit at indices 1..m_nU, and
    ''' slot 0 is left over from Clear.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451).Count
        Get
            Return m_nU
        End Get
    End Property

    ''' <summary>
    ''' Accepts 0..m_nU, including the unused slot 0, and throws for anything else. Because it moves
    ''' the shared index and returns Me, after a = IItem(1) and b = IItem(2), a.Asw also reads row
    ''' 2.
    ''' </summary>
    Public ReadOnly Property IItem(index As Integer) As IMultiPerimeterResultDIN10451 Implements IMultiPerimeterResultListBase(Of IMultiPerimeterResultDIN10451).Item
        Get
            If index < 0 Then
                Throw New ArgumentOutOfRangeException
            End If
            If index > m_nU Then
                Throw New ArgumentOutOfRangeException
            End If
            m_perimeterIndex = index
            Return Me
        End Get
    End Property

    Public ReadOnly Property InnerPerimeterType As PerimeterType Implements IDIN10451Result(Of PerimeterType).InnerPerimeterType
        Get
            Return m_InnerPerimeterType
        End Get
    End Property

    Public ReadOnly Property Kappa As Double Implements IDIN10451Result(Of PerimeterType).Kappa
        Get
            Return m_kappa
        End Get
    End Property


    Public ReadOnly Property OuterPerimeterType As PerimeterType Implements IDIN10451Result(Of PerimeterType).OuterPerimeterType
        Get
            Return m_OuterPerimeterType
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType Implements IDIN10451Result(Of PerimeterType).PerimeterType
        Get
            Return m_PerimeterType
        End Get
    End Property

    Public ReadOnly Property UCrit As Double Implements IDIN10451Result(Of PerimeterType).UCrit
        Get
            Return m_ucrit
        End Get
    End Property

    Public ReadOnly Property VEdCritM As Double Implements IDIN10451Result(Of PerimeterType).VEdCritM
        Get
            Return m_vEdcrit_m
        End Get
    End Property

    ''' <summary>
    ''' Built from m_roh, not from m_roh_crit as m_vRd_ct_m_crit is; the two differ only when a
    ''' ratio was entered (m_WithImputRoh_a).
    ''' </summary>
    Public ReadOnly Property VRdCtCrit As Double Implements IDIN10451Result(Of PerimeterType).VRdCtCrit
        Get
            Return m_vRd_ct_m
        End Get
    End Property

    Public ReadOnly Property VRdMax As Double Implements IDIN10451Result(Of PerimeterType).VRdMax
        Get
            Return m_vRd_max_m
        End Get
    End Property

    ''' <summary>
    ''' m_vRd_max_m is 1.5·m_vRd_ct_m_crit (set in Calculation), so this is 1.5 times the critical
    ''' resistance over the whole perimeter. It is separate from m_VRd_max_HDB, which uses
    ''' PreFactorVRdmax.
    ''' </summary>
    Public ReadOnly Property VRdMaxCrit As Double Implements IDIN10451Result(Of PerimeterType).VRdMaxCrit
        Get
            Return m_vRd_max_m * m_ucrit
        End Get
    End Property


    Public ReadOnly Property VRdCt As Double Implements IDIN10451Result(Of PerimeterType).VRdCt
        Get
            Return m_VRd_ct
        End Get
    End Property

    Public ReadOnly Property IsLEFVisible As Boolean Implements IDIN10451Result(Of PerimeterType).IsLEFVisible
        Get
            Return beta_From <> eLEF_InputCalculation.LEF_Input AndAlso m_Fall <> 1 AndAlso m_Fall <> 5
        End Get
    End Property


    Private ReadOnly Property LoadIncreaseResults1 As IDIN10451LoadIncreaseResults Implements IDIN10451Result(Of PerimeterType).LoadIncreaseResults
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property BetaFactor As Double Implements IDIN10451Result(Of PerimeterType).BetaFactor
        Get
            Return m_BETAfak
        End Get
    End Property


    Public ReadOnly Property IsDIN10529 As Boolean Implements IDIN10451Result(Of PerimeterType).IsDIN10529
        Get
            Return m_Abs1052_9
        End Get
    End Property


    Public ReadOnly Property IsReinforcementRequired As Boolean Implements IDIN10451Result(Of PerimeterType).IsReinforcementRequired
        Get
            Return m_Is_As_necessary
        End Get
    End Property

    ''' <summary>
    ''' Reads the row chosen by IItem; after Clear and before any row exists, only index 0 is valid.
    ''' </summary>
    Public ReadOnly Property Asw As Double Implements IMultiPerimeterResultDIN10451.Asw
        Get
            Return m_Asw(m_perimeterIndex)
        End Get
    End Property

    Public ReadOnly Property IsMinAsw As Boolean Implements IMultiPerimeterResultDIN10451.IsMinAsw
        Get
            Return m_IsMinAsw(m_perimeterIndex)
        End Get
    End Property


    Public ReadOnly Property LsReq As Double Implements IMultiPerimeterResultDIN10451.LsReq
        Get
            Return m_lw(m_perimeterIndex)
        End Get
    End Property

    Public ReadOnly Property U As Double Implements IMultiPerimeterResultDIN10451.U
        Get
            Return m_u(m_perimeterIndex)
        End Get
    End Property

    Public Shadows ReadOnly Property VEd As Double Implements IMultiPerimeterResultDIN10451.VEd
        Get
            Return m_vEdi(m_perimeterIndex)
        End Get
    End Property


    Public ReadOnly Property VEda As Double Implements IMultiPerimeterResultDIN10451.VEda
        Get
            Return m_vEdia(m_perimeterIndex)
        End Get
    End Property


    Public ReadOnly Property VRdCtA As Double Implements IMultiPerimeterResultDIN10451.VRdCtA
        Get
            Return m_VRd_ct_a(m_perimeterIndex)
        End Get
    End Property

    ''' <summary>
    ''' m_BETA_red_DIN is filled only in the reducing branches of Get_un_DIN1045_1, otherwise it
    ''' keeps length 1 from Clear. Rows beyond its upper bound fall back to the last shared
    ''' m_BETA_red; for example, after Clear, row 1 returns m_BETA_red.
    ''' </summary>
    Public ReadOnly Property BetaRed As Double Implements IMultiPerimeterResultDIN10451.BetaRed
        Get
            If m_perimeterIndex <= m_BETA_red_DIN.GetUpperBound(0) Then
                Return m_BETA_red_DIN(m_perimeterIndex)
            Else
                Return m_BETA_red
            End If

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Base maximum ratio; Calculation caps both m_roh and m_roh_crit to it before computing
    ''' resistances.
    ''' </summary>
    Public ReadOnly Property MaxRho As Double Implements IReinforcementRatioResult.MaxRho
        Get
            Return max_roh
        End Get
    End Property

    Public ReadOnly Property MinRhoMoments As Double Implements IReinforcementRatioResult.MinRhoMoments
        Get
            Return m_min_roh_M
        End Get
    End Property

    Public ReadOnly Property MinRhoMomentsX As Double Implements IReinforcementRatioResult.MinRhoMomentsX
        Get
            Return m_min_roh_Mx
        End Get
    End Property

    Public ReadOnly Property MinRhoMomentsY As Double Implements IReinforcementRatioResult.MinRhoMomentsY
        Get
            Return m_min_roh_My
        End Get
    End Property

    Public ReadOnly Property Rho As Double Implements IReinforcementRatioResult.Rho
        Get
            Return m_roh
        End Get
    End Property
    ''' <summary>
    ''' Last values written to m_dui and m_dua. Get_un_DIN1045_1 copies m_dui per row into m_du, and
    ''' BondProofCalculation restores m_dui after its perimeter calls.
    ''' </summary>
    Public ReadOnly Property dui As Double Implements IOpeningResult.dui
        Get
            Return m_dui
        End Get
    End Property
    Public ReadOnly Property dua As Double Implements IOpeningResult.dua

        Get
            Return m_dua
        End Get
    End Property
    ''' <summary>
    ''' Clear sets this to True; only BondProofCalculation sets it to False, when the proof ends
    ''' with IsOk False.
    ''' </summary>
    Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IBondProofResults.BoundProofIsSuccess
        Get
            Return m_BoundProofIsSuccess
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list itself. It is cleared at the start of Calculation and on every
    ''' bond-proof iteration, so a held reference changes under the caller.
    ''' </summary>
    Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) Implements IBondProofResults.BoundProofList
        Get
            Return m_BondProofValuesList
        End Get
    End Property



    ''' <summary>
    ''' When Nothing, BondProofCalculation returns at once, GetLengthWithBondProofReinforcement
    ''' returns -1 and GetBondProofValues returns Nothing; SetDistanceLimits then uses the plain
    ''' d-based limits.
    ''' </summary>
    Public Property BondProof As SOLRITO.Project.BondProof
        Get
            Return m_BondProof
        End Get
        Set(value As SOLRITO.Project.BondProof)
            m_BondProof = value
        End Set
    End Property


    Private m_VRdsysGT As clsHDB_VRdsyGT = New clsHDB_VRdsyGT()

    ' Per-row values of the shear reinforcement rows, index 1 .. m_nU.
    Private m_nU As Integer
    ''' <summary>
    ''' Get_un_DIN1045_1 fills these: m_u is the perimeter at row distance un, m_ua the one 1.5·d
    ''' further out, m_du the m_dui value at that time, and m_lw the distance un itself.
    ''' </summary>
    Private m_u() As Double
    Private m_ua() As Double
    Private m_du() As Double
    Private m_lw() As Double
    ''' <summary>
    ''' Area per row, raised to the minimum erf_un when lower; m_IsMinAsw records whether that
    ''' happened.
    ''' </summary>
    Private m_Asw() As Double
    Private m_IsMinAsw() As Boolean
    ''' <summary>
    ''' m_vEdi uses the full factor 1 + m_BETA/100 and m_vEdia the reduced m_BETA_red. The row loop
    ''' in Calculation stops when m_vEdia(n) no longer exceeds m_VRd_ct_a(n).
    ''' </summary>
    Private m_vEdi() As Double
    Private m_vEdia() As Double
    Private m_BETA_red_DIN() As Double
    Private m_ucritGT As Double
    Private m_AcritGT As Double
    Private m_LiveLoad As Double
    ''' <summary>
    ''' Set in Calculation and rounded to 0.1. For fck 30 it is 0.21·30^(2/3) ≈ 2.03, so 2.0. The
    ''' bond proof uses it for tmin = 0.4·fctk/1.8.
    ''' </summary>
    Private m_fctk_005 As Double
    ''' <summary>
    ''' Load for the bond proof: m_VEd_BetaFak raised to at least 1.4·VEd for cases 2, 3, 6 and 9,
    ''' or 1.5·VEd for cases 4, 7 and 8.
    ''' </summary>
    Private m_VEd_BetaFak_BondProof As Double
    Private m_BoundProofIsSuccess As Boolean

    Public m_BondProofValuesList As List(Of IBondProofValues) = New List(Of IBondProofValues)()

    Public On_Off_Baustatik_Off As Boolean

    ''' <summary>
    ''' min(40·fcd/fyd, 2). With fcd 17 and fyd ≈ 434.8 this gives 1.56;
    ''' CalculationOptionsDIN1045_1Request compares m_erf_roh with it.
    ''' </summary>
    Public ReadOnly Property max_rohDIN As Double
        Get
            Return Math.Min(40 * m_fcd / (m_fyk / m_GAMMA_S), 2)
        End Get
    End Property

    ''' <summary>
    ''' Same limit with 0.85·fyd in the denominator, so it is larger by 1/0.85 (1.84 in the example
    ''' above), still capped at 2.
    ''' </summary>
    Public ReadOnly Property max_rohH525 As Double
        Get
            Return Math.Min(40 * m_fcd / (m_fyk / m_GAMMA_S * 0.85), 2)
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

    Public Property BasisDyn As QdynBasis
        Get
            Return m_Basis_dyn
        End Get
        Set(value As QdynBasis)
            m_Basis_dyn = value
        End Set
    End Property

    Public Property LiveLoad As Double
        Get
            Return m_LiveLoad
        End Get
        Set(value As Double)
            m_LiveLoad = value
        End Set
    End Property




    Dim m_GammaG As Double = 1.35

    Dim m_GammaQ As Double = 1.5



    ''' <summary>
    ''' Defaults set after the base constructor. fyk 500 and γS 1.15 give fyd ≈ 434.8 in
    ''' Calculation, and m_swfak 0.75 is the row spacing in units of d used by Get_un_DIN1045_1.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        m_ucrit_fac = 1.5
        m_n1 = 1
        m_Alfa = 0.85
        m_GAMMA_C = 1.5
        m_SIGMA_cp = 0
        m_Accept_Secoundary = False
        m_swfak = 0.75
        m_fyk = 500
        m_GAMMA_S = 1.15
        m_Small_Interval = True
        m_WithImputRoh_a = False
    End Sub

    Private m_WithBondVerficationInUcrit As Boolean = True
    Public m_BondProof As SOLRITO.Project.BondProof = Nothing

    ''' <summary>
    ''' Resets the base state, then shrinks the per-row arrays to a single slot and sets m_nU to 0
    ''' so rows are built from 1 again. m_BoundProofIsSuccess starts True, so a run without a bond
    ''' proof reports success.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        m_ucritGT = 0
        ' m_Asw and m_IsMinAsw are not resized here; Get_un_DIN1045_1 resizes them with ReDim
        ' Preserve for each row.
        ReDim m_u(0)
        ReDim m_ua(0)
        ReDim m_du(0)
        m_nU = 0
        ReDim m_lw(0)
        m_AcritGT = 0

        m_LiveLoad = 0
        ReDim m_vEdi(0)
        ReDim m_vEdia(0)
        ReDim m_BETA_red_DIN(0)
        m_As2DIN4149 = 0
        m_As3DIN4149 = 0
        m_minRohDIN4149 = 0
        m_BoundProofIsSuccess = True
    End Sub

    ''' <summary>
    ''' Builds row n of conventional reinforcement: distance, inner perimeter, load per length,
    ''' required and minimum area, reduced load factor, outer perimeter and outer resistance. Rows
    ''' must be built with n rising by one, as the arrays grow with Preserve. With konstruktiv the
    ''' row gets only the minimum area.
    ''' </summary>
    Private Sub Get_un_DIN1045_1(n As Integer, konstruktiv As Boolean)
        Dim un As Double
        Dim erf_un As Double
        Dim BetaLim As Double

        ' Row distance from the column face: with d = 200 and m_swfak 0.75, n = 1 gives 100, n = 2
        ' gives 250 and n = 3 gives 400.
        un = (0.5 + (n - 1) * m_swfak) * m_d

        ' Preserve keeps rows 1..n−1, which is why Calculation can add row 2 as a constructive row
        ' after row 1.
        ReDim Preserve m_u(n)
        ReDim Preserve m_ua(n)
        ReDim Preserve m_du(n)
        ReDim Preserve m_VRd_ct_a(n)
        ReDim Preserve m_Asw(n)
        ReDim Preserve m_IsMinAsw(n)
        ReDim Preserve m_lw(n)
        ReDim Preserve m_vEdi(n)
        ReDim Preserve m_vEdia(n)

        m_lw(n) = un
        m_u(n) = Get_u(un)
        m_du(n) = m_dui
        ' m_BETA is a percentage: 15 makes the factor 1.15.
        m_vEdi(n) = (1 + m_BETA / 100) * m_VEd / m_u(n)


        ' The first row is checked against the critical resistance; later rows use m_vRd_ct_m and
        ' are scaled by the spacing factor m_swfak. When the load is below the resistance the
        ' result is negative, and the minimum below replaces it.
        If n = 1 Then
            m_Asw(n) = (m_vEdi(n) - m_vRd_ct_m_crit) * m_u(n) / (m_kappaS * m_fyd)
        Else
            m_Asw(n) = (m_vEdi(n) - m_vRd_ct_m) * m_u(n) / (m_kappaS * m_fyd) * m_swfak
        End If

        ' BetaLim for fck 30 is 0.3·30^(2/3) ≈ 2.90; for fck 60 it is 2.12·ln(7.8) ≈ 4.35.
        If m_fck <= 50 Then
            BetaLim = 0.3 * m_fck ^ (2 / 3)
        Else
            BetaLim = 2.12 * Math.Log(1 + (m_fck + 8) / 10)
        End If

        ' Minimum row area. For fck 30, d = 200 and u = 2000: 0.16·2.90/500·0.75·200·2000 ≈ 278
        ' mm².
        erf_un = m_n1 * 0.16 * BetaLim / m_fyk * m_swfak * m_d * m_u(n)

        If m_Asw(n) < erf_un Then
            m_Asw(n) = erf_un
            m_IsMinAsw(n) = True
        Else
            m_IsMinAsw(n) = False
        End If

        ' m_BETA_red is one shared field overwritten for each row. The distance reduction
        ' max(BETAfak/(1+0.1·un/d), 1.1) applies only in the H525 branches; for example, BETAfak
        ' 1.5 with un = 250 and d = 200 gives 1.5/1.125 ≈ 1.33.
        If m_Fall = 1 Or m_Fall = 5 Then
            m_BETA_red = m_BETAfak
        Else
            Select Case m_Beta_From
                Case eLEF_InputCalculation.LEF_Cal_H525
                    m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * un / m_d), 1.1)
                    ReDim Preserve m_BETA_red_DIN(n)
                    m_BETA_red_DIN(n) = m_BETA_red
                Case Else
                    Select Case m_Abmin_ua
                        Case eLEF_Abmin_ua.LEF_ua_H525
                            m_BETA_red = Math.Max(m_BETAfak / (1 + 0.1 * un / m_d), 1.1)
                            ReDim Preserve m_BETA_red_DIN(n)
                            m_BETA_red_DIN(n) = m_BETA_red
                        Case Else
                            m_BETA_red = m_BETAfak

                    End Select

            End Select

        End If


        ' The outer perimeter lies 1.5·d beyond the row, and its load uses the reduced factor just
        ' set.
        m_ua(n) = Get_u(un + 1.5 * m_d)
        m_vEdia(n) = m_BETA_red * m_VEd / m_ua(n)

        Dim Kau As Double

        ' Outer resistance factor: un = 250 and d = 200 give 1 − 0.29·250/700 ≈ 0.896. The 0.714
        ' floor is reached once un is about 3.45·d.
        Kau = 1 - 0.29 * un / (3.5 * m_d)
        If Kau < 0.714 Then Kau = 0.714

        m_VRd_ct_a(n) = Kau * m_vRd_ct_m

        ' Overwrites the computed area with the minimum; m_IsMinAsw keeps the result of the
        ' comparison above.
        If konstruktiv Then
            m_Asw(n) = erf_un

        End If

    End Sub

    ''' <summary>
    ''' Seismic minimum reinforcement. Called by Calculation only when m_DIN4149 is set, and only
    ''' after m_AsC and m_ld/m_dA are known, because it may raise m_AsC and set m_AscCorrection. It
    ''' also writes its report lines.
    ''' </summary>
    Private Sub Get_AsDIN4149()

        ' Trim lets surrounding spaces pass, and both spellings with and without a space are
        ' listed. Any other grade throws NotImplementedException and ends the run.
        Select Case Trim(m_Beton)
            Case "C20/25", "C 20/25"
                m_minRohDIN4149 = 0.7
            Case "C25/30", "C 25/30"
                m_minRohDIN4149 = 0.83
            Case "C30/37", "C 30/37"
                m_minRohDIN4149 = 0.93
            Case "C35/45", "C 35/45"
                m_minRohDIN4149 = 1.02
            Case "C40/50", "C 40/50"
                m_minRohDIN4149 = 1.12
            Case "C45/55", "C 45/55"
                m_minRohDIN4149 = 1.21
            Case "C50/60", "C 50/60"
                m_minRohDIN4149 = 1.31

            Case Else
                Throw New NotImplementedException($"Get_AsDIN4149 : {m_Beton} is not implemented.")

        End Select

        Dim H As Double
        Dim u_3_5h As Double


        If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er Then
            H = m_ld
        Else
            H = 0.75 * m_d
        End If

        u_3_5h = Get_u(3.5 * m_h)

        ' The per-mille ratio times spacing times perimeter at 3.5·h: 0.93/1000·150·4000 = 558
        ' mm².
        m_As2DIN4149 = m_minRohDIN4149 / 1000 * H * u_3_5h

        PlusRTF.fOutText("</u/Erdbebenbemessung:/>")
        PlusRTF.fOutText()
        PlusRTF.fOutText("A</t/sw/> (2 Anker in C) = " & Format(m_As2DIN4149, "0.00") & " mm²")
        PlusRTF.fOutText("sw (2 Anker in C) = " & Format(H, "0.00") & " mm")
        PlusRTF.fOutText()

        ' With m_Small_Interval the three-anchor spacing is 0.5·d; otherwise it uses the
        ' two-anchor area unchanged.
        If m_Small_Interval Then
            m_As3DIN4149 = m_minRohDIN4149 / 1000 * 0.5 * m_d * u_3_5h
            PlusRTF.fOutText("A</t/sw/> (3 Anker in C) = " & Format(m_As3DIN4149, "0.00") & " mm²")
            PlusRTF.fOutText("sw (3 Anker in C) = " & Format(0.5 * m_d, "0.00") & " mm")
        Else
            m_As3DIN4149 = m_As2DIN4149
            PlusRTF.fOutText("A</t/sw/> (3 Anker in C) = " & Format(m_As3DIN4149, "0.00") & " mm²")
            PlusRTF.fOutText("sw (3 Anker in C) = " & Format(H, "0.00") & " mm")

        End If


        Dim As2DIN4149 As Double = 2 * m_As2DIN4149
        Dim As3DIN4149 As Double = 3 * m_As3DIN4149


        ' If neither static nor dynamic load needs reinforcement, the seismic two-anchor area
        ' alone sets m_AsC and the result is flagged constructive; otherwise the larger area wins.
        If m_vEdcrit_m <= m_vRd_ct_m_crit And m_VEddynMax_Vrdct <= 0.0001 Then
            m_AsC = As2DIN4149
            m_ConstructiveDIN4149 = True
        Else
            m_AsC = Math.Max(m_AsC, As2DIN4149)
        End If

        ' Ratio above 1 by which the three-anchor layout exceeds m_AsC, e.g. 1800/1500 = 1.2. When
        ' the three-anchor area does not exceed m_AsC, m_AscCorrection keeps its previous value.
        If As3DIN4149 > m_AsC Then
            m_AscCorrection = As3DIN4149 / m_AsC
        End If


        PlusRTF.OutText()
        PlusRTF.OutText("As Erdbeben (2 Anker)  = " & Format(As2DIN4149, "0.0") & " mm² (" & Format(As2DIN4149 / 100, "0.00") & " cm²)")
        PlusRTF.OutText("As Erdbeben (3 Anker)  = " & Format(As3DIN4149, "0.0") & " mm² (" & Format(As3DIN4149 / 100, "0.00") & " cm²)")
        PlusRTF.OutText("Korrekturwert = " & Format(m_AscCorrection, "0.000"))

        PlusRTF.OutText()


    End Sub

    ''' <summary>
    ''' Finds the anchor length for the dynamic check. It first tries ls = d, then the maximum
    ''' Maxls_n_x_dm·d. If the maximum also fails it sets error 1020 and returns False; otherwise it
    ''' bisects between the two. Each trial calls Get_ua before Get_VRd_ct_a_Dyn, because the latter
    ''' multiplies by m_ua_HDB.
    ''' </summary>
    Protected Overrides Function Get_erfls_Dyn() As Boolean
        Dim unmin As Double
        Dim unmax As Double
        Dim DynD As Boolean
        Dim DynH As Boolean
        Get_erfls_Dyn = True


        ' m_ls and m_lsDyn are shared state; each trial value is written to m_ls before the
        ' resistances are recomputed.
        m_ls = m_d
        m_lsDyn = m_ls
        Get_ua()
        Get_VRd_ct_a_Dyn()
        ' The first trial accepts equality (<=), while the bisection below uses a strict <.
        DynH = (m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn <=
                Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn))


        If DynH Then
            PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")

        Else
            ' Second trial at the longest allowed length; if this fails, no shorter length can
            ' pass either.
            m_ls = Maxls_n_x_dm * m_d
            m_lsDyn = m_ls
            Get_ua()
            Get_VRd_ct_a_Dyn()

            ' The user is told only outside m_IsDataWritingBack; the function returns False in
            ' both modes.
            If m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn >
               Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn) Then
                Get_erfls_Dyn = False
                m_ErrorCode = 1020 'ls > max ls
                If Not m_IsDataWritingBack Then
                    OnRequesting(New ParameterRequest(Of OkRequest)("lsGreaterMaxls", 0,
                                                                    {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)}))
                End If

            Else

                ' Bisection bounds in mm between d and the maximum length. For d = 200 and
                ' Maxls_n_x_dm = 4, the first trial is 500, and about 16 halvings bring the 600 mm
                ' interval below 0.01.
                unmin = m_d
                unmax = Maxls_n_x_dm * m_d

                m_ls = (unmax - unmin) / 2 + unmin

                ' Each pass recomputes m_ua_HDB and the outer resistance for the current m_ls,
                ' then halves toward the shorter side when the check holds and toward the longer
                ' side when it fails.
                While Math.Abs(unmax - unmin) > 0.01
                    Get_ua()
                    Get_VRd_ct_a_Dyn()
                    DynD = (m_Beta_dynRed * m_VEddynMax / m_VRd_ct_a_Dyn <
                            Math.Min(0.9, 0.5 + 0.45 * m_Beta_dynRed * m_VEddynMin / m_VRd_ct_a_Dyn))


                    If DynD Then
                        unmax = m_ls
                        m_ls = m_ls - (m_ls - unmin) / 2
                    Else
                        unmin = m_ls
                        m_ls = (unmax - m_ls) / 2 + m_ls
                    End If

                End While


                ' The result is the last midpoint, within 0.01 mm of the boundary where the check
                ' starts to hold.
                m_lsDyn = m_ls

                m_erf_ua_Dyn = m_ua_HDB


                PlusRTF.OutText("ls,dyn = " & Format(m_lsDyn, "0.00") & " mm")

            End If

        End If

    End Function

    ''' <summary>
    ''' Sets m_Ka, the reduced dynamic factor and the outer dynamic resistance for the current m_ls.
    ''' For ls = 300 and d = 200, Ka = 1/1.15 ≈ 0.87.
    ''' </summary>
    Private Sub Get_VRd_ct_a_Dyn()
        m_Ka = Math.Max(1 / (1 + 0.1 * m_ls / m_d), 0.714)

        ' For ZUL in cases 4 and 7 the factor is 1.17·βdyn/(1+0.2·ls/d), floored at 1; for example
        ' ls = 1.5·d gives 0.9·βdyn. For any basis not listed, m_Beta_dynRed keeps its previous
        ' value.
        Select Case m_Basis_dyn
            Case QdynBasis.ZUL
                Select Case m_Fall
                    Case 4, 7
                        m_Beta_dynRed = Math.Max(1.17 * m_Beta_dynFak / (1 + 0.2 * m_ls / m_d), 1)
                    Case Else
                        m_Beta_dynRed = Math.Max(1.17 * m_Beta_dynFak / (1 + 0.15 * m_ls / m_d), 1)

                End Select
            Case QdynBasis.LEF_DIN1992_1_1
                m_Beta_dynRed = Math.Max(m_Beta_dynFak / (1 + 0.1 * m_ls / m_d), 1.1)
            Case QdynBasis.DIN_1045_1
                m_Beta_dynRed = m_Beta_dynFak
        End Select
        ' Resistance over the whole outer perimeter, not per unit length, so the dynamic ratios
        ' compare it with total forces.
        m_VRd_ct_a_Dyn = m_Ka *
                         m_vRd_ct_m *
                         m_ua_HDB
    End Sub


    'zugeschnitten auf typischen HDB-Fall
    'exakt ist m_min_roh_M = sqrt(m_min_roh_Mx * m_min_roh_My)

    Private Sub GetMinRohM()
        ' The factors are read from the case string. A case string not listed leaves Ax and Ay at
        ' 0, which makes the minimum ratio 0 and lets the check pass.
        Dim Ax As Double
        Dim Ay As Double
        ' ST.Fall is a string here, while the rest of the class branches on the integer m_Fall.
        Select Case ST.Fall
            Case "fall1", "fall5"
                Ax = 0.125
                Ay = 0.125
            Case "fall2"
                Ax = 0.25
                Ay = 0.125
            Case "fall3"
                Ax = 0.125
                Ay = 0.25
            Case "fall4"
                Ax = 0.5
                Ay = 0.5
            Case "fall6"
                Ax = 0.25
                Ay = 0.125
            Case "fall7"
                Ax = 0.5
                Ay = 0.5
            Case "fall8"
                Ax = 0.5
                Ay = 0.5
            Case "fall9"
                Ax = 0.125
                Ay = 0.25
            Case "fall11"
                Ax = 0.25
                Ay = 0.125
        End Select

        ' A·VEd·1.15/(450·d²)·100, rounded up to two decimals. With A = 0.125, VEd = 500000 and d
        ' = 200 this gives 0.399, so 0.40; with A = 0.5 it gives 1.60.
        m_min_roh_Mx = SellaVia.Math.MathPlus.RoundUp(Ax * m_VEd * 1.15 / (450 * m_d ^ 2) * 100, 2)
        m_min_roh_My = SellaVia.Math.MathPlus.RoundUp(Ay * m_VEd * 1.15 / (450 * m_d ^ 2) * 100, 2)

        ' Geometric mean of the two directions, e.g. sqrt(1.60·0.40) = 0.80.
        m_min_roh_M = Math.Sqrt(m_min_roh_Mx * m_min_roh_My)
    End Sub

    ''' <summary>
    ''' Returns True only when both m_roh and m_roh_crit reach the minimum from GetMinRohM. Every
    ''' shortfall returns False, so Calculation stops here.
    ''' </summary>
    Private Function RohGreaterEqualMinRoh() As Boolean
        Dim input_min_roh_M As Double
        Dim delta As Double
        GetMinRohM()

        ' Rounded to the two decimals a user would enter, with a 0.0001 tolerance, so an entered
        ' 0.40 passes against a computed 0.3993.
        input_min_roh_M = System.Math.Round(m_min_roh_M, 2)
        delta = 0.0001

        ' Error 100 is set up front if even the maximum ratio cannot reach the minimum, and an
        ' answer of Yes does not clear it.
        If input_min_roh_M > m_roh + delta Or input_min_roh_M > m_roh_crit + delta Then
            If input_min_roh_M > max_roh Then
                m_ErrorCode = 100
            End If
            Dim pr As New ParameterRequest(Of YesNoRequest)("RohGreaterEqualMinRoh", YesNoRequest.Yes)


            pr.Params.Add("min_roh_Mx", m_min_roh_Mx)
            pr.Params.Add("min_roh_My", m_min_roh_My)
            pr.Params.Add("min_roh_M", input_min_roh_M)
            pr.Params.Add("max_roh_M", max_roh)
            ' In data-write-back mode nobody can answer, so the check fails with error 100.
            If m_IsDataWritingBack Then
                m_ErrorCode = 100
                Return False
            Else
                OnRequesting(pr)
                ' Yes marks the run for repetition; No records error 100; any other answer only
                ' returns False.
                Select Case pr.Answer
                    Case YesNoRequest.Yes
                        m_IsRepeated = True
                        Return False
                    Case YesNoRequest.No
                        m_ErrorCode = 100
                        Return False
                    Case Else
                        Return False
                End Select
            End If

        Else
            Return True


        End If
    End Function

    ''' <summary>
    ''' Returns True when neither ratio exceeds the rounded maximum by more than 0.0001. Otherwise
    ''' it informs the user (outside write-back), sets error 1100 and returns False.
    ''' </summary>
    Private Function RohGreaterMaxRoh() As Boolean
        Dim input_max_roh As Double
        Dim delta As Double
        input_max_roh = Math.Round(max_roh, 2)
        delta = 0.0001

        ' Both the entered and the critical ratio are checked, since either feeds a resistance in
        ' Calculation.
        If input_max_roh < m_roh - delta Or input_max_roh < m_roh_crit - delta Then

            If Not m_IsDataWritingBack Then
                OnRequesting(New ParameterRequest(Of OkRequest)("RohGreaterMaxRoh", 0,
                                                                {New KeyValuePair(Of String, Double)("roh", m_roh),
                                                                 New KeyValuePair(Of String, Double)("maxRoh", input_max_roh)}))
            End If

            m_ErrorCode = 1100

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Offers the ways on when the slab needs reinforcement without anchors. Returns True only when
    ''' the user picks conventional shear reinforcement, or in write-back mode when that option is
    ''' allowed. Cancel returns False; the ratio and rail options set m_IsRepeated and also return
    ''' False.
    ''' </summary>
    Private Function CalculationOptionsDIN1045_1Request() As Boolean
        Dim HDBShearrail = New RequestOption("HDBShearrail", True)

        ' Conventional reinforcement is allowed only while the critical load stays within
        ' m_vRd_max_m.
        Dim VerstaerkShearReinforcement = New RequestOption("ShearReinforcement", m_vEdcrit_m <= m_vRd_max_m)

        Dim Cancel = New RequestOption("Cancel", True)

        Dim max_rohText As RequestOption

        ' The ratio option uses the DIN limit when it suffices, otherwise the larger H525 limit,
        ' and is enabled only if m_erf_roh fits under it.
        If m_erf_roh <= max_rohDIN Then
            max_rohText = New RequestOption("max_rohDIN", m_erf_roh <= max_rohDIN)
        Else
            max_rohText = New RequestOption("max_rohH525", m_erf_roh <= max_rohH525)
        End If

        max_rohText.Params.Add("erf_roh", m_erf_roh)

        Dim DefaultOption As IRequestOption = max_rohText

        ' A disabled ratio option cannot be the default, so the rail option is preselected
        ' instead.
        If Not max_rohText.Enabled Then
            DefaultOption = HDBShearrail
        End If

        Dim options = New OptionsRequest("CalculationOptionsDIN1045_1", DefaultOption)

        options.Options.Add(max_rohText)
        options.Options.Add(HDBShearrail)
        options.Options.Add(VerstaerkShearReinforcement)
        options.Options.Add(Cancel)

        ' In write-back mode with conventional reinforcement not allowed, the request is still
        ' raised, so the handler's answer decides.
        If Me.m_IsDataWritingBack AndAlso VerstaerkShearReinforcement.Enabled Then
            Return True
        Else
            OnRequesting(options)
            ' Options are compared by reference, so the answer must be one of the four instances
            ' added above.
            If options.Answer Is Cancel Then
                Return False
            ElseIf options.Answer Is max_rohText Or options.Answer Is HDBShearrail Then
                m_IsRepeated = True
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets the largest tangential anchor distances inside (zulElemabst) and outside
    ''' (zulElemabst_Aussen and m_S_tang_Max_Outside). Calculation calls it before
    ''' StudrailPosition.Create, which reads zulElemabst.
    ''' </summary>
    Protected Overrides Sub SetDistanceLimits()
        ' The thickness-based rule applies only to prefabricated slabs with a bond proof that is
        ' not LatticeGridersOnly, outside cases 1 and 5.
        If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab And
               (m_BondProof IsNot Nothing AndAlso m_BondProof.BoundProofType <> SOLRITO.Project.EBondProofTypes.LatticeGridersOnly) And
               (m_Fall <> 1 And m_Fall <> 5) Then
            ' h up to 300 gives 2·h, up to 600 gives 600, and above that h itself. For example, h
            ' = 250 and d = 210 give inner min(500, 357) = 357 and outer min(500, 735) = 500.
            Select Case m_h

                Case <= 300
                    zulElemabst = 2 * m_h
                    m_S_tang_Max_Outside = 2 * m_h
                    zulElemabst_Aussen = 2 * m_h
                Case <= 600
                    zulElemabst = 600
                    m_S_tang_Max_Outside = 600
                    zulElemabst_Aussen = 600
                Case Else
                    zulElemabst = h
                    m_S_tang_Max_Outside = h
                    zulElemabst_Aussen = h
            End Select
            zulElemabst = Math.Min(zulElemabst, 1.7 * m_d)
            m_S_tang_Max_Outside = Math.Min(m_S_tang_Max_Outside, 3.5 * m_d)
            zulElemabst_Aussen = Math.Min(zulElemabst_Aussen, 3.5 * m_d)
        Else
            ' Without the slab rule the limits depend only on d: 1.7·d inside and 3.5·d outside.
            zulElemabst = 1.7 * m_d
            m_S_tang_Max_Outside = 3.5 * m_d
            zulElemabst_Aussen = 3.5 * m_d
        End If

    End Sub
    ''' <summary>
    ''' Main run. It checks the ratios, derives resistances, then branches into conventional rows or
    ''' anchors; anchors lead to count, length, rail layout, optional seismic and bond checks, and
    ''' types. Each failure sets m_ErrorCode and leaves with Exit Sub, so later result fields keep
    ''' whatever earlier steps wrote.
    ''' </summary>
    Protected Overrides Sub Calculation()
        Dim IsVBladeColumn As Boolean

        Dim IsOk As Boolean = True

        ' Nothing below runs unless both ratio checks pass; their error codes and m_IsRepeated
        ' then stand as the result.
        If RohGreaterEqualMinRoh() Then
            If RohGreaterMaxRoh() Then
                If m_fck <= 50 Then
                    ' Tensile strength for the bond proof, rounded to 0.1. For fck 60 it is
                    ' 1.484·ln(7.8) ≈ 3.05, so 3.0 (or 3.1 depending on rounding).
                    m_fctk_005 = System.Math.Round(0.21 * m_fck ^ (2 / 3), 1)
                Else
                    m_fctk_005 = System.Math.Round(1.484 * Math.Log(1 + (m_fck + 8) / 10), 1)
                End If
                If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                    m_select24 = False
                    m_select25 = False
                End If
                VARIABLE.D = m_A
                VARIABLE.B = m_B
                ' Without an entered ratio, the entered value takes the critical one, so both
                ' resistances below are the same.
                If Not m_WithImputRoh_a Then m_roh = m_roh_crit
                Me.m_ConstructiveDIN4149 = False
                Me.m_HDBcompleteAs2er3er = False
                Me.m_ErrorCode = 0
                m_Is_As_necessary = True
                m_BondProofValuesList.Clear()
                ' Case numbers map to perimeter groups; any case not listed leaves m_PerimeterType
                ' as it was.
                Select Case m_Fall
                    Case 1, 5
                        m_PerimeterType = PerimeterType.group1
                    Case 2, 3, 6
                        m_PerimeterType = PerimeterType.group2
                    Case 4, 7
                        m_PerimeterType = PerimeterType.group4
                    Case 8
                        m_PerimeterType = PerimeterType.group8
                    Case 9
                        m_PerimeterType = PerimeterType.group16
                End Select

                IsVBladeColumn = IsBladeColumn()

                ' Size factor 1 + sqrt(200/d), capped at 2: d = 400 gives 1.707, and any d up to
                ' 200 gives 2.
                m_kappa = 1 + Math.Sqrt(200 / m_d)
                If m_kappa > 2 Then m_kappa = 2
                m_fyd = m_fyk / m_GAMMA_S


                ' Capping happens before the resistances, so a ratio above max_roh cannot raise
                ' them.
                m_roh_crit = Math.Min(max_roh, m_roh_crit)
                m_roh = Math.Min(max_roh, m_roh)

                ' Resistance per unit length. With ratio 1.0, fck 30, κ 1.707, d 400 and no axial
                ' stress: 0.14·1.707·30^(1/3)·400 ≈ 297 N/mm.
                m_vRd_ct_m_crit = (0.14 * m_n1 * m_kappa * (m_roh_crit * m_fck) ^ (1 / 3) - 0.12 * m_SIGMA_cp) * m_d
                m_vRd_ct_m = (0.14 * m_n1 * m_kappa * (m_roh * m_fck) ^ (1 / 3) - 0.12 * m_SIGMA_cp) * m_d


                Get_VRdct()

                ' With anchors the limit is 1.9 times the critical resistance, or 1.5 times with
                ' the seismic option; conventional reinforcement uses 1.5.
                m_vRd_max_m = 1.5 * m_vRd_ct_m_crit

                If m_DIN4149 Then
                    m_PreFactorVRdmax = 1.5
                Else
                    m_PreFactorVRdmax = 1.9
                End If

                ' Total force limit over the whole critical perimeter, compared with
                ' m_VEd_BetaFak.
                m_VRd_max_HDB = m_PreFactorVRdmax * m_vRd_ct_m_crit * m_ucrit

                ' m_Beta_dyn is a percentage, like m_BETA. The two values below feed the dynamic
                ' checks and are recomputed on read by DynUCritValue1/2.
                m_Beta_dynFak = 1 + m_Beta_dyn / 100
                m_VEddynMax_Vrdct = System.Math.Abs(m_Beta_dynFak * m_VEddynMax) / Math.Abs(m_vRd_ct_m_crit * m_ucrit)
                m_LimitDynSigmaMin_fcdflat = Math.Min(0.9, 0.5 + 0.45 * Math.Abs(m_Beta_dynFak * m_VEddynMin) / Math.Abs(m_vRd_ct_m_crit * m_ucrit))

                ' Reinforcement is needed when the static load exceeds the critical resistance,
                ' when any dynamic load is present (ratio above 0.0001), or when the seismic
                ' option is on; otherwise only m_Is_As_necessary is cleared.
                If m_vEdcrit_m > m_vRd_ct_m_crit Or m_VEddynMax_Vrdct > 0.0001 Or m_DIN4149 Then

                    ' The second arm is Case IsOk, the local set to True, so it runs when
                    ' m_WithHDB is True.
                    Select Case m_WithHDB

                        Case False


                            ' Slabs thinner than 200 stop with error 30 in both modes; only the
                            ' message depends on write-back.
                            If m_h < 200 Then
                                m_ErrorCode = 30
                                If m_IsDataWritingBack Then
                                    Exit Sub
                                Else
                                    OnRequesting(New OkSimpleRequest("MinimumThicknessDIN1045_1"))
                                End If
                                Exit Sub
                            Else

                                ' Inverse of the resistance formula: the ratio that makes it equal
                                ' to the load. For v = 350, κ 1.707, d 400 and fck 30:
                                ' (350/95.6)³/30 ≈ 1.64.
                                m_erf_roh = SellaVia.Math.MathPlus.RoundUp((m_vEdcrit_m / (0.14 * m_kappa * m_d)) ^ 3 / m_fck, 2)
                            End If

                            ' Above m_vRd_max_m, a load beyond even the anchor limit ends the run.
                            ' A required ratio beyond the H525 limit leads to the rail question;
                            ' otherwise the option dialog decides.
                            If m_vEdcrit_m > m_vRd_max_m Then
                                m_ErrorCode = 10

                                ' Exceeding the anchor limit too means no reinforcement choice
                                ' helps, so the run ends with error 10.
                                If m_VEd_BetaFak > m_VRd_max_HDB Then
                                    If m_IsDataWritingBack Then
                                        Exit Sub
                                    End If
                                    OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                                    Exit Sub
                                End If

                                ' The question's answer only sets m_IsRepeated; in write-back mode
                                ' it is forced False. The run stops either way.
                                If m_erf_roh > max_rohH525 Then
                                    If Not m_IsDataWritingBack Then
                                        Dim pr As New ParameterRequest(Of YesNoRequest)("VEdGreaterVRdmaxUseHDBShearrail", 0)
                                        OnRequesting(pr)
                                        m_IsRepeated = pr.Answer = YesNoRequest.Yes
                                        Exit Sub
                                    End If
                                    m_IsRepeated = False
                                    Exit Sub
                                End If

                                ' Only the conventional-reinforcement choice continues; error 10
                                ' or 20 is then cleared so the row design starts from 0.
                                If Not CalculationOptionsDIN1045_1Request() Then
                                    Exit Sub
                                Else
                                    m_ErrorCode = 0

                                End If
                            Else
                                ' The load is within m_vRd_max_m, yet the user still chooses how
                                ' to reinforce.
                                m_ErrorCode = 20

                                If Not CalculationOptionsDIN1045_1Request() Then
                                    Exit Sub
                                Else
                                    m_ErrorCode = 0

                                End If
                            End If


                        Case IsOk
                            If m_VEd_BetaFak > m_VRd_max_HDB Then
                                m_ErrorCode = 10

                                ' Ratio that would lift m_VRd_max_HDB to the load: the inverse of
                                ' prefactor·0.14·κ·(ρ·fck)^(1/3)·d·ucrit, rounded up.
                                m_erf_roh = SellaVia.Math.MathPlus.RoundUp(((m_VEd_BetaFak / (m_PreFactorVRdmax * 0.14 * m_kappa * m_ucrit * m_d)) ^ 3 / m_fck), 2)

                                ' Parsed as (fits AndAlso request) OrElse write-back, so
                                ' VEdGreaterVRdmaxIncreaseRohRequest is asked only when the ratio
                                ' fits. The error message appears when the ratio is too high or
                                ' the request returns False; the run stops in every case.
                                If m_erf_roh <= max_roh AndAlso VEdGreaterVRdmaxIncreaseRohRequest() OrElse
                                    m_IsDataWritingBack Then
                                    Exit Sub
                                Else
                                    OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                                    Exit Sub
                                End If

                            End If

                    End Select

                    ' κs = 0.7 + 0.3·(d − 400)/400 clamped to 0.7..1: d = 600 gives 0.85. It must
                    ' be set before Get_un_DIN1045_1, which divides by it.
                    m_kappaS = 0.7 + 0.3 * (m_d - 400) / 400 'kap,s = 0,7+0,3*(d-400)/400 (siehe 422, kap,s≥0,7)
                    If m_kappaS < 0.7 Then m_kappaS = 0.7
                    If m_kappaS > 1 Then m_kappaS = 1


                    m_nU = 0

                    'DIN4149  max 8 Anker

                    If Not m_WithHDB Then


                        ' Rows are added one by one until the outer load per length falls to the
                        ' outer resistance; the growing outer perimeter and the floor of 0.714 on
                        ' the resistance factor bring that about.
                        Do
                            m_nU = m_nU + 1

                            Get_un_DIN1045_1(m_nU, False)
                        Loop Until m_vEdia(m_nU) <= m_VRd_ct_a(m_nU)
                        m_OuterPerimeterType = m_TempPerimeterType

                        ' At least two rows are produced: when one row suffices, a second row with
                        ' only the minimum area is added.
                        If m_nU = 1 Then
                            Get_un_DIN1045_1(2, True)
                            m_nU = 2
                        End If

                        ' For prefabricated slabs the bond proof runs on the conventional result,
                        ' and any error it sets ends the run.
                        If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                            BondProofCalculation()
                            If m_ErrorCode <> 0 Then
                                Exit Sub
                            End If
                        End If


                    Else

                        ' The dynamic load alone needs only constructive reinforcement. The notice
                        ' carries code 170, which is cleared again so the run continues.
                        If m_vEdcrit_m <= m_vRd_ct_m_crit And
                             m_VEddynMax > 0.001 And
                             m_VEddynMax_Vrdct <= m_LimitDynSigmaMin_fcdflat Then
                            m_ErrorCode = 170
                            If Not m_IsDataWritingBack Then
                                OnRequesting(New OkSimpleRequest("DynamicStructuralReinforcement"))
                            End If

                            m_ErrorCode = 0
                        End If


                        ' Me.IsOk is the class member; the local IsOk above stays True.
                        If Not Get_erfls() Then
                            Me.IsOk = False
                            Exit Sub
                        End If

                        ' Seismic design needs anchors out to 3.5·h, the same distance whose
                        ' perimeter Get_AsDIN4149 and vorhRohDIN4149 use.
                        If m_DIN4149 Then
                            If m_ls < 3.5 * m_h Then m_ls = 3.5 * m_h

                        End If

                        ' Without an override, ν rises linearly from 1 at d = 200 to 1.6 at d =
                        ' 800: d = 500 gives 1.3.
                        If PLUS.active And Not PLUS.DIN1045_1.EtaAuto Then
                            m_nue = PLUS.DIN1045_1.EtaValue
                        Else
                            If m_d <= 200 Then
                                m_nue = 1
                            ElseIf m_d <= 800 Then
                                m_nue = 1 + 0.6 * (m_d - 200) / (600)
                            Else
                                m_nue = 1.6
                            End If
                        End If

                        ' Largest of static, peak dynamic and fatigue-range demand. With ν 1.3 and
                        ' fyd 434.8, 600000 N needs 1794 mm², while a range of 100000 N over
                        ' 70/1.15 ≈ 60.9 needs 2136 mm² and governs.
                        m_AsC = Math.Max(m_VEd_BetaFak * m_nue / m_fyd, Math.Max(m_Beta_dynFak * m_VEddynMax * m_nue / m_fyd, m_Beta_dynFak * (m_VEddynMax - m_VEddynMin) / (70 / m_GAMMA_S) * m_nue))
                        Get_Stud_ha_ld()
                        ' AV.ErrorNr comes from Get_Stud_ha_ld; any positive value ends the run
                        ' with error 1000.
                        If AV.ErrorNr > 0 Then
                            m_ErrorCode = 1000
                            Exit Sub
                        End If

                        If m_DIN4149 Then

                            ' Runs after m_AsC is known, because it may raise m_AsC to the seismic
                            ' two-anchor area.
                            Get_AsDIN4149()
                        End If

                        m_max_nStud = 8
                        m_ThreeStudC_accept = False
                        ' Bar counts per diameter, rounded up: 1794 mm² needs 23 bars of 10 mm
                        ' (78.5 mm² each) or 12 bars of 14 mm.
                        m_nds10 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 10 ^ 2))
                        m_nds12 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 12 ^ 2))
                        m_nds14 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 14 ^ 2))
                        m_nds16 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 16 ^ 2))
                        m_nds18 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 18 ^ 2))
                        m_nds20 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 20 ^ 2))
                        m_nds25 = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 25 ^ 2))

                        'nStud berechnen

                        Select Case m_HDBArt
                            Case EnumDictionary.eHDBArt.HDB2er3er
                                ' Anchors along the rail for HDB2er3er: ls = 450 with ld = 150
                                ' gives ceil(3.5) = 4.
                                m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5)

                            Case EnumDictionary.eHDBArt.HDBcomplete

                                ' A complete rail needing at most three anchors is laid out as
                                ' 2er3er and flagged, unless the PLUS settings demand the complete
                                ' formula.
                                If SellaVia.Math.MathPlus.RoundUp(m_ls / m_ld + 0.5) <= 3 Then
                                    ' PLUS Design
                                    If PLUS.active And Not PLUS.HDBcompleteAs2er3er Then
                                        m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                                    Else
                                        m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5)
                                        m_HDBcompleteAs2er3er = True
                                    End If

                                Else
                                    ' ls = 450 with d = 200 gives ceil((2.25 − 1)/0.75 + 2) =
                                    ' ceil(3.67) = 4.
                                    m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                                End If

                            Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                m_nStud = SellaVia.Math.MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)

                        End Select

                        ' A rail always has at least two anchors.
                        If m_nStud < 2 Then
                            m_nStud = 2

                        End If

                        ' A three-stud end adds one anchor to the count.
                        Get_Is3Stud()
                        If m_Is3Stud Then
                            m_nStud = m_nStud + 1
                        End If


                        ' Above three anchors the 2er3er layout no longer applies to a complete
                        ' rail.
                        If m_nStud > 3 And m_HDBcompleteAs2er3er Then m_HDBcompleteAs2er3er = False


                        ' More than 8 anchors or a length beyond the maximum ends the run with
                        ' Me.IsOk False. Only an HDB2er3er rail within the length limit offers the
                        ' user a repeat, which clears the error.
                        If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_d Then
                            m_ErrorCode = 1020

                            If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er And m_ls <= Maxls_n_x_dm * m_d AndAlso
                               Not m_IsDataWritingBack Then

                                Dim pr As New ParameterRequest(Of YesNoRequest)("LengthHDB2er3erGreaterN_x_dm", 0,
                                                                                {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)})
                                OnRequesting(pr)

                                If pr.Answer = YesNoRequest.Yes Then
                                    m_ErrorCode = 0
                                    m_IsRepeated = True
                                End If

                            End If
                            Me.IsOk = False
                            Exit Sub
                        End If


                        Dim anordIn As Integer

                        ' Length actually covered by the anchors, which can exceed ls. With a
                        ' three-stud end, one anchor does not add to the length.
                        If Not m_Is3Stud Then

                            Select Case m_HDBArt
                                Case EnumDictionary.eHDBArt.HDB2er3er
                                    ' (nStud − 0.5)·ld: 4 anchors at ld = 150 cover 525.
                                    m_lsExisting = (0.5 + m_nStud - 1) * m_ld
                                Case EnumDictionary.eHDBArt.HDBcomplete
                                    If m_HDBcompleteAs2er3er Then
                                        m_lsExisting = (0.5 + m_nStud - 1) * m_ld
                                    Else
                                        ' ((nStud − 2)·0.75 + 1)·d: 4 anchors at d = 200 cover
                                        ' 500, which is at least ls = 450.
                                        m_lsExisting = ((m_nStud - 2) * 0.75 + 1) * m_d
                                    End If
                                Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                    m_lsExisting = ((m_nStud - 2) * 0.75 + 1) * m_d
                            End Select
                        Else
                            Select Case m_HDBArt
                                Case EnumDictionary.eHDBArt.HDB2er3er
                                    m_lsExisting = (0.5 + m_nStud - 2) * m_ld
                                Case EnumDictionary.eHDBArt.HDBcomplete
                                    If m_HDBcompleteAs2er3er Then
                                        m_lsExisting = (0.5 + m_nStud - 2) * m_ld
                                    Else
                                        m_lsExisting = ((m_nStud - 3) * 0.75 + 1) * m_d
                                    End If
                                Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                    m_lsExisting = ((m_nStud - 3) * 0.75 + 1) * m_d

                            End Select
                        End If

                        ' The arrangement is saved so each later Get_Typ retry starts from the
                        ' same m_anord.
                        anordIn = m_anord

                        ' All further steps need a position generator; without one the run ends
                        ' here with no type or provided area.
                        If StudrailPosition IsNot Nothing Then
                            ' Prefabricated slabs whose bond proof forbids intermediate rails
                            ' allow up to four diagonals; this is set back to 2 before the
                            ' successful return.
                            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then
                                If m_BondProof IsNot Nothing AndAlso
                                        Not m_BondProof.IntermediaRailsAllow Then
                                    StudrailPosition.MaxDiagonalsCount = 4
                                Else
                                    StudrailPosition.MaxDiagonalsCount = 2
                                End If
                            Else
                                StudrailPosition.MaxDiagonalsCount = 2
                            End If
                            SetDistanceLimits()
                            ' Positions are created for the covered length plus 50 under the inner
                            ' distance limit just set by SetDistanceLimits.
                            StudrailPosition.Create(m_Combination, m_lsExisting + 50, zulElemabst)


                            Get_Typ()


                            ' m_dA below 1 means Get_Typ found no diameter; one more try is made
                            ' that allows three studs in C.
                            If m_dA < 1 Then
                                m_ThreeStudC_accept = True
                                m_anord = anordIn
                                Get_Typ()
                            End If
                            'Überprüfung kleinster einbaubarer Abstand
                            If m_Small_Interval And Me.Elementteilung = 2 Then
                                ' Anchor count from the half-d spacing: ls = 450 and d = 200 give
                                ' ceil(2.5) + 3 = 6, covering (1 + 1.5)·200 = 500.
                                m_nStud = CInt(Math.Max(SellaVia.Math.MathPlus.RoundUp((m_ls - m_d) / (0.5 * m_d)) + 3, 3))
                                m_lsExisting = (1 + (m_nStud - 3) * 0.5) * m_d

                                m_anord = anordIn
                                Get_Typ()
                                ' Without a three-stud end, the extra anchor counted above is
                                ' removed again.
                                If Not m_Is3Stud Then m_nStud = m_nStud - 1

                            End If

                            ' Type names are computed so the bond proof has the current selection,
                            ' then the three type strings are emptied; they are set again after
                            ' the bond proof.
                            If m_SlabTyp = EnumDictionary.eSlabTyp.PrefabricatedSlab Then

                                Select Case m_HDBArt
                                    Case EnumDictionary.eHDBArt.HDB2er3er
                                        Get_Typ_Name()
                                    Case EnumDictionary.eHDBArt.HDBcomplete
                                        If m_HDBcompleteAs2er3er Then
                                            Get_Typ_Name()
                                        Else
                                            Get_Typ_Name_complete()
                                        End If

                                    Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                                        Get_Typ_Name_complete()

                                End Select

                                m_typ = ""
                                m_typinnen = ""
                                m_typaussen = ""
                                ' Inside the anchor branch m_WithHDB is True, so this runs the
                                ' bond proof only when a diameter was found.
                                If m_dA <> 0 Or Not Me.m_WithHDB Then
                                    BondProofCalculation()
                                End If
                                If m_ErrorCode <> 0 Then
                                    Exit Sub
                                End If
                            End If


                            ' Two bars per element with one row, otherwise three. For 10 elements
                            ' of 14 mm with fyd 434.8 and ν 1.3: 2·153.9·434.8·10/1.3 ≈ 1.03·10⁶
                            ' N, with 3079 mm² provided.
                            If Elementteilung = 1 Then
                                m_VRd_sy = 2 * PI / 4 * Me.m_dA ^ 2 * m_fyd * m_Elementanzahl / Me.m_nue
                                m_vorhAsC = 2 * PI / 4 * Me.m_dA ^ 2 * m_Elementanzahl
                            Else
                                m_VRd_sy = 3 * PI / 4 * Me.m_dA ^ 2 * m_fyd * m_Elementanzahl / m_nue
                                m_vorhAsC = 3 * PI / 4 * Me.m_dA ^ 2 * m_Elementanzahl
                            End If

                            ' Required values are taken from the current state, right before the
                            ' layout is judged.
                            m_erf_ua_HDB = m_ua_HDB
                            m_erf_ls = m_ls

                            ' Missing diameter (error 40) and too-wide inner spacing (error 50)
                            ' end the run. Too-wide outer spacing lets the user accept it;
                            ' declining calls Clear and then sets error 160, so the code survives
                            ' the reset.
                            If m_dA < 1 Then

                                m_ErrorCode = 40
                                If Not m_IsDataWritingBack Then
                                    OnRequesting(New OkSimpleRequest("MoreCombinations"))
                                End If
                                Exit Sub
                            ElseIf Bemess.ElemabstD > zulElemabst Then
                                m_ErrorCode = 50
                                If Not m_IsDataWritingBack Then
                                    OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                                End If
                                Exit Sub
                            Else
                                ' In write-back mode a too-wide outer spacing is accepted silently
                                ' with error 0.
                                If Bemess.ElemabstDaus > zulElemabst_Aussen Then
                                    m_ErrorCode = 160
                                    If Not m_IsDataWritingBack Then
                                        Dim pr As New ParameterRequest(Of YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge", 0,
                                                                                        {New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                                                                                         New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen)})
                                        OnRequesting(pr)
                                        If pr.Answer = YesNoRequest.Yes Then
                                            m_ErrorCode = 0
                                        Else

                                            ' Clear wipes every computed row and flag, so the
                                            ' caller sees only error 160.
                                            Clear()
                                            m_ErrorCode = 160

                                            Exit Sub
                                        End If
                                    Else
                                        m_ErrorCode = 0
                                    End If


                                End If
                                ' m_SK is only ever set to True here; it is not reset in this
                                ' method.
                                If AV.IsSpecialHa(m_dA) Then m_SK = True

                                Select Case m_HDBArt

                                    Case EnumDictionary.eHDBArt.HDB2er3er
                                        Get_Typ_Name()
                                    Case EnumDictionary.eHDBArt.HDBcomplete
                                        If m_HDBcompleteAs2er3er Then
                                            Get_Typ_Name()
                                        Else
                                            Get_Typ_Name_complete()
                                        End If

                                    Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32

                                        Get_Typ_Name_complete()

                                End Select


                                ' Secondary rails are counted only when accepted, with two bars
                                ' per element and more than three anchors; otherwise the count is
                                ' 0.
                                If m_Accept_Secoundary And (Elementteilung = 2) And (m_nStud > 3) Then

                                    Select Case m_Fall

                                        Case 1, 2, 3, 4, 8, 9
                                            ' Half the element count per corner share, rounded up:
                                            ' 12 elements with m_nSecCorner = 2 give 3. Case
                                            ' numbers not listed leave the previous value.
                                            m_nSecoundary = SellaVia.Math.MathPlus.RoundUp(Of Integer)(0.5 * m_Elementanzahl / m_nSecCorner)
                                            'Aufteilung Längsträger für Eckstanz 

                                        Case 5
                                            m_nSecoundary = 1
                                        Case 6, 7
                                            m_nSecoundary = 1
                                    End Select

                                Else
                                    m_nSecoundary = 0
                                End If

                                Get_vorhua()


                                ' Restores the default diagonal count, which may have been raised
                                ' to 4 above, before the successful return.
                                StudrailPosition.MaxDiagonalsCount = 2
                                Exit Sub
                            End If
                        End If
                    End If

                Else
                    m_Is_As_necessary = False

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The critical perimeter lies at 1.5·d, e.g. 300 for d = 200, matching m_ucrit_fac from the
    ''' constructor.
    ''' </summary>
    Public Overrides Sub Refresh()

        If PerimeterCalculation IsNot Nothing Then
            PerimeterCalculation.SetUcritPerimeter(1.5 * m_d)
        End If

    End Sub

    ''' <summary>
    ''' Asks the user about the load-increase factor, with a message that depends on whether a
    ''' continuous perimeter is possible; the answer is not read here.
    ''' </summary>
    Public Overrides Sub BladeColumnRequest()

        ' For a blade column the factor is 40, except 35 for case 1 (20 when both sides are
        ' blade-like) and 50 for cases 2, 3 and 9.
        If m_aIsBladeColumn Or m_bIsBladeColumn Then
            Dim VLoadIncrease As Double = 40

            Select Case m_Fall

                Case 1
                    VLoadIncrease = 35
                    If m_aIsBladeColumn And m_bIsBladeColumn Then
                        VLoadIncrease = 20
                    End If
                Case 2, 3, 9
                    VLoadIncrease = 50

            End Select
            Dim pr As New ParameterRequest(Of YesNoRequest)("ContinuousPerimeterIsNotPossible", 0)

            pr.Params.Add("LoadIncreaseFactor", VLoadIncrease)
            OnRequesting(pr)

        Else

            ' Without a blade column the factor comes from GetLoadIncrease for the current case.
            Dim VLoadIncrease As Double = GetLoadIncrease(m_Fall)

            Dim pr As New ParameterRequest(Of YesNoRequest)("ContinuousPerimeterIsPossible", 0)

            pr.Params.Add("LoadIncreaseFactor", VLoadIncrease)
            OnRequesting(pr)

        End If
    End Sub


    ''' <summary>
    ''' Builds m_BondProofValuesList with one entry per position along the rail and repeats until
    ''' HDBBondProofOk accepts or an entry fails. It may change m_dA, m_Elementanzahl, the rail
    ''' positions and m_BondProof.BoundProofType, and it sets the bond perimeters on success.
    ''' </summary>
    Private Sub BondProofCalculation()
        Dim save_du As Double
        Dim ny As Double
        ' Without a bond proof object there is nothing to prove (as in GetBondProofValues).
        If m_BondProof Is Nothing Then Return
        ' m_dui is saved here and restored at the end, so the proof leaves it as it found it.
        save_du = m_dui


        m_VEd_BetaFak_BondProof = m_VEd_BetaFak

        ' Cases not listed use m_VEd_BetaFak without a lower bound.
        Select Case m_Fall

            Case 2, 3, 6, 9
                If m_VEd_BetaFak_BondProof < m_VEd * 1.4 Then
                    m_VEd_BetaFak_BondProof = m_VEd * 1.4
                End If

            Case 4, 7, 8
                If m_VEd_BetaFak_BondProof < m_VEd * 1.5 Then
                    m_VEd_BetaFak_BondProof = m_VEd * 1.5
                End If

        End Select


        ' Distance from the column at which the bond resistance alone carries the load; every
        ' position list ends at or beyond it.
        Dim lubetondecke As Double = GetLengthWithBondProofReinforcement()

        ' This writes to the shared BondProof object, so the LatticeGridersOnly type persists into
        ' later runs and SetDistanceLimits.
        If Not m_WithHDB Then
            'ZT nicht erforderlich
            m_BondProof.BoundProofType = SOLRITO.Project.EBondProofTypes.LatticeGridersOnly
        End If

        ' Anchors covering more than 1.5·d are checked position by position; a shorter rail gets
        ' the single-position check in the Else branch.
        If m_lsExisting > 1.5 * m_d Then
            'Randanker
            Dim laengstraeger() As Double = {m_l1, m_l2, m_l3, m_l4, m_l5, m_l6, m_l7, m_l8, m_l9, m_l10, m_l11, m_l12}
            ' Finds the 1-based index at which the running sum of the spacings m_l1..m_l12 is
            ' closest to d. With spacings 100, 150, 150 and d = 200, the sums are 100, 250, 400,
            ' so index 2 is chosen.
            Dim citime_1 As Integer = 1
            Dim ve As Double = laengstraeger(0)
            Dim vod As Double = m_d - laengstraeger(0)

            Dim vad As Double
            Dim citime_3 As Integer
            For citime_2 = 1 To laengstraeger.GetUpperBound(0)
                ve += laengstraeger(citime_2)
                vad = System.Math.Abs(m_d - ve)
                If vad < vod Then
                    citime_1 = citime_2 + 1
                    vod = vad
                End If
            Next

            Dim OK As Boolean

            ' Each pass rebuilds the list from scratch, so changes HDBBondProofOk made to m_dA or
            ' m_Elementanzahl apply to all entries. The loop ends when the proof is accepted or
            ' when IsOk has become False.
            Do
                OK = False
                m_BondProofValuesList.Clear()
                ve = 0
                For citime_3 = 0 To citime_1 - 2
                    ve += laengstraeger(citime_3)
                Next
                ' m_nStud is at most 8 here (Calculation stops above that), so citime_3 + 1 stays
                ' within the twelve spacings.
                For citime_3 = citime_1 - 1 To m_nStud - 1

                    ve += laengstraeger(citime_3)
                    ' Width of each position is the mean of its own and the next spacing; the last
                    ' anchor uses its own spacing.
                    If citime_3 < m_nStud - 1 Then
                        ny = (laengstraeger(citime_3) + laengstraeger(citime_3 + 1)) / 2
                    Else
                        ny = laengstraeger(citime_3)
                    End If
                    ' The first anchor position at or beyond lubetondecke is replaced by
                    ' lubetondecke itself, so the proof is checked exactly at that distance.
                    If lubetondecke <= ve And Not OK Then
                        m_BondProofValuesList.Add(
                            GetBondProofValues(True, lubetondecke, ny))
                        OK = True
                    Else
                        m_BondProofValuesList.Add(
                            GetBondProofValues(True, ve, ny))

                    End If
                Next
                ' One more position one width beyond the last anchor is added as a non-anchor
                ' entry if it still lies short of lubetondecke.
                ve += ny

                If ve < lubetondecke Then 'lent den zweiten Längstäger nur einmal aus, falls die Stabgrenze nicht erreicht ist
                    m_BondProofValuesList.Add(
                        GetBondProofValues(False, ve, ny))
                End If

                ' If no anchor reached lubetondecke, it is added at the end as a non-anchor
                ' position.
                If Not OK Then  'lent den zweiten Längstäger nur einmal aus, falls die Stabgrenze nicht erreicht ist
                    m_BondProofValuesList.Add(
                        GetBondProofValues(False, lubetondecke, ny))
                    OK = True
                End If
            Loop Until HDBBondProofOk() Or Not IsOk

        Else
            'Einfeldträger
            If lubetondecke > 1.5 * m_d Then
                'lubeton ist größer lsexist
                m_BondProofValuesList.Add(
                    GetBondProofValues(False, 1.5 * m_d, 0.75 * m_d))

            End If
            ' The single-position case always checks at lubetondecke with width 0.75·d, after the
            ' check at 1.5·d when lubetondecke lies further out.
            m_BondProofValuesList.Add(
                GetBondProofValues(False, lubetondecke, 0.75 * m_d))


        End If

        ' Failure marks the proof unsuccessful. Error 210 gets its own message, with showHDBInfo 1
        ' only for LatticeGridersOnly when anchors are used; any other code gets the generic
        ' message; both are shown only outside write-back.
        If Not IsOk Then
            m_BoundProofIsSuccess = False
            Select Case m_ErrorCode
                Case 210
                    Dim pr = New ParameterRequest(Of OkRequest)("BondProofLatticeGriderDistanceToSmall", 0)

                    ' And evaluates both sides here, which works because m_BondProof is known to
                    ' be set at this point.
                    If m_BondProof.BoundProofType = SOLRITO.Project.EBondProofTypes.LatticeGridersOnly And Me.m_WithHDB Then
                        pr.Params.Add("showHDBInfo", 1.0)
                    Else
                        pr.Params.Add("showHDBInfo", 0.0)
                    End If


                    If Not Me.m_IsDataWritingBack Then
                        OnRequesting(pr)
                    End If

                Case Else
                    Dim pr = New ParameterRequest(Of OkRequest)("BondProofFailed", 0)

                    If Not Me.m_IsDataWritingBack Then
                        OnRequesting(pr)
                    End If
            End Select


        ElseIf Me.m_BondProofValuesList.Count > 0 Then

            ' On success the last entry's lu sets the uGTS perimeter, and uGTSi is m_l without
            ' lattice girders or 0.625·d otherwise. Count is above 0 in this branch, so the Max
            ' only guards the index.
            With Me.m_BondProofValuesList(System.Math.Max(0, Me.m_BondProofValuesList.Count - 1))
                If PerimeterCalculation IsNot Nothing Then
                    PerimeterCalculationSetUiPerimeter("uGTS", .lu.Value(SellaVia.Measurement.Linear.mm))
                    If m_BondProof.BoundProofType = SOLRITO.Project.EBondProofTypes.HdbWithoutLatticeGriders Then
                        PerimeterCalculationSetUiPerimeter("uGTSi", m_l)
                    Else
                        PerimeterCalculationSetUiPerimeter("uGTSi", 0.625 * m_d)
                    End If
                End If

            End With


        End If

        ' Restores m_dui on every path that reaches the end; the early Return above leaves before
        ' it was saved.
        m_dui = save_du

    End Sub

    ''' <summary>
    ''' Only for HdbWithoutLatticeGriders with extra anchor resistance needed at the first position.
    ''' It either enlarges m_dA to a selected diameter up to 20, or adds the required anchors and
    ''' rebuilds positions, then returns False so the proof reruns. In every other case it returns
    ''' True.
    ''' </summary>
    Private Function HDBBondProofOk() As Boolean

        If m_BondProof.BoundProofType = SOLRITO.Project.EBondProofTypes.HdbWithoutLatticeGriders Then
            ' And evaluates both operands, so with an empty list the index 0 is still read.
            If m_BondProofValuesList.Count > 0 And
               m_BondProofValuesList(0).req_ExtravRd_sy_HDB.Value(SellaVia.Measurement.Distributedload.N_mm2) > 0.0001 Then

                With Me.m_BondProofValuesList(0)

                    Dim LongitudinalBarDiameter As Double
                    Dim SelectX As Boolean
                    SelectX = True
                    ' Diameters are stepped only up to 20; a larger requirement goes straight to
                    ' adding anchors.
                    If .req_HDBDiameter.Value(SellaVia.Measurement.Linear.mm) <= 20.001 Then


                        Dim da As Double = .req_HDBDiameter.Value(SellaVia.Measurement.Linear.mm)

                        Do
                            If Not SelectX Then
                                ' After the first pass, each step tries the next size 2 mm up; for
                                ' example, a requirement of 11 tries 12, then 14, until a size is
                                ' selected (m_select…) or 20 is reached.
                                da = CInt(Math.Round(LongitudinalBarDiameter + 2, 0))
                            End If

                            Select Case da
                                Case Is <= 10.001
                                    LongitudinalBarDiameter = 10 : SelectX = Me.m_select10
                                Case Is <= 12.001
                                    LongitudinalBarDiameter = 12 : SelectX = Me.m_select12
                                Case Is <= 14.001
                                    LongitudinalBarDiameter = 14.001 : SelectX = Me.m_select14
                                Case Is <= 16.001
                                    LongitudinalBarDiameter = 16 : SelectX = Me.m_select16
                                Case Is <= 18.001
                                    LongitudinalBarDiameter = 18 : SelectX = Me.m_select18
                                Case Is <= 20.001
                                    LongitudinalBarDiameter = 20 : SelectX = Me.m_select20
                            End Select

                        Loop Until SelectX = True Or System.Math.Abs(LongitudinalBarDiameter - 20) < 0.001

                        ' Compares the area of all positions with the longitudinal diameter
                        ' against the area after adding anchors at the current diameter. For 8
                        ' elements, 4 anchors and 14 mm: 4926 mm² against 10·4·113 = 4524 mm² at
                        ' 12 mm.
                        Dim AsLängstraeger As Double = Me.m_Elementanzahl * Me.m_nStud * System.Math.PI / 4 * LongitudinalBarDiameter ^ 2
                        Dim AscNew As Double = (m_Elementanzahl + .req_ExtraHDBAnchorCount) * m_nStud * System.Math.PI / 4 * m_dA ^ 2

                        ' The diameter change is used when the selected size gives less area than
                        ' adding anchors, or when the arrangement cannot take extra rails.
                        If SelectX And (AsLängstraeger < AscNew Or m_IsSpecialArrangement Or m_IsSafeArrangement) Then

                            m_dA = CInt(LongitudinalBarDiameter)

                        Else
                            ' Special or safe arrangements cannot get extra rails, so the run
                            ' fails with error 220.
                            If Not Me.m_IsSpecialArrangement And Not m_IsSafeArrangement Then

                                StudrailPosition.Create(Me.m_Elementanzahl + .req_ExtraHDBAnchorCount, m_lsExisting + 50, zulElemabst)

                                Me.m_Elementanzahl += .req_ExtraHDBAnchorCount
                                SetNewStudrailPositions()
                            Else
                                m_ErrorCode = 220
                                Me.IsOk = False
                                'Hier gehts nicht weiter. Per Programm kann der neue Anker Rail1er nicht ersetzt werden.
                            End If
                        End If

                    Else

                        If Not Me.m_IsSpecialArrangement And Not m_IsSafeArrangement Then


                            StudrailPosition.Create(Me.m_Elementanzahl + .req_ExtraHDBAnchorCount, m_lsExisting + 50, zulElemabst)

                            Me.m_Elementanzahl += .req_ExtraHDBAnchorCount
                            SetNewStudrailPositions()
                        Else
                            m_ErrorCode = 220
                            Me.IsOk = False
                            'Hier gehts nicht weiter. Per Programm kann der neue Anker Rail1er nicht ersetzt werden.
                        End If
                    End If

                End With
                Return False

            End If
        End If

        Return True

    End Function

    ''' <summary>
    '''  setzt anstelle der direkten Übergabe von StudrailPositions, die Diagonaleigenschaft,
    ''' da calculation in Projekt n weitere Eigenschaften haben kann
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetNewStudrailPositions()
        ' Inner reference distance for the tangential spacing: 1.5·ld for HDB2er3er; for a
        ' complete rail 1.5·ld when the covered length is below 1.13·d, otherwise d.
        Dim StudStangenAbstand As Double
        Select Case Me.HDBArt
            Case EnumDictionary.eHDBArt.HDB2er3er
                StudStangenAbstand = CDbl(1.5) * m_ld
            Case EnumDictionary.eHDBArt.HDBcomplete
                If m_lsExisting < CDbl(1.13) * m_d Then
                    StudStangenAbstand = CDbl(1.5) * m_ld
                Else
                    StudStangenAbstand = m_d
                End If
            Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                StudStangenAbstand = m_d
        End Select

        ' Stays Nothing when no candidate has exactly m_Elementanzahl positions.
        m_StudrailPositions = Nothing
        ' Drops layouts whose name contains any entry of StudrailPositionsFilter.
        Dim NewPositions As List(Of SOLRITO.Contracts.IStudrailPositions) = (From n In StudrailPosition.ListOfStudrailPositions
                                                                         Where Not (Aggregate f In StudrailPositionsFilter Where n.Name.IndexOf(f) > -1 Into Any())).ToList


        ' If the filter removes every layout, the full list is used instead.
        If NewPositions.Count = 0 Then
            NewPositions = StudrailPosition.ListOfStudrailPositions
        End If

        ' Takes the first layout with the right count whose inner spacing fits. The outer limit is
        ' waived for the last candidate, so that one is accepted whenever its inner spacing fits;
        ' Bemess keeps the distances of the last layout examined.
        For i As Integer = 0 To NewPositions.Count - 1
            Dim StudrailPositions As SOLRITO.Contracts.IStudrailPositions = NewPositions(i)
            If StudrailPositions.PositionList.Count = Me.m_Elementanzahl Then
                Bemess.ElemabstD = StudrailPosition.GetMaxTangentialDistance(StudrailPositions, StudStangenAbstand)
                Bemess.ElemabstDaus = StudrailPosition.GetMaxTangentialDistance(StudrailPositions, m_lsExisting)
                If Bemess.ElemabstD <= zulElemabst AndAlso
                                        (Bemess.ElemabstDaus <= zulElemabst_Aussen OrElse i = NewPositions.Count - 1) Then
                    m_StudrailPositions = StudrailPositions
                    Exit For
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Finds by bisection the distance lu at which the perimeter Get_u(lu) reaches the length
    ''' needed for the bond resistance to carry the load, less the deductible load inside lu.
    ''' Returns -1 without BondProof, otherwise the value rounded up to 0.01.
    ''' </summary>
    Private Function GetLengthWithBondProofReinforcement() As Double
        If BondProof Is Nothing Then
            Return -1
        End If

        ' Minimum bond stress: fctk 2.0 gives 0.4·2.0/1.8 ≈ 0.444.
        Dim tmin As Double = 0.4 * m_fctk_005 / 1.8

        Dim SYval As Double = 0
        SYval = detV_Rdj_sy(BondProof.LatticeGriderServiceability)

        ' Lever distance: d = 200 and cu = 30 give min(180, 200 − 30 − 30) = 140.
        Dim Scp As Double = Math.Min(0.9 * m_d, m_d - m_cu - Math.Min(m_cu, 30)) 'Abstand Druckgurt
        ' Required perimeter length: 600000/((0.444 + 0.1)·140) ≈ 7878 mm for a lattice resistance
        ' of 0.1.
        Dim aerf As Double = m_VEd_BetaFak_BondProof / ((tmin + SYval) * Scp)

        Dim luvon As Double = 0
        ' The start estimate scales d by the ratio of required to actual perimeter at d; doubling
        ' then ensures the upper bound lies beyond the solution.
        Dim luhinten As Double = m_d * aerf / Get_u(m_d)
        While Get_u(luhinten) < aerf
            luhinten = luhinten * 2
        End While
        Dim lumitte As Double = (luhinten - luvon) / 2 + luvon

        Dim acrit_lumitte As Double

        Dim faktAE As Double
        faktAE = BondProof.DeductibleLoad(Distributedload.N_mm2)

        ' Each step shrinks the upper bound when the perimeter exceeds the requirement, else
        ' raises the lower one. With a deductible load above 0.0001, the requirement is recomputed
        ' from the area inside the current midpoint.
        While Math.Abs(luhinten - luvon) > 0.001
            If faktAE > 0.0001 Then
                acrit_lumitte = GetAcrit(lumitte) * faktAE
                aerf = (m_VEd_BetaFak_BondProof - acrit_lumitte) / ((tmin + SYval) * Scp) 'Annahme, dass die SY nicht abhängig von At ist.
            End If
            Dim au = Get_u(lumitte)
            If aerf < au Then
                luhinten = lumitte
                lumitte = lumitte - (lumitte - luvon) / 2

            Else
                luvon = lumitte
                lumitte = (luhinten - lumitte) / 2 + lumitte
            End If
        End While

        ' Rounded up, so the length never falls short of the bisection result.
        Return SellaVia.Math.MathPlus.RoundUp(lumitte, 2)

    End Function

    ''' <summary>
    ''' Design resistance of a lattice girder per unit area. When calculated it is derived from the
    ''' bar diameter, yield strength, angle, width and spacing r in m; otherwise the girder's stored
    ''' vRdsy is used.
    ''' </summary>
    Private Function detV_Rdj_sy(ZT As SOLRITO.Contracts.ILatticeGrider) As Double
        ' kappa_s is fixed at 0.7 here, independent of m_kappaS from Calculation.
        If ZT.IsCalculated Then
            Dim kappa_s As Double = 0.7
            Dim VrdsSinusAlfa As Double = 0
            Dim VrdCosinusAlfaUndVrds As Double = 0

            With ZT

                ' Only Type115 and Type116 are handled; any other type leaves both terms at 0 and
                ' returns 0.
                Select Case ZT.LatticeGriderType


                    Case ELatticeGriderType.Type115

                        VrdsSinusAlfa = Math.PI / 2 * .ds(Linear.mm) ^ 2 * .fyk(Distributedload.N_mm2) / Me.m_GAMMA_S * (1.2 * kappa_s * Math.Sin(.Alfa(Degree.RAD)) + Math.Cos(.Alfa(Degree.RAD))) / (1000 * .b(Linear.mm))
                        VrdCosinusAlfaUndVrds = Math.PI / 2 * (Math.Sin(.Alfa(Degree.RAD)) + System.Math.Sin(.Alfa(Degree.RAD))) * .ds(Linear.mm) ^ 2 * .fyk(Distributedload.N_mm2) / Me.m_GAMMA_S * (1.2 * kappa_s) / (1000 * .b(Linear.mm))

                    Case ELatticeGriderType.Type116
                        VrdsSinusAlfa = Math.PI / 2 * .ds(Linear.mm) ^ 2 * .fyk(Distributedload.N_mm2) / Me.m_GAMMA_S * (1.2 * kappa_s * Math.Sin(.Alfa(Degree.RAD)) + Math.Cos(.Alfa(Degree.RAD)) + 1.2 * kappa_s) / (1000 * .b(Linear.mm))
                        VrdCosinusAlfaUndVrds = Math.PI / 2 * (1 + System.Math.Sin(.Alfa(Degree.RAD))) * .ds(Linear.mm) ^ 2 * .fyk(Distributedload.N_mm2) / Me.m_GAMMA_S * (1.2 * kappa_s) / (1000 * .b(Linear.mm))


                End Select
                ' The smaller of the two terms governs, spread over the girder spacing r.
                Return Math.Min(VrdsSinusAlfa, VrdCosinusAlfaUndVrds) / ZT.r(Linear.m)
            End With
        Else
            ' Returns the stored value in N/mm² unchanged.
            Return ZT.vRdsy(Distributedload.N_mm2)
        End If
    End Function


    ''' <summary>
    ''' Treats the position as an anchor position.
    ''' </summary>
    Private Function GetBondProofValues(ByVal lu As Double, ByVal la As Double) As BondProofValues
        Return GetBondProofValues(True, lu, la)
    End Function

    ''' <summary>
    ''' Bond check at distance lu over a band of width la. It computes perimeters, the shear stress
    ''' left after the deductible load, the anchor contribution, and then, depending on the proof
    ''' type, the required girder spacing or the extra anchor resistance, count and diameter. It
    ''' sets IsOk False with error 210 when the girder count needed exceeds the count available.
    ''' </summary>
    Private Function GetBondProofValues(ByVal isAnker As Boolean, ByVal lu As Double, ByVal la As Double) As BondProofValues
        If BondProof Is Nothing Then
            Return Nothing
        End If


        Dim AZT As Double = BondProof.DeductibleLoad(Distributedload.N_mm2)
        Dim li As Integer
        Dim ui As Double
        Dim uo As Double
        Dim um As Double
        Dim Acrit_um As Double
        Dim scp As Double
        Dim SKrit4d_u As Double


        ' Band edges at lu ∓ la/2, and um is their mean perimeter; Acrit_um is the area between
        ' the two edges.
        ui = Get_u(lu - la / 2)
        uo = Get_u(lu + la / 2)
        um = (ui + uo) / 2
        ' GetAcrit takes the distance from the column, like Get_u.
        Acrit_um = GetAcrit(lu + la / 2) - GetAcrit(lu - la / 2)

        ' Without lattice girders the lever is plain 0.9·d, else the reduced distance as in
        ' GetLengthWithBondProofReinforcement.
        If BondProof.BoundProofType = SOLRITO.Project.EBondProofTypes.HdbWithoutLatticeGriders Then
            scp = 0.9 * m_d
        Else
            scp = Math.Min(0.9 * m_d, m_d - m_cu - Math.Min(m_cu, 30)) 'Abstand Druckgurt
        End If

        ' Available girder count from the spacing r in m: r = 0.6 gives Fix((100 − 16.67)/10) = 8.
        li = CInt(Fix((100 - (1 / BondProof.LatticeGriderServiceability.r(Linear.m)) * 10) / 10))
        ' Shear stress at the inner edge after the deductible load times the enclosed area is
        ' removed; the outer-edge and mid-band values below follow the same pattern.
        SKrit4d_u = 1 * (m_VEd_BetaFak_BondProof - GetAcrit(lu - la / 2) * AZT) / (ui * scp)
        Dim SKrit4o_u As Double = 1 * (m_VEd_BetaFak_BondProof - GetAcrit(lu + la / 2) * AZT) / (uo * scp)
        Dim SKrit4m_u As Double = 1 * (m_VEd_BetaFak_BondProof - GetAcrit(lu) * AZT) / (um * scp)
        ' Same minimum bond stress as in GetLengthWithBondProofReinforcement; AC30 is only passed
        ' through to the result.
        Dim tmin_4d_u As Double = 0.4 * m_fctk_005 / 1.8 'tmin = a * fctk / gammaC
        Dim AC30 As Double = 0.25 * m_fcd


        Dim v As Double = 0
        Dim ds As Double
        Dim vRd_ct_a_bond As Double
        Dim vRdjSy_Ger As Double
        Dim VRd_aj As Double


        ' ds holds a design stress, not a diameter: 420/γS only for bars below 20 with m_ha up to
        ' 295, otherwise 500/γS.
        If m_dA < 20 Then
            If m_ha > 295 Then
                ds = 500 / Me.m_GAMMA_S
            Else
                ds = 420 / Me.m_GAMMA_S
                'Beim Einbau dürfen aber dann max. 10 Unterständer verbaut werden
            End If
        Else
            ds = 500 / Me.m_GAMMA_S
        End If

        ' Anchor resistance per unit area of the band: one bar's force times 1.2·0.7 spread over
        ' um·la, times the element count. Non-anchor positions contribute nothing.
        If isAnker Then
            VRd_aj = PI / 4 * m_dA ^ 2 * ds * 1.2 * 0.7 / (um * la)
            v = m_Elementanzahl * VRd_aj
        Else
            v = 0
        End If
        vRd_ct_a_bond = detV_Rdj_sy(BondProof.LatticeGriderServiceability)
        vRdjSy_Ger = detV_Rdj_sy(BondProof.LatticeGriderAgainstShear)

        Dim AEin As Double = 0
        Dim req_VRdsyGT As Double = 0
        Dim req_limin As Double = 0
        Dim req_VRd_sy_HDB As Double = 0
        Dim req_ExtraHDBAnchorCount As Integer = 0
        Dim req_HDBDiameter As Integer = 0


        ' LatticeGridersOnly and non-anchor positions ignore the anchors;
        ' HdbOptionalLatticeGriders subtracts them. HdbWithoutLatticeGriders at an anchor position
        ' asks for more anchor resistance instead of girders.
        Select Case BondProof.BoundProofType

            ' v is forced to 0, so anchors never count in this type.
            Case SOLRITO.Project.EBondProofTypes.LatticeGridersOnly

                v = 0
                AEin = Math.Max(0,
                                SKrit4m_u -
                                tmin_4d_u -
                                vRd_ct_a_bond)

                ' The required girder spacing is the girder resistance over the stress left to
                ' carry, times 1000.
                If AEin > 0.001 Then 'weil durch die Eingabe von la (z.B. "396")das die Komma abgeschnitten wurde, musste mit Achtungswerten gearbeitet werden 
                    req_limin = vRdjSy_Ger / AEin * 1000

                    ' The spacing is capped by slab height: h itself above 600, 750 for 375..600,
                    ' and 2·h below 375.
                    If m_h > 600 Then
                        req_limin = Math.Min(req_limin, m_h)
                    ElseIf m_h >= 375 Then
                        req_limin = Math.Min(req_limin, 2 * 375)
                    Else 'h<375
                        req_limin = Math.Min(req_limin, 2 * m_h)
                    End If


                End If

            ' Same as above, but the anchor contribution v reduces the stress the girders must
            ' carry.
            Case SOLRITO.Project.EBondProofTypes.HdbOptionalLatticeGriders

                AEin = Math.Max(0,
                                SKrit4m_u -
                                tmin_4d_u -
                                vRd_ct_a_bond -
                                v)

                If AEin > 0.001 Then 'weil durch die Eingabe von la (z.B. "396")das die Komma abgeschnitten wurde, musste mit Achtungswerten gearbeitet werden
                    req_limin = vRdjSy_Ger / AEin * 1000

                    If m_h > 600 Then
                        req_limin = Math.Min(req_limin, m_h)
                    ElseIf m_h >= 375 Then
                        req_limin = Math.Min(req_limin, 2 * 375)
                    Else 'h<375
                        req_limin = Math.Min(req_limin, 2 * m_h)
                    End If

                End If

            Case SOLRITO.Project.EBondProofTypes.HdbWithoutLatticeGriders

                ' Only anchor positions can call for more anchors; the rest are checked like
                ' girder positions.
                If isAnker Then
                    req_VRdsyGT = Math.Max(0, SKrit4m_u - tmin_4d_u - vRd_ct_a_bond)
                    req_VRd_sy_HDB = Math.Max(0, req_VRdsyGT - v)
                    If req_VRd_sy_HDB > 0.001 Then

                        ' Diameter that would give the required resistance with the current count.
                        ' For 0.5 N/mm², 8 elements, 420/γS, um = 3000 and la = 150:
                        ' sqrt(0.5/0.00428) ≈ 10.8, so 11.
                        req_HDBDiameter = SellaVia.Math.MathPlus.RoundUp(Of Integer)(Math.Sqrt(req_VRdsyGT / (m_Elementanzahl * PI / 4 * ds * 1.2 * 0.7 / (um * la))))
                        ' Above 18 at the lower stress, the diameter is recomputed with 500/γS and
                        ' kept at least 19.
                        If req_HDBDiameter > 18 AndAlso Math.Abs(ds - 420 / Me.m_GAMMA_S) < 0.01 Then
                            Dim req_HDBDiameter500 As Integer = SellaVia.Math.MathPlus.RoundUp(Of Integer)(Math.Sqrt(req_VRdsyGT / (m_Elementanzahl * PI / 4 * (500 / Me.m_GAMMA_S) * 1.2 * 0.7 / (um * la))))
                            req_HDBDiameter = Math.Max(19, req_HDBDiameter500)
                        End If

                        ' Extra anchors at the current diameter: total needed, rounded up, minus
                        ' those already placed; this can be 0 or negative.
                        req_ExtraHDBAnchorCount = SellaVia.Math.MathPlus.RoundUp(Of Integer)(req_VRdsyGT / (PI / 4 * m_dA ^ 2 * ds * 1.2 * 0.7 / (um * la))) - m_Elementanzahl

                    End If
                Else  'ist nicht Anker
                    ' Non-anchor positions need girders alone, so v is set back to 0.
                    v = 0
                    AEin = Math.Max(0,
                                SKrit4m_u -
                                tmin_4d_u -
                                vRd_ct_a_bond)

                    If AEin > 0.001 Then 'weil durch die Eingabe von la (z.B. "396")das die Komma abgeschnitten wurde, musste mit Achtungswerten gearbeitet werden
                        req_limin = vRdjSy_Ger / AEin * 1000

                        If m_h > 600 Then
                            req_limin = Math.Min(req_limin, m_h)
                        ElseIf m_h >= 375 Then
                            req_limin = Math.Min(req_limin, 2 * 375)
                        Else 'h<375
                            req_limin = Math.Min(req_limin, 2 * m_h)
                        End If


                    End If
                End If

        End Select

        Dim l_max_HDBBonded As Integer = 0

        ' Girders needed per metre from the required spacing, rounded up; 200 gives 5. req_limin
        ' is 0 when no stress is left, and then nothing is needed.
        If req_limin <> 0 Then l_max_HDBBonded = CInt(SellaVia.Math.MathPlus.RoundUp(1000 / req_limin))

        ' More girders needed than the spacing r provides fails the proof; the entry is still
        ' returned and added.
        If l_max_HDBBonded > li Then
            Me.IsOk = False
            m_ErrorCode = 210
        End If

        ' The entry holds every intermediate value, so the report can show each step of the check.
        Return New BondProofValues(lu, la, um, ui, uo, Acrit_um, SKrit4d_u, SKrit4m_u, SKrit4o_u, AC30, tmin_4d_u, v, vRd_ct_a_bond, vRdjSy_Ger, AEin, req_limin,
        req_VRd_sy_HDB,
        req_ExtraHDBAnchorCount,
        req_HDBDiameter,
        scp)

    End Function

End Class
