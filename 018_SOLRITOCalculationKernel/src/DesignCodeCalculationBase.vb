' Holds the shared input, intermediate and result state of a design-code calculation in protected
' fields and exposes it through properties and the implemented interfaces, while derived classes
' supply Calculation, Start, IsBladeColumn and BladeColumnRequest. The constructor stores the two
' service containers, calls Clear and fills the m_GrenzeZoneC entries. Helper objects and services
' are then resolved lazily from those containers and cached in non-serialized fields. Setting
' Beton derives the concrete strength values and setting beta derives its factor. MainRefresh
' re-evaluates the blade-column flags and notifies listeners and the derived class when the flags
' or the unit case change.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Common
Imports SellaVia.TestWriter.Contracts
Imports SOLRITO.Project
''' <summary>
''' Fields without NonSerialized are written, but the cached helper and service references are not.
''' After deserialization those are Nothing and their getters look them up again, which needs
''' ServiceContainer and CalculationKernelService to have been assigned again.
''' </summary>
<Serializable>
Public MustInherit Class DesignCodeCalculationBase
    Implements SOLRITO.Contracts.IDesignCodeValuesCalculation, IModelForCalculationOfPerimeter, IDesignCodeCalculation, SOLRITO.Contracts.IRefresh, IDesignCodeValues

    ''' <summary>
    ''' Raised only through OnRequesting, which wraps the request in RequestEventArgs with this
    ''' instance as sender.
    ''' </summary>
    Public Event Requesting(ByVal sender As Object, ByVal e As SOLRITO.Contracts.RequestEventArgs) Implements SOLRITO.Contracts.IRequesting.Requesting

    ''' <summary>
    ''' Raised through OnPropertyChanged, whose property names carry the runtime type name as a
    ''' prefix.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Written only by SetIsRepeated and read through IsRepeated; nothing in this class acts on it.
    ''' </summary>
    Protected m_IsRepeated As Boolean
    ''' <summary>
    ''' While True, MainRefresh still raises PropertyChanged for blade-column changes but skips
    ''' BladeColumnRequest.
    ''' </summary>
    Protected m_IsDataWritingBack As Boolean = False
    Protected m_WithHDB As Boolean
    ''' <summary>
    ''' Backs UnitCase; MainRefresh compares it with m_LastBladeColumnGeoCase to notice a changed
    ''' case.
    ''' </summary>
    Protected m_Fall As Integer
    Protected m_Beton As String
    ''' <summary>
    ''' Parsed from the Beton text. Clear resets it to 0, so a Beton value without "C" and "/"
    ''' leaves fck at 0 or at whatever it held before.
    ''' </summary>
    Protected m_fck As Double
    ''' <summary>
    ''' Written only by the Beton setter as m_Alfa * fck / (GAMMA_C * GAMMAstrich_C), and Clear does
    ''' not reset it.
    ''' </summary>
    Protected m_fcd As Double
    Protected m_n1 As Byte
    ''' <summary>
    ''' Not assigned anywhere in this class. It must hold its value before Beton is set, because fcd
    ''' is computed only in that setter and a zero here makes fcd 0.
    ''' </summary>
    Protected m_Alfa As Double
    Protected m_GAMMA_C As Double
    Protected m_GAMMAstrich_C As Double
    Protected m_SIGMA_cp As Double
    Protected m_fyk As Double
    Protected m_fyd As Double
    Protected m_GAMMA_S As Double
    Protected m_Is_As_necessary As Boolean
    Protected m_h As Double
    Protected m_d As Double
    Protected m_A As Double
    Protected m_B As Double
    Protected m_a1 As Double
    Protected m_b1 As Double
    Protected m_c As Double
    Protected m_E As Double
    ''' <summary>
    ''' Degrees as given, returned by c_Angle and e_Angle without conversion. Both default to 0 and
    ''' Clear leaves them alone.
    ''' </summary>
    Protected m_c_AngleDEG As Double = 0.0
    Protected m_E_AngleDEG As Double = 0.0
    Protected m_roh As Double
    Protected m_roh_crit As Double
    Protected m_min_roh_M As Double
    Protected m_min_roh_Mx As Double
    Protected m_min_roh_My As Double
    Protected m_RhoProvider As IRho
    Protected m_erf_roh As Double
    Private m_erf_rohDIN As Double
    Private m_erf_rohZUL As Double
    Protected m_ucrit As Double
    Protected m_vorh_ua As Double
    Protected m_ua_HDB As Double
    Protected m_erf_ua_Dyn As Double
    Protected m_erf_ua_Sta As Double
    Protected m_erf_ua_HDB As Double
    Protected m_swfak As Double
    Protected m_ls As Double
    Protected m_lsDyn As Double
    Protected m_lsSta As Double
    Protected m_erf_ls As Double
    Protected m_dui As Double
    Protected m_dua As Double
    Protected m_Fall9Twisted As Boolean
    Protected m_Acrit As Double
    Protected m_SIGMA_0 As Double
    Protected m_Ka As Double
    Protected m_AsC As Double
    Protected m_AscCorrection As Double
    Protected m_vorhAsC As Double
    Protected m_S_tang_Max_Outside As Double
    Protected m_nSecCorner As Integer
    Protected m_IsBladeColumn As Boolean
    Protected m_aIsBladeColumn As Boolean
    Protected m_bIsBladeColumn As Boolean
    Protected m_CalAsInternColumn As Boolean
    Protected m_Abs1052_9 As Boolean
    Protected m_Abmin_ua As EnumDictionary.eLEF_Abmin_ua
    Protected m_maxRohLim As Byte
    Protected m_InnerPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
    Protected m_OuterPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
    Protected m_PerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
    Protected m_TempPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
    Protected m_WithImputRoh_a As Boolean = False
    Private m_WithBondVerficationInUcrit As Boolean
    Protected m_diameterX As Double
    Protected m_diameterY As Double
    Protected m_PreFactorVRdmax As Double
    Protected m_ConstructiveDIN4149 As Boolean
    Protected m_VEd As Double
    Protected m_VEd_BetaFak As Double
    Private m_VEd_Str As String
    Protected m_vEdcrit_m As Double
    Protected m_VEddynMax As Double
    Protected m_VEddynMin As Double
    Protected m_BETA As Double
    Protected m_BETAfak As Double
    Protected m_BETA_red As Double
    Protected m_BETA_red_erfls As Double
    Protected m_co As Double
    Protected m_cu As Double
    Protected zulElemabst_Aussen As Double
    Protected m_Beta_From As EnumDictionary.eLEF_InputCalculation
    ''' <summary>
    ''' Declared with upper bound 4, so it has five elements, indices 0 to 4.
    ''' </summary>
    Private m_DINOptions(4) As Integer
    Protected m_LimitDynSigmaMin_fcdflat As Double
    Protected m_VEddynMax_Vrdct As Double
    Protected m_max_nStud As Byte
    Protected m_nds10 As Integer
    Protected m_nds12 As Integer
    Protected m_nds14 As Integer
    Protected m_nds16 As Integer
    Protected m_nds18 As Integer
    Protected m_nds20 As Integer
    Protected m_nds24 As Integer
    Protected m_nds25 As Integer
    Protected m_dA As Integer
    Protected m_nStud As Integer
    Protected m_select10 As Boolean
    Protected m_select12 As Boolean
    Protected m_select14 As Boolean
    Protected m_select16 As Boolean
    Protected m_select18 As Boolean
    Protected m_select20 As Boolean
    Protected m_select24 As Boolean
    Protected m_select25 As Boolean
    Protected m_nSecoundary As Integer
    Protected m_HDBArt As EnumDictionary.eHDBArt
    Protected m_HDBcompleteAs2er3er As Boolean
    Protected m_ThreeStudC_accept As Boolean
    Protected m_Small_Interval As Boolean
    Protected m_Accept_Secoundary As Boolean
    Protected m_Is3Stud As Boolean
    Protected m_vRd_ct_m As Double
    Protected m_vRd_ct_m_crit As Double
    Protected m_VRd_ct As Double
    Protected m_vRd_max_m As Double
    ''' <summary>
    ''' Clear re-dimensions this to a single element at index 0, so it is not Nothing once the
    ''' constructor has run.
    ''' </summary>
    Protected m_VRd_ct_a() As Double
    Protected m_VRd_ct_a_HDB As Double
    Protected m_VRd_max_HDB As Double
    Protected m_VRd_sy As Double
    Protected m_SlabTyp As EnumDictionary.eSlabTyp
    Protected m_kappaS As Double
    Protected m_kappa As Double
    Protected m_nue As Double
    Protected m_ErrorCode As Integer
    Protected m_lsExisting As Double
    Protected m_ha_aufrunden As Boolean = True
    Protected m_ha As Integer
    Protected m_ld As Double
    Protected m_l As Double
    Protected m_lel1 As Double
    Protected m_lel2 As Double
    Protected m_lel3 As Double
    Protected m_lel4 As Double
    Protected m_l1 As Double
    Protected m_l2 As Double
    Protected m_l3 As Double
    Protected m_l4 As Double
    Protected m_l5 As Double
    Protected m_l6 As Double
    Protected m_l7 As Double
    Protected m_l8 As Double
    Protected m_l9 As Double
    Protected m_l10 As Double
    Protected m_l11 As Double
    Protected m_l12 As Double
    Protected m_lu As Double
    Protected m_SK As Boolean = False
    Protected m_typ As String = String.Empty
    Protected m_typinnen As String = String.Empty
    Protected m_typaussen As String = String.Empty
    ''' <summary>
    ''' Five entries, indices 0 to 4. The constructor fills only 1 to 4, so entry 0 keeps its
    ''' default values.
    ''' </summary>
    Protected m_GrenzeZoneC() As GrenzeZoneC_Type = New GrenzeZoneC_Type(4) {}
    Protected m_anord As Integer = 100
    Protected zulElemabst As Double
    Protected m_Anordnungsgruppe As String
    Protected Elementteilung As Integer = 1
    Protected m_Elementanzahl As Integer
    ''' <summary>
    ''' Shared by IsOk and the Status property, so writing IsOk affects what Status reports.
    ''' </summary>
    Protected m_Status As New Status

    ''' <summary>
    ''' Returns the manual value only when the plus service exists, is enabled and flags a manual
    ''' value, otherwise 5.5. AndAlso stops at the first failing test, so a missing service is never
    ''' dereferenced.
    ''' </summary>
    Protected ReadOnly Property Maxls_n_x_dm() As Double
        Get
            If PlusService IsNot Nothing AndAlso PlusService.Enabled AndAlso PlusService.IsMaxls_n_x_dmManual Then
                Return PlusService.Maxls_n_x_dmManual
            End If
            Return 5.5
        End Get
    End Property

    Public Property IsSafeArrangement As Boolean
        Get
            Return m_IsSafeArrangement
        End Get
        Set(value As Boolean)
            m_IsSafeArrangement = value
        End Set
    End Property

    Public Property IsSpecialArrangement As Boolean
        Get
            Return m_IsSpecialArrangement
        End Get
        Set(value As Boolean)
            m_IsSpecialArrangement = value
        End Set
    End Property

    ReadOnly Property Acrit() As Double
        Get
            Return m_Acrit
        End Get
    End Property

    Public Property Combination As String
        Get
            Return m_Combination
        End Get
        Set(value As String)
            m_Combination = value
        End Set
    End Property

    ''' <summary>
    ''' Reads m_Status.OK but writes m_Status.setOK. Whether a write shows up in the next read
    ''' depends on the Status class.
    ''' </summary>
    Public Property IsOk() As Boolean
        Get
            Return m_Status.OK
        End Get
        Set(value As Boolean)
            m_Status.setOK = value
        End Set
    End Property

    Public Property IsSpecificationOfArrangement As Boolean
        Get
            Return m_IsSpecificationOfArrangement
        End Get
        Set(value As Boolean)
            m_IsSpecificationOfArrangement = value
        End Set
    End Property

    Public Property IsSpecificationOfDiameter As Boolean
        Get
            Return m_IsSpecificationOfDiameter
        End Get
        Set(value As Boolean)
            m_IsSpecificationOfDiameter = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved from ServiceContainer on first read and then cached. The constructor already
    ''' fetches it, so this lookup only repeats when that fetch returned Nothing or after
    ''' deserialization.
    ''' </summary>
    Protected ReadOnly Property StudrailPosition As IStudrailPositionService


        Get
            If m_StudrailPositionService Is Nothing Then
                m_StudrailPositionService = ServiceContainer.GetService(Of IStudrailPositionService)()
            End If
            Return m_StudrailPositionService
        End Get
    End Property

    ''' <summary>
    ''' Comes from ReportingServiceFactory rather than from ServiceContainer, unlike the other
    ''' services here.
    ''' </summary>
    Protected ReadOnly Property Reporting As IReportingService
        Get
            If m_Reporting Is Nothing Then
                m_Reporting = ReportingServiceFactory.GetReportingService()
            End If
            Return m_Reporting
        End Get
    End Property
    Protected ReadOnly Property PerimeterService As IPerimeterService
        Get
            If m_PerimeterService Is Nothing Then
                m_PerimeterService = ServiceContainer.GetService(Of IPerimeterService)()
            End If
            Return m_PerimeterService
        End Get
    End Property

    ''' <summary>
    ''' Reads PerimeterService first so m_PerimeterService is loaded before it is used. Returns
    ''' Nothing when the lookup yields no perimeter service.
    ''' </summary>
    Protected ReadOnly Property PerimeterCalculation As IPerimeterCalculation
        Get
            If PerimeterService IsNot Nothing Then
                Return m_PerimeterService.PerimeterCalculation
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Not fetched by the constructor, only here on first read. It may be Nothing, which
    ''' Maxls_n_x_dm tolerates.
    ''' </summary>
    Protected ReadOnly Property PlusService As IPlusService
        Get
            If m_PlusService Is Nothing Then
                m_PlusService = ServiceContainer.GetService(Of IPlusService)()
            End If
            Return m_PlusService
        End Get
    End Property

    ReadOnly Property PerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
        Get
            Return m_PerimeterType
        End Get

    End Property
    ReadOnly Property InnerPerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType
        Get
            Return m_InnerPerimeterType
        End Get

    End Property
    ReadOnly Property aIsBladeColumn As Boolean
        Get
            Return m_aIsBladeColumn
        End Get
    End Property

    ReadOnly Property bIsBladeColumn As Boolean
        Get
            Return m_bIsBladeColumn
        End Get
    End Property
    ''' <summary>
    ''' This and the following helper getters ask CalculationKernelService for their object on first
    ''' read and cache it, so every later read on this instance returns the same object.
    ''' </summary>
    Protected ReadOnly Property ST() As clsSOLRITO_Stütze

        Get
            If _St Is Nothing Then _St = CalculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
            Return _St
        End Get

    End Property

    Protected ReadOnly Property St0() As clsSOLRITO_St0

        Get
            If _St0 Is Nothing Then _St0 = CalculationKernelService.GetService(Of clsSOLRITO_St0)(GetType(clsSOLRITO_St0))
            Return _St0
        End Get

    End Property

    Protected ReadOnly Property PL() As clsSOLRITO_Platte

        Get
            If _PL Is Nothing Then _PL = CalculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
            Return _PL
        End Get

    End Property

    Protected ReadOnly Property PlusRTF() As IOutText

        Get
            If _PlusRTF Is Nothing Then _PlusRTF = CalculationKernelService.GetService(Of IOutText)(GetType(IOutText))
            Return _PlusRTF
        End Get

    End Property

    Protected ReadOnly Property PLUS() As clsHDB_PLUS
        Get
            If _Plus Is Nothing Then _Plus = CalculationKernelService.GetService(Of clsHDB_PLUS)(GetType(clsHDB_PLUS))
            Return _Plus
        End Get
    End Property

    Protected ReadOnly Property InRS() As clsSOLRITO_u

        Get
            If _InRS Is Nothing Then _InRS = CalculationKernelService.GetService(Of clsSOLRITO_u)(GetType(clsSOLRITO_u))
            Return _InRS
        End Get

    End Property

    Protected ReadOnly Property Bemess() As clsBemess

        Get
            If _Bemess Is Nothing Then _Bemess = CalculationKernelService.GetService(Of clsBemess)(GetType(clsBemess))
            Return _Bemess
        End Get

    End Property

    Protected ReadOnly Property Öffnungen() As clsHDB_DATA_Öffnungen

        Get
            If _Öffnungen Is Nothing Then _Öffnungen = CalculationKernelService.GetService(Of clsHDB_DATA_Öffnungen)(GetType(clsHDB_DATA_Öffnungen))
            Return _Öffnungen
        End Get

    End Property

    ''' <summary>
    ''' SetStudAvailable indexes the returned object with a number for each selection flag.
    ''' </summary>
    Protected ReadOnly Property AV() As clsHDB_Availability

        Get
            If _AV Is Nothing Then _AV = CalculationKernelService.GetService(Of clsHDB_Availability)(GetType(clsHDB_Availability))
            Return _AV
        End Get

    End Property

    ReadOnly Property VRd_sy() As Double
        Get
            Return m_VRd_sy
        End Get

    End Property

    ReadOnly Property Elementanzahl() As Integer
        Get
            Return m_Elementanzahl
        End Get
    End Property

    ReadOnly Property TypInnen() As String

        Get
            Return m_typinnen
        End Get

    End Property

    ReadOnly Property TypAussen() As String

        Get
            Return m_typaussen
        End Get

    End Property

    Property Anordnungsgruppe() As String

        Get
            Return m_Anordnungsgruppe
        End Get

        Set(ByVal value As String)
            m_Anordnungsgruppe = value
        End Set

    End Property

    ReadOnly Property VRd_ct_a_HDB() As Double

        Get
            Return m_VRd_ct_a_HDB
        End Get

    End Property

    ReadOnly Property ka() As Double

        Get
            Return m_Ka
        End Get

    End Property

    ReadOnly Property BETA_red() As Double

        Get
            Return m_BETA_red
        End Get

    End Property

    ReadOnly Property BETA_red_erfls() As Double

        Get
            Return m_BETA_red_erfls
        End Get

    End Property

    ReadOnly Property BetaFak() As Double
        Get
            Return m_BETAfak
        End Get
    End Property

    ReadOnly Property Is_As_necessary() As Boolean

        Get
            Return m_Is_As_necessary
        End Get

    End Property

    ReadOnly Property lsExisting() As Double

        Get

            Return m_lsExisting

        End Get

    End Property

    ''' <summary>
    ''' Exposes m_erf_ls under a different name.
    ''' </summary>
    ReadOnly Property erf_ls_HDB() As Double

        Get
            Return m_erf_ls
        End Get
    End Property

    ReadOnly Property vorh_ua() As Double

        Get
            Return m_vorh_ua
        End Get

    End Property

    ReadOnly Property ua_HDB() As Double

        Get
            ' This returns m_erf_ua_HDB, not m_ua_HDB.
            Return m_erf_ua_HDB
        End Get

    End Property

    ReadOnly Property VRd_max_HDB() As Double

        Get
            Return m_VRd_max_HDB
        End Get

    End Property

    ReadOnly Property vRd_ct_m_crit() As Double

        Get
            Return m_vRd_ct_m_crit
        End Get

    End Property

    ReadOnly Property vRd_ct_m() As Double

        Get
            Return m_vRd_ct_m
        End Get

    End Property

    ReadOnly Property VRd_ct() As Double

        Get
            Return m_VRd_ct
        End Get

    End Property

    ReadOnly Property vEdcrit_m() As Double

        Get
            Return m_vEdcrit_m
        End Get

    End Property
    ReadOnly Property kappa() As Double

        Get
            Return m_kappa
        End Get

    End Property
    ReadOnly Property ucrit() As Double

        Get
            Return m_ucrit
        End Get

    End Property

    Public Property VEd_Str() As String

        Get
            Return m_VEd_Str
        End Get

        Set(ByVal Value As String)
            m_VEd_Str = Value
        End Set

    End Property

    Public Property Fall9Twisted() As Boolean

        Get
            Return m_Fall9Twisted
        End Get
        Set(ByVal value As Boolean)
            m_Fall9Twisted = value
        End Set

    End Property

    Public Property SlabTyp() As EnumDictionary.eSlabTyp

        Get
            Return m_SlabTyp
        End Get
        Set(ByVal value As EnumDictionary.eSlabTyp)

            m_SlabTyp = value

        End Set
    End Property

    Public Overridable Property HDBArt() As EnumDictionary.eHDBArt

        Get
            Return m_HDBArt
        End Get

        Set(ByVal value As EnumDictionary.eHDBArt)

            m_HDBArt = value

        End Set

    End Property

    Public Property SIGMA_0() As Double

        Get
            Return m_SIGMA_0
        End Get

        Set(ByVal Value As Double)
            m_SIGMA_0 = Value
        End Set

    End Property

    ''' <summary>
    ''' Trims the value, then extracts fck only when the text contains both an upper-case "C" and
    ''' "/". For example, "C30/37" becomes "30/37" after every "C" is removed and yields fck = 30. A
    ''' Nothing value throws at Trim, and a first part that CDbl cannot convert throws.
    ''' </summary>
    Public Overridable Property Beton() As String

        Get
            Return m_Beton
        End Get

        Set(ByVal Value As String)

            Dim tmp As Integer

            m_Beton = Value.Trim


            tmp = UCase(m_Beton).IndexOf("C")

            If m_Beton.Contains("C") And (m_Beton.Contains("/")) Then

                m_fck = CDbl(m_Beton.Replace("C", "").Split("/"c)(0))


            End If


            ' GAMMA_C is fixed at 1.5, and the second factor stays 1 below fck 55. From 55 on it
            ' grows: fck = 60 gives 1 / (1.1 - 0.12) ≈ 1.0204.
            m_GAMMA_C = 1.5

            If m_fck >= 55 Then
                m_GAMMAstrich_C = 1 / (1.1 - m_fck / 500)
            Else
                m_GAMMAstrich_C = 1
            End If

            ' For fck = 30 this gives fcd = m_Alfa * 30 / 1.5 = 20 * m_Alfa, and for fck = 60
            ' about 39.2 * m_Alfa. Setting Beton again is the only way fcd follows a later change
            ' of m_Alfa.
            m_fcd = (m_Alfa * m_fck) / (m_GAMMA_C * m_GAMMAstrich_C)

        End Set

    End Property

    Public Property co() As Double

        Get
            Return m_co
        End Get

        Set(ByVal Value As Double)
            m_co = Value
        End Set

    End Property

    Public Property cu() As Double

        Get
            Return m_cu
        End Get

        Set(ByVal Value As Double)
            m_cu = Value
        End Set

    End Property

    Public Property DiameterX As Double
        Get
            Return m_diameterX
        End Get
        Set(ByVal Value As Double)
            m_diameterX = Value
        End Set
    End Property

    Public Property DiameterY As Double
        Get
            Return m_diameterY
        End Get
        Set(ByVal Value As Double)
            m_diameterY = Value
        End Set
    End Property

    Public Property WithImputRoh_a As Boolean
        Get
            Return m_WithImputRoh_a
        End Get
        Set(ByVal Value As Boolean)
            m_WithImputRoh_a = Value
        End Set
    End Property

    Public Property roh() As Double

        Get
            Return m_roh
        End Get

        Set(ByVal Value As Double)
            m_roh = Value
        End Set

    End Property

    ''' <summary>
    ''' Soll gesetzt werden für externen Rho-Lieferanten
    ''' </summary>
    Public Property RhoProvider() As IRho
        Get
            Return m_RhoProvider
        End Get

        Set(ByVal Value As IRho)
            m_RhoProvider = Value
        End Set

    End Property

    Public Property roh_crit() As Double

        Get
            Return m_roh_crit
        End Get

        Set(ByVal Value As Double)
            m_roh_crit = Value
        End Set

    End Property

    Public Property Abmin_ua() As EnumDictionary.eLEF_Abmin_ua

        Get
            Return m_Abmin_ua
        End Get

        Set(ByVal value As EnumDictionary.eLEF_Abmin_ua)

            m_Abmin_ua = value

        End Set

    End Property

    Public Overridable Property VEd() As Double Implements IDesignCodeValues.VEd
        Get
            Return m_VEd
        End Get

        Set(ByVal Value As Double)
            m_VEd = Value
        End Set
    End Property

    Public Property WithHDB() As Boolean
        Get
            Return m_WithHDB
        End Get
        Set(ByVal Value As Boolean)
            m_WithHDB = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to m_Fall, the value MainRefresh tracks for blade-column case changes.
    ''' </summary>
    Public Property UnitCase() As Integer Implements IDesignCodeValues.UnitCase
        Get
            Return m_Fall
        End Get
        Set(ByVal Value As Integer)
            m_Fall = Value
        End Set
    End Property

    Public Property h() As Double Implements IDesignCodeValues.h
        Get
            Return m_h
        End Get
        Set(ByVal Value As Double)
            m_h = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to m_d; the property name differs from the field name.
    ''' </summary>
    Public Property dm() As Double Implements IDesignCodeValues.dm
        Get
            Return m_d
        End Get
        Set(ByVal Value As Double)
            m_d = Value
        End Set
    End Property
    Public Property a() As Double Implements IDesignCodeValues.a
        Get
            Return m_A
        End Get
        Set(ByVal Value As Double)
            m_A = Value
        End Set
    End Property
    Public Property b() As Double Implements IDesignCodeValues.b
        Get
            Return m_B
        End Get
        Set(ByVal Value As Double)
            m_B = Value
        End Set
    End Property
    Public Property c() As Double Implements IDesignCodeValues.c
        Get
            Return m_c
        End Get
        Set(ByVal Value As Double)
            m_c = Value
        End Set
    End Property

    Public Property c_Angle() As Double Implements IDesignCodeValues.c_Angle
        Get
            Return m_c_AngleDEG
        End Get
        Set(ByVal Value As Double)
            m_c_AngleDEG = Value
        End Set
    End Property

    Public Property e() As Double Implements IDesignCodeValues.e
        Get
            Return m_E
        End Get
        Set(ByVal Value As Double)
            m_E = Value
        End Set
    End Property

    Public Property e_Angle() As Double Implements IDesignCodeValues.e_Angle
        Get
            Return m_E_AngleDEG
        End Get
        Set(ByVal Value As Double)
            m_E_AngleDEG = Value
        End Set
    End Property


    ''' <summary>
    ''' Assigning beta also refreshes BetaFak: beta = 15 gives (100 + 15) / 100 = 1.15, and beta = 0
    ''' gives 1.0. Writing m_BETA directly skips this, which is why Clear recomputes m_BETAfak
    ''' itself.
    ''' </summary>
    Public Property beta() As Double
        Get
            Return m_BETA
        End Get
        Set(ByVal Value As Double)
            m_BETA = Value
            m_BETAfak = (100.0# + m_BETA) / 100.0#
        End Set
    End Property

    Public Property beta_From() As EnumDictionary.eLEF_InputCalculation
        Get
            Return m_Beta_From
        End Get
        Set(ByVal value As EnumDictionary.eLEF_InputCalculation)
            m_Beta_From = value
        End Set
    End Property

    ReadOnly Property ErrNr() As Integer

        Get
            Return m_ErrorCode
        End Get

    End Property


    ReadOnly Property AsC() As Double

        Get

            Return m_AsC

        End Get

    End Property

    ''' <summary>
    ''' The Friend setter limits replacement to code in the same assembly. The constructor sets it
    ''' before any service lookup.
    ''' </summary>
    Public Property ServiceContainer() As IApplicationService
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return m_applicationService
        End Get

        Friend Set(value As IApplicationService)
            m_applicationService = value
        End Set
    End Property

    ''' <summary>
    ''' Source of all the lazily cached helper objects such as ST, PL and AV; it must be set before
    ''' any of them is read.
    ''' </summary>
    Public Property CalculationKernelService As CalculationKernelServices

        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return m_calculationKernelService
        End Get

        Friend Set(value As CalculationKernelServices)
            m_calculationKernelService = value
        End Set
    End Property


    ''' <summary>
    ''' Looks up the design-code service on every read instead of caching it, and goes through
    ''' m_applicationService directly, so the container must be set.
    ''' </summary>
    Public ReadOnly Property CurrentDesignCode As SOLRITO.Project.DesignCode
        <System.Diagnostics.DebuggerStepThrough()>
        Get
            Return m_applicationService.GetService(Of SOLRITO.Contracts.IDesignCodeService).Code
        End Get
    End Property

    ''' <summary>
    ''' Backed by m_PerimeterModel, which this class never assigns; it stays Nothing unless a
    ''' derived class assigns it.
    ''' </summary>
    <CLSCompliant(False)>
    ReadOnly Property PerimeterModel As IPerimeterModel Implements IModelForCalculationOfPerimeter.PerimeterModel
        Get
            Return m_PerimeterModel
        End Get
    End Property

    Protected Sub AddServices()


    End Sub

    ''' <summary>
    ''' Resets inputs and results to neutral values. m_fcd, m_Alfa, the partial factors, the angles
    ''' and the stud selection flags keep their values. Because this is overridable and the base
    ''' constructor calls it, an override runs before the derived class's field initializers and
    ''' constructor body.
    ''' </summary>
    Public Overridable Sub Clear()


        m_Beton = ""
        m_fck = 0
        m_SIGMA_cp = 0

        m_typ = ""
        m_typinnen = ""
        m_typaussen = ""

        m_h = 0
        m_d = 0
        m_A = 0
        m_B = 0
        m_c = 0
        m_E = 0
        m_roh = 0
        m_ucrit = 0
        m_Acrit = 0
        m_SIGMA_0 = 0
        m_VEd = 0
        m_VEddynMax = 0
        m_BETA = 0
        ' With m_BETA just set to 0 this yields 1.0, keeping BetaFak consistent with beta.
        m_BETAfak = (100.0# + m_BETA) / 100.0#
        m_co = 0
        m_cu = 0
        m_vRd_ct_m = 0
        m_vRd_ct_m_crit = 0
        m_VRd_ct = 0
        m_vRd_max_m = 0
        ' ReDim without Preserve discards the old values and leaves one element at index 0.
        ReDim m_VRd_ct_a(0)
        m_VRd_sy = 0

        m_Is3Stud = False
        m_erf_ua_Sta = 0
        m_erf_ua_Dyn = 0
        m_lsSta = 0
        m_lsDyn = 0

        m_ErrorCode = 0

        ' Reset to 1, the neutral multiplier, while the other results go back to 0.
        m_AscCorrection = 1

        m_ConstructiveDIN4149 = False
        m_IsBladeColumn = False
        ' StudrailPositions returns Nothing until a calculation assigns new positions.
        m_StudrailPositions = Nothing

        m_SK = False


    End Sub

    Protected Sub OnErrorMsg(ByVal id As Integer)
        OnErrorMsg(id, String.Empty)

    End Sub

    Protected Sub OnErrorMsg(ByVal id As Integer, ByVal message As String)

    End Sub

    Protected Sub OnWaringMsg(ByVal id As Integer)

    End Sub

    Protected Sub OnWaringMsg(ByVal id As Integer, ByVal message As String)

    End Sub

    Public Function IsLANLADEX3132() As Boolean
        ' This is true only for the LANLADEX_31 and LANLADEX_32 variants.
        IsLANLADEX3132 = (HDBArt = EnumDictionary.eHDBArt.LANLADEX_31) Or (HDBArt = EnumDictionary.eHDBArt.LANLADEX_32)
    End Function

    ''' <summary>
    ''' Each flag is ANDed with the availability result for its number, so this can clear a flag but
    ''' never set one. A deselected entry stays deselected until something else sets the flag again.
    ''' And does not short-circuit, so availability is queried for all eight numbers even when a
    ''' flag is already False.
    ''' </summary>
    Public Overridable Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
        m_select10 = AV(10) And m_select10
        m_select12 = AV(12) And m_select12
        m_select14 = AV(14) And m_select14
        m_select16 = AV(16) And m_select16
        m_select18 = AV(18) And m_select18
        m_select20 = AV(20) And m_select20
        m_select24 = AV(24) And m_select24
        m_select25 = AV(25) And m_select25



    End Sub

    Protected MustOverride Sub Calculation()
    Public MustOverride Sub BladeColumnRequest()

    MustOverride Sub Start() Implements IDesignCodeCalculation.Start

    Public MustOverride Function IsBladeColumn() As Boolean Implements IBladeColumn.IsBladeColumn

    ''' <summary>
    ''' Empty hook. MainRefresh calls it after IsBladeColumn, so an override sees the freshly
    ''' updated blade-column flags.
    ''' </summary>
    Public Overridable Sub Refresh()
    End Sub

    ''' <summary>
    ''' Entry point for both IRefresh.Refresh and IDesignCodeCalculation.Refresh. The two flags are
    ''' snapshotted first so the test below can compare the values from before and after.
    ''' </summary>
    Public Sub MainRefresh() Implements SOLRITO.Contracts.IRefresh.Refresh, IDesignCodeCalculation.Refresh
        Dim Oldb1LimitLinksIsVisible As Boolean = m_aIsBladeColumn
        Dim Oldb1LimitRechtsIsVisible As Boolean = m_bIsBladeColumn

        ' The return value is discarded; only what this call or Refresh writes into
        ' m_aIsBladeColumn and m_bIsBladeColumn counts.
        IsBladeColumn()
        Refresh()

        ' And binds tighter than Or, so the test means: the a flag changed, or the b flag changed,
        ' or the case differs from the last recorded one while at least one flag is set. Example:
        ' with both flags unchanged and a set, m_Fall going from 3 to 5 fires and records 5. The
        ' same change with both flags False fires nothing, and 3 stays recorded.
        If Oldb1LimitLinksIsVisible <> m_aIsBladeColumn Or Oldb1LimitRechtsIsVisible <> m_bIsBladeColumn Or m_LastBladeColumnGeoCase <> m_Fall And (m_aIsBladeColumn Or m_bIsBladeColumn) Then
            OnPropertyChanged("IsBladeColumn")
            m_LastBladeColumnGeoCase = m_Fall
            ' During write-back only the notification goes out, yet the case has already been
            ' recorded. BladeColumnRequest is therefore not issued later for that same case unless
            ' a flag changes.
            If Not m_IsDataWritingBack Then
                BladeColumnRequest()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same field as Is_As_necessary, exposed through IDesignCodeCalculation.
    ''' </summary>
    Public ReadOnly Property IsReinforcementNessessary As Boolean Implements IDesignCodeCalculation.IsReinforcementNessessary
        Get
            Return m_Is_As_necessary
        End Get
    End Property

    ''' <summary>
    ''' Always returns empty text.
    ''' </summary>
    Public ReadOnly Property StudrailTypeBetween As String Implements ICalculationResultsHDB.StudrailTypeBetween
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property StudrailTypeInside As String Implements ICalculationResultsHDB.StudrailTypeInside
        Get
            Return TypInnen
        End Get
    End Property

    Public ReadOnly Property StudrailTypeOutside As String Implements ICalculationResultsHDB.StudrailTypeOutside
        Get
            Return TypAussen
        End Get
    End Property

    Public ReadOnly Property StudrailType As String Implements IDesignCodeCalculation.StudrailType
        Get
            ' The enum member name of HDBArt is returned as text, so renaming an enum
            ' member changes this string.
            Return m_HDBArt.ToString()
        End Get
    End Property


    Public ReadOnly Property StudrailPositions As IStudrailPositions Implements IDesignCodeCalculation.StudrailPositions
        Get
            Return m_StudrailPositions
        End Get
    End Property

    Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements IDesignCodeCalculation.PermissibleAnchorDistanceInSide
        Get
            Return Me.zulElemabst
        End Get
    End Property

    Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements IDesignCodeCalculation.PermissibleAnchorDistanceOutSide
        Get
            Return Me.zulElemabst_Aussen
        End Get
    End Property

    ''' <summary>
    ''' Returns the same Status object that IsOk reads and writes.
    ''' </summary>
    Public ReadOnly Property Status As IStatus Implements IDesignCodeCalculation.Status
        Get
            Return Me.m_Status
        End Get
    End Property

    ''' <summary>
    ''' Listeners run synchronously inside this call, before the caller continues.
    ''' </summary>
    Protected Sub OnRequesting(request As IRequest)
        RaiseEvent Requesting(Me, New SOLRITO.Contracts.RequestEventArgs(request))
    End Sub


    Public ReadOnly Property IsRepeated As Boolean Implements IDesignCodeCalculation.IsRepeated
        Get
            Return m_IsRepeated
        End Get
    End Property

    Public Property IsDataWritingBack As Boolean Implements IDesignCodeCalculation.IsDataWritingBack
        Get
            Return m_IsDataWritingBack
        End Get
        Set(value As Boolean)
            m_IsDataWritingBack = value
        End Set
    End Property

    ''' <summary>
    ''' Serves IServiceProvider from m_ServiceContainer, which is separate from ServiceContainer and
    ''' CalculationKernelService. Services registered in those two are not found here.
    ''' </summary>
    Private Function GetService(ByVal serviceType As Type) As Object Implements System.IServiceProvider.GetService
        Return m_ServiceContainer.GetService(serviceType)
    End Function

    <NonSerialized>
    Protected m_ServiceContainer As New System.ComponentModel.Design.ServiceContainer
    ''' <summary>
    ''' Starts at 0 and only MainRefresh updates it, with the unit case in force when it last
    ''' notified.
    ''' </summary>
    Private m_LastBladeColumnGeoCase As Integer = 0
    Protected m_IsSpecialArrangement As Boolean = False
    Protected m_IsSafeArrangement As Boolean = False
    <NonSerialized>
    Private _Öffnungen As clsHDB_DATA_Öffnungen = Nothing
    <NonSerialized>
    Private _AV As clsHDB_Availability = Nothing
    <NonSerialized>
    Private _Bemess As clsBemess = Nothing
    <NonSerialized>
    Private _InRS As clsSOLRITO_u = Nothing
    <NonSerialized>
    Private _Plus As clsHDB_PLUS
    <NonSerialized>
    Private _PlusRTF As IOutText
    <NonSerialized>
    Private _St As clsSOLRITO_Stütze = Nothing
    <NonSerialized>
    Private _St0 As clsSOLRITO_St0 = Nothing
    <NonSerialized>
    Private _PL As clsSOLRITO_Platte
    <NonSerialized>
    Protected m_PerimeterService As IPerimeterService = Nothing
    <NonSerialized>
    Private m_PlusService As IPlusService = Nothing
    ''' <summary>
    ''' Defaults to 1.5, and Clear does not reset it.
    ''' </summary>
    Protected m_ucrit_fac As Double = 1.5
    <NonSerialized>
    Private m_StudrailPositionService As IStudrailPositionService
    Protected m_IsSpecificationOfDiameter As Boolean = False
    Protected m_IsSpecificationOfArrangement As Boolean = False
    <NonSerialized>
    Private m_Reporting As IReportingService
    ''' <summary>
    ''' Cleared to Nothing by Clear; StudrailPositions exposes it.
    ''' </summary>
    Protected m_StudrailPositions As IStudrailPositions
    Protected m_Combination As String = String.Empty
    <NonSerialized>
    Private m_applicationService As IApplicationService
    <NonSerialized>
    Private m_calculationKernelService As CalculationKernelServices
    ''' <summary>
    ''' Created empty in the constructor; this class only creates it.
    ''' </summary>
    Protected StudrailPositionsFilter As List(Of String)

    ''' <summary>
    ''' The containers are stored first, then Clear runs, and only afterwards are services fetched
    ''' through the parameter. A Nothing serviceContainer therefore throws at the first GetService
    ''' call, not at the assignment.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
        Me.ServiceContainer = serviceContainer
        Me.CalculationKernelService = calculationKernelService
        StudrailPositionsFilter = New List(Of String)
        Clear()

        ' The four filled entries get identical values, and entry 0 is left at its defaults.
        m_GrenzeZoneC(1).ZulhmFakt = 1.125
        m_GrenzeZoneC(1).MaxÜberPROZ = 0.0#
        m_GrenzeZoneC(1).MaxÜberCM = 0.0#
        m_GrenzeZoneC(1).MaxUnterPROZ = 3.0#
        m_GrenzeZoneC(1).MaxUnterCM = 0.25

        m_GrenzeZoneC(2).ZulhmFakt = 1.125
        m_GrenzeZoneC(2).MaxÜberPROZ = 0.0#
        m_GrenzeZoneC(2).MaxÜberCM = 0.0#
        m_GrenzeZoneC(2).MaxUnterPROZ = 3.0#
        m_GrenzeZoneC(2).MaxUnterCM = 0.25

        m_GrenzeZoneC(3).ZulhmFakt = 1.125
        m_GrenzeZoneC(3).MaxÜberPROZ = 0.0#
        m_GrenzeZoneC(3).MaxÜberCM = 0.0#
        m_GrenzeZoneC(3).MaxUnterPROZ = 3.0#
        m_GrenzeZoneC(3).MaxUnterCM = 0.25

        m_GrenzeZoneC(4).ZulhmFakt = 1.125
        m_GrenzeZoneC(4).MaxÜberPROZ = 0.0#
        m_GrenzeZoneC(4).MaxÜberCM = 0.0#
        m_GrenzeZoneC(4).MaxUnterPROZ = 3.0#
        m_GrenzeZoneC(4).MaxUnterCM = 0.25


        m_Accept_Secoundary = False

        m_Small_Interval = True
        ' Fetched eagerly so the lazy getters normally return these instances; Reporting again
        ' comes from its factory, as in its getter.
        m_PerimeterService = serviceContainer.GetService(Of IPerimeterService)()
        m_StudrailPositionService = serviceContainer.GetService(Of IStudrailPositionService)()
        m_Reporting = ReportingServiceFactory.GetReportingService()
        AddServices()
    End Sub

    Public ReadOnly Property IsABladeColumn() As Boolean Implements IBladeColumn.IsABladeColumn
        Get
            Return m_aIsBladeColumn
        End Get
    End Property

    Public ReadOnly Property IsBBladeColumn() As Boolean Implements IBladeColumn.IsBBladeColumn
        Get
            Return m_bIsBladeColumn
        End Get
    End Property

    Public ReadOnly Property a1 As Double Implements IBladeColumn.a1
        Get
            Return m_a1
        End Get
    End Property

    Public ReadOnly Property b1 As Double Implements IBladeColumn.b1
        Get
            Return m_b1
        End Get
    End Property


    ''' <summary>
    ''' Prefixes the runtime type name, so in a derived class named X, "IsBladeColumn" becomes
    ''' "X.IsBladeColumn". Bindings that expect a bare property name will not match.
    ''' </summary>
    Protected Sub OnPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub


    ''' <summary>
    ''' The only writer of m_IsRepeated.
    ''' </summary>
    Public Sub SetIsRepeated(value As Boolean)
        m_IsRepeated = value
    End Sub

    <CLSCompliant(False)>
    Protected m_PerimeterModel As IPerimeterModel
End Class
