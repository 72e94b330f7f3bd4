Imports SOLRITO.Calculation.Kernel.DecisionTables
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Measurement
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SellaVia.Math

''' <summary>
''' ISIA2622013Result: Diese Schnittstelle wird als Berechnungsergebnis zurück geliefert
''' </summary>
Partial Public Class SIA2622013Calculation : Inherits DesignCodeMethodBase
    Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IInnerPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSIA2622013(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IAnchorDistanceZoneC

#Region "Common Input (to read and save)"

#Region "Add properties because of interface"

    Public Overrides Property HDBArt As EnumDictionary.eHDBArt
        Get
            Return MyBase.HDBArt
        End Get
        Set(value As EnumDictionary.eHDBArt)
            MyBase.HDBArt = value

            ' HDBfsd : Vorhandene Stahlfestigkeit des Ankers
            If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                m_HDBfsd = 355 / m_GAMMA_S
            Else
                m_HDBfsd = 500 / m_GAMMA_S
            End If
        End Set
    End Property

    Public Overrides Property VEd As Double
        Get
            Return m_VEd
        End Get
        Set(value As Double)
            ' The input copy stays untouched by the calculation. Get_min_rohM reads
            ' m_VEd_Input, while m_VEd may be changed during a run.
            m_VEd = value
            m_VEd_Input = value
        End Set
    End Property

    Private _e_ux As Double
    Public Property e_ux As Double
        Get
            Return _e_ux
        End Get
        Set(value As Double)
            _e_ux = value
        End Set
    End Property

    Private _e_uy As Double
    Public Property e_uy As Double
        Get
            Return _e_uy
        End Get
        Set(value As Double)
            _e_uy = value
        End Set
    End Property

    Private _e_u As Double
    Property e_u As Double
        Get
            Return _e_u
        End Get
        Set(value As Double)
            _e_u = value
        End Set
    End Property

    Public Property rsx_Input As Double
        Get
            Return m_rsx_Input
        End Get
        Set(value As Double)
            m_rsx_Input = value
        End Set
    End Property

    Public Property rsy_Input As Double
        Get
            Return m_rsy_Input
        End Get
        Set(value As Double)
            m_rsy_Input = value
        End Set
    End Property

    ''' <summary>The distances rs to the zero moment the calculation used.</summary>
    Public ReadOnly Property rs_x As Double
        Get
            Return m_rs_x
        End Get
    End Property

    Public ReadOnly Property rs_y As Double
        Get
            Return m_rs_y
        End Get
    End Property

    Public Property msdx_Input As Double
        Get
            Return m_mSd_x_Input
        End Get
        Set(value As Double)
            m_mSd_x_Input = value
        End Set
    End Property

    Public Property msdy_Input As Double
        Get
            Return m_mSd_y_Input
        End Get
        Set(value As Double)
            m_mSd_y_Input = value
        End Set
    End Property

    Public Property SteelShearHead As ISSHProperties Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).SteelShearHead
        Get
            Return m_SteelShearHead
        End Get
        Set(value As ISSHProperties)
            m_SteelShearHead = value
        End Set
    End Property

    Public Property cSSH As Double Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).CSSH
        Get
            Return m_cSSH
        End Get
        Set(value As Double)
            m_cSSH = value
        End Set
    End Property


    Public Property WithSteelShearHead As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).WithSteelShearHead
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

    ''' <summary>
    ''' Art. 3.4.6.5.2 The maximum plastic hinge moments acting on the column
    ''' </summary>
    ''' <returns></returns>
    Public Property IsArt03 As Boolean
        Get
            Return m_IsArt03
        End Get
        Set(value As Boolean)
            m_IsArt03 = value
        End Set
    End Property

    Public Property dm_x As Double
        Get
            Return m_dm_x
        End Get
        Set(value As Double)
            ' The raw input is kept, and the working depth is reduced by the penetration
            ' depth. For example, 250 - 20 gives 230. hA_PenetrationDepth must be set before
            ' dm_x, because changing it afterwards does not recompute m_dm_x.
            m_dm_x_Input = value
            m_dm_x = value - Me.m_hA_PenetrationDepth
            ' dv depends on dm_x and dm_y, so it is recomputed on every change.
            Set_dv() 'Neu setzen von dv - wegen dm_x;dm_y.
        End Set
    End Property

    Public Property dm_y As Double
        Get
            Return m_dm_y
        End Get
        Set(value As Double)
            m_dm_y_Input = value
            m_dm_y = value - Me.m_hA_PenetrationDepth
            Set_dv() 'Neu setzen von dv - wegen dm_x;dm_y.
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

    ''' <summary>
    ''' The cost is reset to zero by InitValues.
    ''' </summary>
    Public ReadOnly Property Costs As Double
        Get
            Return m_Cost
        End Get
    End Property

    Public Property hA_PenetrationDepth As Double
        Get
            Return m_hA_PenetrationDepth
        End Get
        Set(value As Double)
            m_hA_PenetrationDepth = value
        End Set
    End Property

    Public Property lx As Double
        Get
            Return m_lx
        End Get
        Set(value As Double)
            m_lx = value
        End Set
    End Property


    Public Property ly As Double
        Get
            Return m_ly
        End Get
        Set(value As Double)
            m_ly = value
        End Set
    End Property

    Public Property lx_SingleFundation As Double
        Get
            Return m_lx_SingleFundation
        End Get
        Set(value As Double)
            m_lx_SingleFundation = value
        End Set
    End Property


    Public Property ly_SingleFundation As Double
        Get
            Return m_ly_SingleFundation
        End Get
        Set(value As Double)
            m_ly_SingleFundation = value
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
    Public ReadOnly Property IsSection_AA_OK As Boolean
        Get
            If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
                ' The small tolerance lets a ratio that is 1 up to rounding still count as
                ' passing. Only single foundations are checked here; every other slab type
                ' always reports OK.
                Return m_VEd_AA_DIV_VRdc_AA < 1.0001
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property ax As Double
        Get
            Return m_ax
        End Get
    End Property

    Public Property ke As Double
        Get
            Return m_ke
        End Get
        Set(value As Double)
            m_ke = value
            ' Setting ke also resets the required and provided values to the same number. No
            ' internal-force optimisation is applied.
            Me.m_ke_out_req = m_ke
            Me.m_ke_out_prov = m_ke  'Keine Schnittgrößenoptimierung
        End Set
    End Property


    Public Property roh_x As Double
        Get
            Return m_roh_x
        End Get
        Set(value As Double)
            m_roh_x = value
            ' The reinforcement ratio also feeds into dv, so dv is recomputed here.
            Set_dv()
        End Set
    End Property

    Public Property roh_y As Double
        Get
            Return m_roh_y
        End Get
        Set(value As Double)
            m_roh_y = value
            Set_dv()
        End Set
    End Property

    Public Property MostGrainSize As Integer
        Get
            Return m_MostGrainSize
        End Get
        Set(value As Integer)
            m_MostGrainSize = value
        End Set
    End Property

    Private m_ke_From As EnumDictionary.eLEF_InputCalculation
    Public Property ke_From As EnumDictionary.eLEF_InputCalculation
        Get
            Return m_ke_From
        End Get
        Set(value As EnumDictionary.eLEF_InputCalculation)
            m_ke_From = value
        End Set
    End Property

    Public Property IsReinforcementToEnsureTheDeformationCapacity As Boolean Implements ISIA2622013Result(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).IsReinforcementToEnsureTheDeformationCapacity
        Get
            Return m_IsReinforcementToEnsureTheDeformationCapacity
        End Get
        Set(value As Boolean)
            m_IsReinforcementToEnsureTheDeformationCapacity = value
        End Set
    End Property

    Public Property ApproximationLevel As Integer
        Get
            Return m_ApproximationLevel
        End Get
        Set(value As Integer)
            m_ApproximationLevel = value
            ' The approximation level affects dv as well, so dv is recomputed.
            Set_dv()
        End Set
    End Property

    Public Overrides Property Beton As String
        Get
            Return m_Beton
        End Get
        Set(value As String)

            ' The base setter must run first because the regex below reads m_Beton, which it
            ' fills.
            MyBase.Beton = value 'Before m_fck will be calculated

            'Calculation dependent on concrete (take fck of beton)

            Dim fckExpression = New System.Text.RegularExpressions.Regex("C *(\d{2}) *\/ *(\d{2})") 'Search fck between C ... /
            ' Group 2 is the number after the slash. For example, "C25/30" yields "30", which
            ' maps to fck = 25 and fbd = 2.4. A string that does not match, or a number not
            ' listed, matches no case, so m_fck and m_fbd keep their previous values.
            Dim fck As String = System.Text.RegularExpressions.Regex.Match(Me.m_Beton, fckExpression.ToString).Groups(2).Value
            Select Case fck
                Case "25" : m_fck = 20 : m_fbd = 2.1
                Case "30" : m_fck = 25 : m_fbd = 2.4
                Case "37" : m_fck = 30 : m_fbd = 2.7
                Case "45" : m_fck = 35 : m_fbd = 3.0
                Case "50" : m_fck = 40 : m_fbd = 3.3
                Case "55" : m_fck = 45 : m_fbd = 3.6
                Case "60" : m_fck = 50 : m_fbd = 3.8
            End Select

            'Art. 3.1.2.2	Concrete in compression		
            m_fcd = System.Math.Min((30 / m_fck) ^ (1 / 3), 1) * (m_fck) / 1.5 'Page 29 SIA 262
            ' This equals 0.2 * sqrt(fck). For example, fck = 25 gives 1.0 and fck = 40 gives
            ' 1.26.
            m_tau_cd = 0.6 / 3 * System.Math.Sqrt(m_fck)

        End Set
    End Property

    Public ReadOnly Property ErrorCodeText As String
        Get
            Select Case m_ErrorCode
                Case 0 : ErrorCodeText = "-"
                Case 10, 100, 120, 121 : ErrorCodeText = "Vd > VRd,c max"
                Case 20 : ErrorCodeText = "Die zul. Spannung ist im äußeren Rundschnitt überschritten."
                Case 30 : ErrorCodeText = "Max. Anzahl der Anker überschritten "
                Case 40 : ErrorCodeText = "Keinen Ankerdurchmesser gefunden"
                Case 50 : ErrorCodeText = "Elementabstand Innen überschritten"
                Case 160 : ErrorCodeText = "Elementabstand Außen überschritten"
                Case 70 : ErrorCodeText = "zulässige Auflagerpressung überschritten"
                Case 115 : ErrorCodeText = "Die bezogene Druckzonenhöhe ist größer als ..."
                Case 1000 : ErrorCodeText = "Ankerhöhe zu niedrig"
                Case 1100 : ErrorCodeText = "CollisionColumnOpening"
                Case 1200 : ErrorCodeText = "BladeColumn"
                Case 1301 : ErrorCodeText = "s int,x > ax"
                Case 1302
                    ErrorCodeText = "s int,y > ay"
                    If m_Fall = 5 Or m_Fall = 6 Or m_Fall = 7 Or m_Fall = 8 Then ErrorCodeText = "s int,y > ay"
                Case 1303
                    ErrorCodeText = "s int,x > ax; s int,y > ay"
                    If m_Fall = 5 Or m_Fall = 6 Or m_Fall = 7 Or m_Fall = 8 Then ErrorCodeText = "s int,x > ax; s int,y > ay"
                Case 2020 : ErrorCodeText = "Vd,res > max VRd,res"
                Case Else : ErrorCodeText = m_ErrorCode.ToString
            End Select
        End Get
    End Property

    Public Property InnerPerimeterOptions As SIA2622013CalcOption.InnerPerimeterOptions
        Get
            Return m_InnerPerimeterOptions
        End Get
        Set(value As SIA2622013CalcOption.InnerPerimeterOptions)
            m_InnerPerimeterOptions = value
        End Set
    End Property

    Public Property InnerPerimeterOption_IsMoment As Boolean
        Get
            Return m_InnerPerimeterOption_IsMoment
        End Get
        Set(value As Boolean)
            m_InnerPerimeterOption_IsMoment = value
        End Set
    End Property

    Public Property InnerPerimeterOption_eOutOfCenterX As Double
        Get
            Return m_InnerPerimeterOption_eOutOfCenterX
        End Get
        Set(value As Double)
            m_InnerPerimeterOption_eOutOfCenterX = value
        End Set
    End Property

    Public Property InnerPerimeterOption_eOutOfCenterY As Double
        Get
            Return m_InnerPerimeterOption_eOutOfCenterY
        End Get
        Set(value As Double)
            m_InnerPerimeterOption_eOutOfCenterY = value
        End Set
    End Property


    Public Property InnerPerimeterOption_MEdx As Double
        Get
            Return m_InnerPerimeterOption_MEdx
        End Get
        Set(value As Double)
            m_InnerPerimeterOption_MEdx = value
        End Set
    End Property

    Public Property InnerPerimeterOption_MEdy As Double
        Get
            Return m_InnerPerimeterOption_MEdy
        End Get
        Set(value As Double)
            m_InnerPerimeterOption_MEdy = value
        End Set
    End Property

    ''' <summary>
    ''' The manual a0d values and minimum distances are used only while IsCompareMoments_Manual
    ''' is True.
    ''' </summary>
    Public Property IsCompareMoments_Manual As Boolean
    Public Property a0dx_Manual As Double
    Public Property a0dy_Manual As Double
    Public Property a0dx_Min_Manual As Double
    Public Property a0dy_Min_Manual As Double
#End Region

#End Region

#Region "Props and Methodes (geerbt)"

    ''' <summary>
    ''' This resets every value that depends on a single design run. It reads m_HDBfsd,
    ''' m_IsArt03, m_HDBArt, m_cSSH, m_dv, the slab type, Fall and the geometry, so those must
    ''' be set before it is called.
    ''' </summary>
    Private Sub InitValues()
        'Erfassen und initialisieren aller Angaben mit Bezug zu SIA262-2013
        'Initialisieren der globalen, diementsionierungsrelevanten und einmaligen Variablen

        m_IsMinimumReinforcement = False
        m_allowRefreshPerimeterUa = False
        m_ErrorCode = 0
        m_Cost = 0
        m_Is_As_necessary = True 'In Abhängigkeit von erfls und erfps


        'in Abhängigkeit der Geometrie
        'Elementteilung noch ausgeklammert in SIA262- 2013
        m_nSecoundary = 0
        ' Only one element division is used for SIA 262-2013. A value of 2 would mean two
        ' lower elements with reduced overlap.
        Elementteilung = 1 'Elementteilung = 1 oder 2 (2 unterer Elemente --> vermindertes üp)
        m_typinnen = ""
        m_typaussen = ""

        m_lsExisting = 0.0 'Vorhandenes ls

        'In Abhängigkeit der Schnittgrössen
        m_lel1 = 0.0
        m_lel2 = 0.0
        m_lel3 = 0.0
        m_lel4 = 0.0

        m_lu = 0.0

        'GEOMETRY ------------------------------------
        m_l1 = 0.0 'lT, geometry, actual
        m_l2 = 0.0 'lA, geometry, actual
        m_l3 = 0.0 'lB, geometry, actual
        m_l4 = 0.0 'l1, Dimension lines
        m_l5 = 0.0 'l2, Dimension lines
        m_l6 = 0.0 'l3, Dimension lines
        m_l7 = 0.0 'l4, Dimension lines
        m_l8 = 0.0 'l5, Dimension lines
        m_l9 = 0.0 'lint_x
        m_l10 = 0.0 'lint_y
        m_l11 = 0.0 'laa
        m_l12 = 0.0 'lba_y
        'GEOMETRY--------------------------------

        m_nds10 = 0 : m_nds12 = 0 : m_nds14 = 0 : m_nds16 = 0 : m_nds18 = 0 : m_nds20 = 0 : m_nds24 = 0 : m_nds25 = 0

        m_typ = "" : m_SK = False : m_ha = 0 : m_ld = 0 : m_dA = 0 : m_AsC = 0 : m_ua = 0

        ' The steel stresses start at the anchor steel strength, so HDBArt must be set before
        ' InitValues runs.
        m_SigmaSd = m_HDBfsd
        m_SigmaSd_10 = m_HDBfsd : m_SigmaSd_12 = m_HDBfsd : m_SigmaSd_14 = m_HDBfsd : m_SigmaSd_16 = m_HDBfsd : m_SigmaSd_18 = m_HDBfsd : m_SigmaSd_20 = m_HDBfsd : m_SigmaSd_24 = m_HDBfsd : m_SigmaSd_25 = m_HDBfsd

        m_reqAs = 0
        m_reqAs_10 = 0 : m_reqAs_12 = 0 : m_reqAs_14 = 0 : m_reqAs_16 = 0 : m_reqAs_18 = 0 : m_reqAs_20 = 0 : m_reqAs_24 = 0 : m_reqAs_25 = 0

        m_IsOnlySteelContributing_10 = False : m_IsOnlySteelContributing_12 = False : m_IsOnlySteelContributing_14 = False : m_IsOnlySteelContributing_16 = False : m_IsOnlySteelContributing_18 = False : m_IsOnlySteelContributing_20 = False : m_IsOnlySteelContributing_24 = False : m_IsOnlySteelContributing_25 = False

        m_IsDynamicDecisive_10 = False : m_IsDynamicDecisive_12 = False : m_IsDynamicDecisive_14 = False : m_IsDynamicDecisive_16 = False : m_IsDynamicDecisive_18 = False : m_IsDynamicDecisive_20 = False : m_IsDynamicDecisive_24 = False : m_IsDynamicDecisive_25 = False

        m_ds_Limit = 30

        'Vergleich wirklich vorh.ds < maximal möglichen ds

        'Konstenter Faktor der Druckstrebenfähigkeit - Safetyfactor CCC 1411.1996 page 124
        If m_IsArt03 AndAlso m_HDBArt = EnumDictionary.eHDBArt.HDBcomplete AndAlso m_LimitZoneC1_0d = False Then 'Art. 3.4.4.3.3.4
            m_zcf = 1.125 'Erhöhung bei formschlüssige Bewehrung
        Else
            m_zcf = 1 'Erhöhung bei formschlüssige Bewehrung
        End If
        ' zdf * VRd marks the onset of cracking. The limit is lowered to 1/2 further below for
        ' short single foundations.
        m_zdf = 3 / 4 '[-] zdf * VRd beschreibt die Rissbildung
        m_zdf_Limit = 3 / 4 'zdf/0.75 * VRd beschreibt die Rissbildung     SIA262 ISBN 3-7281-3047-2

        If m_IsArt03 Then
            'Art. 3.4.4.3.1
            m_PreFactorMaxVRdc = 3

            If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then m_PreFactorMaxVRdc = 3.5

            ' The steel shear head replaces the factors above and never drops below 2. For
            ' example, cSSH/dv = 0.1 gives 3 - 0.6 = 2.4, and any ratio of 1/6 or more gives
            ' 2. The value uses m_dv as it is at this point.
            If m_WithSteelShearHead Then m_PreFactorMaxVRdc = Math.Max(2, 3 - (m_cSSH / m_dv) * 6)

        Else
            'Art. Art. 3.4.4.3.4
            m_PreFactorMaxVRdc = 2
        End If

        ' A manual prefactor overrides every value chosen above.
        If m_IsPreFactorManually Then m_PreFactorMaxVRdc = m_PreFactorManually

        'Art. 3.3.3.4.1 Three different shear design check

        '1)	Check shear stress at critical perimeter
        '2)	Check shear stress at perimeter of shear reinforcement
        '3)	Check shear stress at perimeter of shear reinforcement reduced by 50%

        'END stress condtion

        m_Vdres = 0 'm_Vdres: max. Schubkraft, die vom Ausnahmeelement übernommen wird.
        m_Asres = 0
        m_uint = 0 '[m]

        'Article 3.3.3.3.4	Eccentric loads
        'Abschnitt 3.3.3.3.4.1 Combination of concentric and eccentric loads

        m_k_beta = 0

        'END: Abschnitt 3.3.3.3.4

        m_cv_Factor = 1
        'Anpassungsfaktor für die Bemessungsdicke bei Dreibeiner usw.


        'Single Foundations - Zulässiges cx der Wandecke
        If m_SlabTyp = EnumDictionary.eSlabTyp.SingleFoundation Then
            ' ax is the smaller of the two free distances from the column to the foundation
            ' edge. For example, with lx = 2000 and A = 400 it is 800, and with ly = 1800 and
            ' B = 400 it is 700, so ax = 700.
            m_ax = (m_lx - m_A) / 2

            Select Case m_Fall
                Case 1 'Column
                    m_ax = System.Math.Min(m_ax, (m_ly - m_B) / 2)
                Case 5 'CollisionColumn
                    m_ax = System.Math.Min(m_ax, (m_ly - m_A) / 2)
                Case 10 'Blade
                    m_ax = System.Math.Min(m_ax, (m_ly - m_B) / 2)

                Case Else
                    ' Single foundations support only Fall 1, 5 and 10. Any other case throws,
                    ' so InitValues fails before any result is produced.
                    Throw New NotImplementedException()
            End Select

            ' This uses m_d rather than m_dv. For example, ax = 500 and d = 300 give 1.67,
            ' which lowers the limit from 3/4 to 1/2.
            If m_ax / m_d <= 2 Then m_zdf_Limit = 1 / 2


            m_zcf = 0.8 'Gilt im AA bis 0.5*dv -> In foldschr. Profile also bis ca. 0.9*dv, im SF bis 1.3*dv,    Quelle: Rabbat-SIA262, Seite 102
            ' The anchorage length is limited so that half of dv still fits inside ax.
            m_maxls = m_ax - 0.5 * m_dv
            ' The 95 is subtracted from ax before dividing by dv, and the result never exceeds
            ' 0.8. For example, ax = 700 and dv = 600 give 1.008, so 0.8 applies, while ax =
            ' 400 gives 305/600 = 0.51.
            m_zcf = System.Math.Min(m_zcf, (m_ax - 95) / m_dv)

        ElseIf m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then

            m_zcf = 0.8 'Gilt im AA bis 0.5*dv -> In foldschr. Profile also bis ca. 0.9*dv, im SF bis 1.3*dv,    Quelle: Rabbat-SIA262, Seite 102
        End If

        'Verlangte Aufnahme der max. VEd im AA

        m_VEd_AA = 0 : m_VRdc_AA = 0 : m_VEd_AA_DIV_VRdc_AA = 0

        'Nur Elemente innerhalb mehr als 1/2 dv sollen Ua im Rundschnitt aufnehmen.

        m_IsUaRequired = True 'Versucht um rechteckige Elemente zuzulassen. Werden durch SIA sonst nicht

        m_VRdc_Vd = 0


        'Art. 3.3.4.5.5 Zone C
        m_deltaVEdSlab_a = 0
        'Art. 3.3.4.5.6 Zone D
        m_deltaVEdSigma0_qD_a = 0

        ' nc = 2 applies to the distance a = 1.5 dv from the inner core edge.
        m_nc = 2 'nc für Abstand a = 1.5 dv zum Innenkernrand
        m_IsVdsLEVdDiv2 = False

        m_l_bar_x = 0
        m_l_bar_y = 0
        m_l_bar_x_Slablength = 0
        m_l_bar_y_Slablength = 0
        m_l_bar_x_Formula = String.Empty
        m_l_bar_y_Formula = String.Empty
        m_l_bar_x_Slablength_Formula = String.Empty
        m_l_bar_y_Slablength_Formula = String.Empty

        m_A_sw_min = 0

    End Sub

    ''' <summary>
    ''' 3.3.3.3  Masses
    ''' mSd : In SIA 262 wird nicht vom durchschnittlichen Abstand zwischen Auflagerkraft und den Auflagerlinie ausgegangen.
    ''' Dieser setzt sich aus dem Abstand 1/a0d und dem Lastausmittigkeit zusammen.
    ''' ''' 2023-02-23 Schnittgröße mSd,y : Bei der Berechnung von Auflagern müssen für alle Auflagerkräfte alle Schnittgrößen berücksichtigt werden 
    ''' </summary>
    ''' <param name="V"></param>
    Private Sub Get_mSd(V As Double, Index As EnumDictionary.eSIA262_Value)
        ' At approximation level 1 the design moments are taken equal to the resistance
        ' moments mRd, and the load V is ignored.
        If m_ApproximationLevel = 1 Then
            m_mSd_x(Index) = m_mRd_x
            m_mSd_y(Index) = m_mRd_y
            Exit Sub
        End If


        ' A Fall value not listed leaves m_mSd_x and m_mSd_y at this Index unchanged.
        Select Case m_Fall
            Case 1, 5, 10
                If Me.IsCompareMoments_Manual Then
                    m_a0d_x = Me.a0dx_Manual
                    m_a0d_y = Me.a0dy_Manual
                Else
                    m_a0d_x = 8
                    m_a0d_y = 8
                End If
                ' mSd = V * (1/a0d + |e|/(2*bs)), with e_ux paired with bsy and e_uy paired
                ' with bsx. For example, V = 1000, a0d = 8, e = 0.2 and bs = 2 give 1000 *
                ' (0.125 + 0.05) = 175. A manual a0d of zero makes 1/a0d infinite in Double
                ' arithmetic.
                m_mSd_x(Index) = V * (1 / m_a0d_x + Math.Abs(_e_ux) / (2 * m_bsy))
                m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(_e_uy) / (2 * m_bsx))

            Case 2, 6
                Dim minA As Double = 4  '[m] Richtwert für einen Mimimalabstand zwischen Auf- und Gegenauflager
                If IsCompareMoments_Manual Then
                    m_a0d_x = a0dx_Manual
                    m_a0d_y = a0dy_Manual
                    ' In Fall 2 and 6 the manual minimum is taken from the x value. Fall 3
                    ' below takes it from y instead.
                    minA = a0dx_Min_Manual
                Else
                    m_a0d_x = 8
                    m_a0d_y = 8
                End If

                If m_InnerPerimeterOptions = SIA2622013CalcOption.InnerPerimeterOptions.Momentenschwerpunkt Then
                    ' The result never falls below V/minA. For example, V = 1000 with minA = 4
                    ' gives at least 250. In this branch the y-direction term uses the full
                    ' bsx, not half of it.
                    m_mSd_x(Index) = Math.Max(V * (1 / m_a0d_x + Math.Abs(_e_ux) / (2 * m_bsy)), V / minA)
                    ' 0.43 times sqrt(4/pi * Acrit), which is 0.43 times the diameter of a
                    ' circle with area Acrit. For example, Acrit = 1 gives a diameter of 1.128
                    ' and an eccentricity of 0.485.
                    Dim eu_tp = 0.43 * Math.Sqrt(4 / Math.PI * CalAcrit()) 'eu: Ausmittigkeit der Kräfteschwerpunkt 
                    m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(eu_tp) / m_bsx)
                Else
                    m_mSd_x(Index) = Math.Max(V * (1 / m_a0d_x + Math.Abs(_e_ux) / (2 * m_bsy)), V / minA)
                    m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(_e_uy) / m_bsx)
                End If

            Case 3
                Dim minA As Double = 4  '[m] Richtwert für einen Mimimalabstand zwischen Auf- und Gegenauflager
                If IsCompareMoments_Manual Then
                    m_a0d_x = a0dx_Manual
                    m_a0d_y = a0dy_Manual
                    minA = a0dy_Min_Manual
                Else
                    m_a0d_x = 8
                    m_a0d_y = 8
                End If

                If m_InnerPerimeterOptions = SIA2622013CalcOption.InnerPerimeterOptions.Momentenschwerpunkt Then
                    Dim eu_tp = 0.43 * Math.Sqrt(4 / Math.PI * CalAcrit()) 'eu: Ausmittigkeit der Kräfteschwerpunkt 
                    m_mSd_x(Index) = V * (1 / m_a0d_x + Math.Abs(eu_tp) / m_bsy)
                    m_mSd_y(Index) = Math.Max(V * (1 / m_a0d_y + Math.Abs(_e_uy) / (2 * m_bsx)), V / minA)
                Else
                    m_mSd_x(Index) = V * (1 / m_a0d_x + Math.Abs(_e_ux) / m_bsy)
                    m_mSd_y(Index) = Math.Max(V * (1 / m_a0d_y + Math.Abs(_e_uy) / (2 * m_bsx)), V / minA)
                End If

            Case 9, 11 'Scheibenperimeter
                Dim minA As Double = 4  '[m] Richtwert für einen Mimimalabstand zwischen Auf- und Gegenauflager
                If IsCompareMoments_Manual Then
                    m_a0d_x = a0dx_Manual
                    m_a0d_y = a0dy_Manual
                    minA = a0dx_Min_Manual
                Else
                    m_a0d_x = 8
                    m_a0d_y = 8
                End If

                If m_InnerPerimeterOptions = SIA2622013CalcOption.InnerPerimeterOptions.Momentenschwerpunkt Then
                    m_mSd_x(Index) = Math.Max(V * (1 / m_a0d_x + Math.Abs(_e_ux) / (2 * m_bsy)), V / minA)
                    ' The Scheibenperimeter uses 0.333 instead of the 0.43 used in Fall 2, 3
                    ' and 6.
                    Dim eu_tp = 0.333 * Math.Sqrt(4 / Math.PI * CalAcrit()) 'eu: Ausmittigkeit der Kräfteschwerpunkt 
                    m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(eu_tp) / m_bsx)
                Else
                    m_mSd_x(Index) = Math.Max(V * (1 / m_a0d_x + Math.Abs(_e_ux) / (2 * m_bsy)), V / minA)
                    m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(_e_uy) / m_bsx)
                End If

            Case 8
                'Kantenstütze
                If Me.IsCompareMoments_Manual Then
                    m_a0d_x = Me.a0dx_Manual
                    m_a0d_y = Me.a0dy_Manual
                Else
                    ' The edge column uses 6 as its default a0d, where the other cases use 8.
                    m_a0d_x = 6
                    m_a0d_y = 6
                End If

                m_mSd_x(Index) = V * (1 / m_a0d_x + Math.Abs(_e_ux) / (m_bsy))
                m_mSd_y(Index) = V * (1 / m_a0d_y + Math.Abs(_e_uy) / m_bsx)

                'Fall bottom plate = 4 (4 columns) and FallA = 7 (2 oder 3 Secondary columns)
            Case 4, 7
                'Zwei Stützen Kreisbewehrung 27.01.2015
                Dim minAx As Double = 2  '[m] Richtwert für einen Mimimalabstand zwischen Auf- und Gegenauflager
                Dim minAy As Double = 2  '[m] Richtwert für einen Mimimalabstand zwischen Auf- und Gegenauflager
                If Me.IsCompareMoments_Manual Then
                    m_a0d_x = Me.a0dx_Manual
                    m_a0d_y = Me.a0dy_Manual
                    minAx = a0dx_Min_Manual
                    minAy = a0dy_Min_Manual
                Else
                    m_a0d_x = 8
                    m_a0d_y = 8
                End If
                ' In Fall 4 and 7 both directions have a floor, and the default minimum
                ' distance is 2 instead of 4.
                m_mSd_x(Index) = Math.Max(V * (1 / m_a0d_x + Math.Abs(_e_ux) / (m_bsy)), V / minAx)
                m_mSd_y(Index) = Math.Max(V * (1 / m_a0d_y + Math.Abs(_e_uy) / m_bsx), V / minAy)

        End Select

    End Sub

    ''' <summary>
    ''' 3.3.3.2	Minimum reinforcement in areas of punching
    ''' </summary>
    Public Sub Get_min_rohM()
        '-----------------------------------------------------------------
        'Diese Bewehrung ist nur als Taschenbewehrung einzubetten. Zur BG bezieht sich nur roh_x min
        'Generell Vd min (vom SOF) 
        'Min. Mind. 12E
        'Für es ist zwingend die Taschenbewehrung auf die min. Mind. 12E festzulegen
        '-----------------------------------------------------------------
        Dim mSd As Double

        'Mindestbewehrung der zugehörigen Platte um Durchstanzbewehrung sinnvoll einbauen zu können.
        Dim dv As Double = m_d
        Select Case m_Fall
                'Fall 1  mit Innenstütze (Gruppe I) und Basisstütze (Gruppe II)
            Case 1, 5, 10

                'Case Fall A und Fall B (allseitig eingespannt)
                Dim Vd_min As Double = 1 / 8 * m_VEd_Input
                ' Half of the share Vd_min of the input load, divided by the lever arm 0.9*dv
                ' times fsd. Here dv is m_d, not m_dv. The share is 1/8 of VEd in both
                ' directions for Fall 1, 5 and 10.
                mSd = 1 / 2 * Vd_min * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                m_min_roh_x = mSd / (dv * 1000) '[1] kein %
                m_min_roh_y = m_min_roh_x
            ' In Fall 2, 6, 9 and 11 the x direction takes 1/4 of VEd and y takes 1/8.
            Case 2, 6, 9, 11 'Fall 2, Fall D, Fall 9 (Ecke und Rand)

                'Case Fall D, Fall B und Ecke-Rand,
                Dim VdMin_x As Double = 1 / 4 * m_VEd_Input
                mSd = 1 / 2 * VdMin_x * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_x = mSd / (dv * 1000) '[1] kein %

                'Fall E, Fall K....:  X ist Kopfbewehrung
                Dim VdMin_y As Double = 1 / 8 * m_VEd_Input
                mSd = 1 / 2 * VdMin_y * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_y = mSd / (dv * 1000) '[1] kein %


            ' Fall 3 swaps the shares: x takes 1/8 and y takes 1/4.
            Case 3
                'Case Fall D (Rand), Fall E... (y ist Kopfbewehrung)
                Dim VdMin_x As Double = 1 / 8 * m_VEd_Input
                mSd = 1 / 2 * VdMin_x * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_x = mSd / (dv * 1000) '[1] kein %

                'Fall F und G (umlaufende Riegel) y ist Kopfbewehrung
                Dim VdMin_y As Double = 1 / 4 * m_VEd_Input
                mSd = 1 / 2 * VdMin_y * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_y = mSd / (dv * 1000) '[1] kein %




            ' Fall 8 takes 1/6 of VEd in both directions.
            Case 8 'Fall J And Fall C
                Dim VdMin_x As Double = m_VEd_Input / 6
                mSd = 1 / 2 * VdMin_x * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_x = mSd / (dv * 1000) '[1] kein %
                'Fall A and Fall B 
                Dim VdMin_y As Double = m_VEd_Input / 6
                mSd = 1 / 2 * VdMin_y * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_y = mSd / (dv * 1000) '[1] kein %

                'Fall B bottom ' SIA, page108, Ergänzendes Skript Anhang 3, Ergänzungen zur Durchstanzbemessung nach SIA 262 Februar 2004
            Case 4, 7 'Fall A bottom
                'Fall A and Fall B 
                Dim VdMin_x As Double = 1 / 2 * m_VEd_Input
                mSd = 1 / 2 * VdMin_x * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_x = mSd / (dv * 1000) '[1] kein %
                'Fall A and Fall B 
                Dim VdMin_y As Double = 1 / 2 * m_VEd_Input
                mSd = 1 / 2 * VdMin_y * 1000000000 / (0.9 * dv * m_fsd) '[mm2/m]
                '[mm2/m]
                m_min_roh_y = mSd / (dv * 1000) '[1] kein %

        End Select

        ' The ratio is scaled by 1/10000 and then rounded to two decimals.
        m_min_roh_x = MathPlus.RoundUp(m_min_roh_x / 10000, 2)
        m_min_roh_y = MathPlus.RoundUp(m_min_roh_y / 10000, 2)

    End Sub

    Protected Overrides Function Get_erfls() As Boolean


        ' Calculation_erfls works on m_VEd and the dynamic extremes in place. They are saved
        ' here and restored afterwards, so the steps that follow see the input values again
        ' whatever the calculation left in them.
        Dim m_VEd_ As Double = m_VEd
        Dim m_VEddynMax_ As Double = m_VEddynMax
        Dim m_VEddynMin_ As Double = m_VEddynMin

        ' The result is False when the dynamic check fails, or when even the maximum ls cannot
        ' carry VEd.
        Dim Result As Boolean = Calculation_erfls()

        m_VEd = m_VEd_  'Back to input value
        m_VEddynMax = m_VEddynMax_
        m_VEddynMin = m_VEddynMin_

        Return Result
    End Function

    Private Function Calculation_erfls() As Boolean

        m_ke_out_req = m_ke
        m_ke_out_prov = m_ke  'Keine Schnittgrößenoptimierung

        Calculation_erfls = True

        If Get_erfls_Dyn() = False Then
            Calculation_erfls = False
        Else
            m_ls = 0.0
            Get_ua()
            Get_VRd_a()

            ' With ls = 0 the resistance VRdc(2) already covers VEd, so no anchorage length is
            ' needed and the search below is skipped.
            If m_VEd <= Me.m_VRdc(2) Then
                Call SetGet_erflsValues()
            Else
                'Da für m_VRdc[1] m_ls mitberücksichtigt wird, Wert quasi auf maximales ls setzen, welches erfüllt werden müsste.
                'Maximales abtragbares Moment bestimmen.
                m_ls = Me.Maxls_n_x_dm * m_dv
                Get_ua()
                Get_VRd_a() 'Neue VRdc-Werte mit geänderter ls 
                'ls ist nicht innerhalb m_VRdc(2) (VRd,a)
                If m_VEd > Me.m_VRdc(2) Then 'm_VRdc(2) >=VRd
                    Calculation_erfls = False
                    m_ErrorCode = 1020
                    ' The request is only raised outside data write-back, so writing results
                    ' back does not prompt the user.
                    If Not m_IsDataWritingBack Then
                        OnRequesting(New ParameterRequest(Of OkRequest)("lsGreaterMaxls", OkRequest.Ok, New KeyValuePair(Of String, Double)("n_x_dm", Me.Maxls_n_x_dm)))
                    End If
                    Call Reporting.WriteLine($"{NameOf(m_ke_red)} = {Me.m_ke_out_prov}")
                Else
                    'Sichergehen, dass die Iteration innerhalb des Intervals stattfindet

                    Dim minls As Double = 0
                    Dim maxls As Double = Me.Maxls_n_x_dm * m_dv

                    'Das nötige ls wird iterativ innerhalb des Intervals gefunden

                    m_ls = (maxls - minls) / 10 + minls

                    ' The search narrows the interval by moving the trial ls one tenth of the
                    ' way toward the bound that still applies. For example, with Maxls_n_x_dm
                    ' = 2 and dv = 300 the interval is 0 to 600 and the first trial is 60. A
                    ' trial that passes becomes the new upper bound and a failing one becomes
                    ' the new lower bound. The interval shrinks every pass, and the loop stops
                    ' once the bounds are within 0.01 of each other.
                    While (System.Math.Abs(maxls - minls) > 0.01)

                        Call Get_ua()   'm_VRdc werte werden neu errechnet.
                        Call Get_VRd_a()

                        ' The comparison is strict, so a trial where VEd exactly equals
                        ' VRdc(2) counts as insufficient and raises the lower bound.
                        If (m_VEd < m_VRdc(2)) Then
                            maxls = m_ls
                            m_ls = m_ls - (m_ls - minls) / 10
                        Else
                            minls = m_ls
                            m_ls = (maxls - m_ls) / 10 + m_ls
                        End If

                    End While

                End If

            End If

        End If

        Return Calculation_erfls

    End Function

    Private Sub Get_VRd_a()
        ' Without an argument, the resistance is evaluated for the e_ua value slot.
        Get_VRd_a(EnumDictionary.eSIA262_Value.e_ua)
    End Sub


#End Region

End Class
