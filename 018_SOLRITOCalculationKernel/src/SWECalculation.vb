' Runs a shear resistance check of a slab along perimeters around a column, built on
' DesignCodeMethodBase, and sizes stud reinforcement when the check fails. Calculation drives the
' run. It checks the reinforcement ratio, sets B_id and the reduced perimeter u1 (Get_u_BHB, which
' calls Get_u), then sets the eccentricity factor _eta (Eccentricity), and chains k, z, fv1_id,
' alfa, zeta and fv1 into VRd_BHB. When VRd_BHB is below VEd, it derives As,c, the stud count, the
' rail layout and VRd_sy, and reports problems through m_ErrorCode and OnRequesting. Results are
' read through interface properties, which return Me, so they show the latest run. Setting Beton
' or SafetyClass recomputes m_fcc, so either order gives the same value.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Beton
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.Calculation.Perimeter.Opening
Imports SOLRITO.Contracts.EnumDictionary.HDBProduct
Imports SellaVia.Math

Public Class SWECalculation
    Inherits DesignCodeMethodBase
    Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)), _
        IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), ISWELoadIncreaseResults

#Region "4149-2015"

    ''' <summary>
    ''' Result fields written only by Calculation and its helpers; when Calculation exits early, the
    ''' ones not yet reached keep the values of the previous run.
    ''' </summary>
    Private _B_id As Double
    Private _fctk As Double
    Private _fst As Double
    Private _fv1 As Double
    Private _fv1_a As Double
    Private _fv1_id As Double
    Private _rs As Double
    Private _u1 As Double
    Private _VRd_BHB As Double
    ''' <summary>
    ''' _x1 and _y1 are reset to zero by Eccentricity and set only by the edge helpers; for interior
    ''' and corner cases they stay zero.
    ''' </summary>
    Private _x1 As Double
    Private _y1 As Double
    ''' <summary>
    ''' Holds the table value for the strength class already divided by the safety-class divisor,
    ''' and feeds k in Calculation; it is not the base class's m_fcd, which max_roh uses.
    ''' </summary>
    Private m_fcc As Double

    ''' <summary>
    ''' Returns the type set by the Eccentricity helpers, so it reflects the branch Eccentricity
    ''' took in the last run, not the case-level m_PerimeterType.
    ''' </summary>
    Public ReadOnly Property PerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_InnerPerimeterType
        End Get
    End Property

    Public ReadOnly Property DIdBHB As Double Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).DIdBHB
        Get
            Return _B_id
        End Get
    End Property
    Public ReadOnly Property IInnerPerimeterResultSWE_FV1 As Double Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).FV1
        Get
            Return _fv1
        End Get
    End Property
    Public ReadOnly Property FV1Id As Double Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).FV1Id
        Get
            Return _fv1_id
        End Get
    End Property
    Public ReadOnly Property UBHB As Double Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UBHB
        Get
            Return _u1
        End Get
    End Property


    ''' <summary>
    ''' m_ucrit is the perimeter from Get_u at ls = 0.5·d with the opening reduction already
    ''' subtracted; Get_u_BHB stores it before scaling u1.
    ''' </summary>
    Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UCrit
        Get
            Return m_ucrit
        End Get
    End Property

    ''' <summary>
    ''' The outer-perimeter members are Private and can be reached only through
    ''' IOuterPerimeterResultSWE, which OuterPerimeter hands out as Me.
    ''' </summary>
    Private ReadOnly Property IOuterPerimeterResultSWE_LsAvailable As Double Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).LsAvailable
        Get
            Return m_ls
        End Get
    End Property

    Private ReadOnly Property IOuterPerimeterResultSWE_LsReq As Double Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).LsReq
        Get
            Return erf_ls_HDB
        End Get
    End Property

    Private ReadOnly Property IOuterPerimeterResultSWE_UReq As Double Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UReq
        Get
            Return m_erf_ua_HDB
        End Get
    End Property

    Private ReadOnly Property IOuterPerimeterResultSWE_UAvailable As Double Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).UAvailable
        Get
            Return m_vorh_ua
        End Get
    End Property

    Private ReadOnly Property IOuterPerimeterResultSWE_PerimeterType As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_OuterPerimeterType
        End Get
    End Property

    Public ReadOnly Property FV1A As Double Implements IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType).FV1A
        Get
            Return _fv1_a
        End Get
    End Property

#Region "ISWELoadIncreaseResults"

    ''' <summary>
    ''' Ex, Ey and Nue read the base fields that Eccentricity overwrites, so they hold the values of
    ''' the last Calculation, not the values passed in.
    ''' </summary>
    Private ReadOnly Property Ex1 As Double Implements ISWELoadIncreaseResults.Ex
        Get
            Return MyBase._ex
        End Get
    End Property

    Private ReadOnly Property Ey1 As Double Implements ISWELoadIncreaseResults.Ey
        Get
            Return MyBase._ey
        End Get
    End Property

    Private ReadOnly Property Mx1 As Double Implements ISWELoadIncreaseResults.Mx
        Get
            Return MyBase._Mx
        End Get
    End Property

    Private ReadOnly Property My1 As Double Implements ISWELoadIncreaseResults.My
        Get
            Return MyBase._My
        End Get
    End Property

    Public ReadOnly Property X1 As Double Implements ISWELoadIncreaseResults.X1
        Get
            Return _x1
        End Get
    End Property

    Public ReadOnly Property Y1 As Double Implements ISWELoadIncreaseResults.Y1
        Get
            Return _y1
        End Get
    End Property

    Private ReadOnly Property ISWELoadIncreaseResults_Nue As Double Implements ISWELoadIncreaseResults.Nue
        Get
            Return MyBase._eta
        End Get
    End Property
#End Region

#Region "ISWEResult(Of PerimeterType, IInnerPerimeterResultSWE(Of PerimeterType), IOuterPerimeterResultSWE(Of PerimeterType))"

    ''' <summary>
    ''' All three accessors return this instance, so a caller holding one of them sees the values
    ''' change when Calculation runs again.
    ''' </summary>
    Private ReadOnly Property LoadIncreaseResults As ISWELoadIncreaseResults Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).LoadIncreaseResults
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property InnerPerimeter As IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType) Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).InnerPerimeter
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property OuterPerimeter As IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType) Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).OuterPerimeter
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property PerimeterType1 As SOLRITO.Contracts.EnumDictionary.PerimeterType Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).PerimeterType
        Get
            Return m_PerimeterType
        End Get
    End Property

    Private ReadOnly Property VRdBHB As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VRdBHB
        Get
            Return _VRd_BHB
        End Get
    End Property

    Private ReadOnly Property VRdMaxHDB As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VRdMaxHDB
        Get
            Return m_VRd_max_HDB
        End Get
    End Property

    Private ReadOnly Property IsInternColumn As Boolean Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).IsInternColumn
        Get
            Return m_CalAsInternColumn
        End Get
    End Property

    ''' <summary>
    ''' Calculation sets this True at its start and sets it False only when VRd_BHB is at least VEd.
    ''' </summary>
    Private ReadOnly Property IsReinforcementRequired As Boolean Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).IsReinforcementRequired
        Get
            Return m_Is_As_necessary
        End Get
    End Property

    Private ReadOnly Property ISWEResult_VEd As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VEd
        Get
            Return m_VEd
        End Get
    End Property

    Private ReadOnly Property MaxRho As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).MaxRho
        Get
            Return max_roh
        End Get
    End Property

    Private ReadOnly Property Rho As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).Rho
        Get
            Return m_roh
        End Get
    End Property

    ''' <summary>
    ''' Set in Calculation as 1.25·(kappa − 0.4)·VEd/eta; it is the force that As,c is sized from.
    ''' </summary>
    Private ReadOnly Property VEdBetaFactor As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VEdBetaFactor
        Get
            Return m_VEd_BetaFak
        End Get
    End Property

    Private ReadOnly Property ISWEResult_Kappa As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).Kappa
        Get
            Return m_kappa
        End Get
    End Property

    Private ReadOnly Property VRdCtAHDB As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VRdCtAHDB
        Get
            Return m_VRd_ct_a_HDB
        End Get
    End Property

    Private ReadOnly Property VRdSy As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).VRdSy
        Get
            Return m_VRd_sy
        End Get
    End Property

    ''' <summary>
    ''' _fsw starts at 300 and no code in this class assigns it again.
    ''' </summary>
    Private ReadOnly Property Fsw As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).Fsw
        Get
            Return _fsw
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Limit on the reinforcement ratio: 25·fcd/(fyk/γs), capped at 1.5. With the constructor's fyk
    ''' = 500 and γs = 1.15 the divisor is 434.8, so fcd = 17 gives 0.977 and fcd = 30 gives 1.725,
    ''' which is cut to 1.5.
    ''' </summary>
    Public Overrides ReadOnly Property max_roh As Double
        Get
            Return Math.Min(25.0 * m_fcd / (m_fyk / m_GAMMA_S), 1.5)
        End Get
    End Property


    ''' <summary>
    ''' m_dui is the opening reduction of the perimeter candidate that Get_u kept, restored from
    ''' dui_temp whenever a later candidate is rejected.
    ''' </summary>
    Public ReadOnly Property dui As Double Implements IOpeningResult.dui
        Get
            Return m_dui
        End Get
    End Property


    Public ReadOnly Property dua As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).dua
        Get
            Return m_dua
        End Get
    End Property

    Public ReadOnly Property BetaFactor As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).BetaFactor
        Get
            Return m_BETAfak
        End Get
    End Property

    Public ReadOnly Property BetaRed As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).BetaRed
        Get
            Return m_BETA_red
        End Get
    End Property

    Public ReadOnly Property Kappa_a As Double Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).Kappa_a
        Get
            Return m_Ka
        End Get
    End Property

    Public ReadOnly Property VRd_sy1 As Double
        Get
            Return m_VRd_sy
        End Get
    End Property


    ''' <summary>
    ''' Mx and My write straight into the base fields that Eccentricity divides by m_VEd, so they
    ''' must be set before Calculation runs.
    ''' </summary>
    Public Property Mx As Double
        Get
            Return MyBase._Mx
        End Get
        Set(ByVal value As Double)
            _Mx = value
        End Set
    End Property


    Public Property My As Double
        Get
            Return MyBase._My
        End Get
        Set(ByVal value As Double)
            _My = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only because Eccentricity derives _ex and _ey from the moments; any earlier value is
    ''' overwritten on each run.
    ''' </summary>
    Public ReadOnly Property Ex As Double
        Get
            Return MyBase._ex
        End Get
    End Property

    Public ReadOnly Property Ey As Double
        Get
            Return MyBase._ey
        End Get
    End Property

    ''' <summary>
    ''' _eta starts at 1 from the constructor, and Nue returns it until the first Calculation.
    ''' </summary>
    Public ReadOnly Property Nue As Double
        Get
            Return MyBase._eta
        End Get
    End Property

    Public ReadOnly Property fv1_id As Double
        Get
            Return _fv1_id
        End Get
    End Property

    Public ReadOnly Property VRd_BHB As Double
        Get
            Return _VRd_BHB
        End Get
    End Property


    Public ReadOnly Property fv1 As Double
        Get
            Return _fv1
        End Get
    End Property


    Public ReadOnly Property B_id As Double
        Get
            Return _B_id
        End Get
    End Property


    Public ReadOnly Property rs As Double
        Get
            Return _rs
        End Get
    End Property


    Public ReadOnly Property fst As Double
        Get
            Return _fst
        End Get
    End Property

    Public WithImputRoh_a As Boolean = False

    Public WithImputRoh As Boolean

    ''' <summary>
    ''' Kept in the range 1 to 3 by the SafetyClass setter, and defaults to the weakest divisor
    ''' case, class 3.
    ''' </summary>
    Private m_SafetyClass As Integer = 3


    ''' <summary>
    ''' Out-of-range values are clamped rather than rejected: 0 becomes 1 and 5 becomes 3.
    ''' </summary>
    Public Property SafetyClass As Integer
        Get
            Return m_SafetyClass
        End Get
        Set(ByVal value As Integer)
            m_SafetyClass = value
            If value < 1 Then
                m_SafetyClass = 1
            Else
                If value > 3 Then
                    m_SafetyClass = 3
                End If
            End If
            ' m_fcc depends on the class through the divisor in SetConcreteTensileStrength;
            ' without this call it would keep the divisor of the previous class.
            SetConcreteTensileStrength()
        End Set
    End Property


    Public ReadOnly Property U1 As Double
        Get
            Return _u1
        End Get
    End Property

    ''' <summary>
    ''' Stores the string both in the base property and in m_Beton, which SetConcreteTensileStrength
    ''' parses, so the strength is recomputed for every new class string.
    ''' </summary>
    Public Overrides Property Beton As String
        Get
            Return m_Beton
        End Get
        Set(ByVal value As String)
            MyBase.Beton = value
            m_Beton = value
            SetConcreteTensileStrength()
        End Set
    End Property

    ''' <summary>
    ''' Sets the design defaults this class relies on: m_n1 = 1 enters vRd,ct, fyk and γs enter
    ''' max_roh, and _eta = 1 with zero moments gives no eccentricity until Calculation runs.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService,
                   calculationKernelService As CalculationKernelServices)
        MyBase.New(serviceContainer, calculationKernelService)
        m_ucrit_fac = 0.5
        m_n1 = 1
        m_Alfa = 0.85
        m_GAMMA_C = 1.5
        m_swfak = 0.75
        m_fyk = 500        'Bewehrungsstahl-Streckgrenze [N/mm²]
        m_GAMMA_S = 1.15    'Teilsicherheitsbeiwert
        m_Accept_Secoundary = False
        m_Small_Interval = True
        _Mx = 0
        _My = 0
        _ex = 0
        _ey = 0
        _eta = 1
    End Sub

    ''' <summary>
    ''' Maps the element division to the number of bars per element that the VRd_sy formula in
    ''' Calculation uses: division 1 gives 2, division 2 gives 3, and any other value gives 0.
    ''' </summary>
    Public ReadOnly Property CountAnchorInZoneC() As Integer Implements ISWEResult(Of SOLRITO.Contracts.EnumDictionary.PerimeterType, IInnerPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType), IOuterPerimeterResultSWE(Of SOLRITO.Contracts.EnumDictionary.PerimeterType)).CountAnchorInZoneC
        Get
            Select Case Elementteilung
                Case 1 : Return 2
                Case 2 : Return 3
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Shared across all instances; when False, RohGreaterMaxRoh always passes and the 1100 error
    ''' cannot occur.
    ''' </summary>
    Public Shared Property RohGreaterMaxRohIsError As Boolean = True
    ''' <summary>
    ''' When True, Calculation skips the VEd &gt; VRd,max abort and goes on to size studs anyway.
    ''' </summary>
    Public Property TestWithoutVrdMax As Boolean


    ''' <summary>
    ''' Stress used both to turn VEd,BetaFak into As,c and to turn stud area back into VRd_sy.
    ''' </summary>
    Private _fsw As Double = 300

    ''' <summary>
    ''' Re-sets the critical perimeter distance to 0.5·d on PerimeterCalculation; it does nothing
    ''' when no PerimeterCalculation is attached.
    ''' </summary>
    Public Overrides Sub Refresh()
        If PerimeterCalculation IsNot Nothing Then
            PerimeterCalculation.SetUcritPerimeter(0.5 * m_d)
        End If

    End Sub

    ''' <summary>
    ''' Picks the diameter used in place of the column section by case: 2/π·(sum of the two sides)
    ''' for rectangles, m_A for cases 5 to 7, and 2/π·2·m_A for case 8. Example: A = 400 and B = 300
    ''' give 2/π·700 = 445.6. Any other m_Fall leaves _B_id unchanged.
    ''' </summary>
    Private Sub SetB_id()
        Select Case m_Fall
            Case 1
                'Rechteck Innen
                _B_id = 2 / Math.PI * (m_a1 + m_b1)
            Case 2, 3, 4, 9
                'Eq (5.4)
                'Randstützen, Eckstützen
                _B_id = 2 / Math.PI * (m_A + m_B)
            Case 5, 6, 7
                'Rundstützen
                _B_id = m_A
            Case 8
                _B_id = 2 / Math.PI * (m_A + m_A)
        End Select
    End Sub

    ''' <summary>
    ''' Parses a class string such as "C30/37": every "C" is removed, the rest is split at "/", and
    ''' the first part goes through CInt (a non-numeric first part throws). So "C30/37" gives m_fcc
    ''' = 29 and _fctk = 1.9 before the divisor. A string without exactly one slash sets both to 0.
    ''' </summary>
    Private Sub SetConcreteTensileStrength()
        Dim Strings As String()
        Dim i As Int32
        Strings = m_Beton.Replace("C", "").Trim.Split("/"c)
        If (Strings.Length = 2) Then

            i = CInt(Strings(0).Trim)
            Select Case i
                Case 20
                    m_fcc = 19
                    _fctk = 1.45

                Case 25
                    m_fcc = 24
                    _fctk = 1.7

                Case 28
                    m_fcc = 27
                    _fctk = 1.8

                Case 30
                    m_fcc = 29
                    _fctk = 1.9

                Case 32
                    m_fcc = 30.5
                    _fctk = 2

                Case 35
                    m_fcc = 33.5
                    _fctk = 2.1

                Case 40
                    m_fcc = 38
                    _fctk = 2.4

                Case 45
                    m_fcc = 43
                    _fctk = 2.55

                Case 50
                    m_fcc = 47.5
                    _fctk = 2.75

                Case Else
                    ' An integer class not in the table leaves m_fcc and _fctk as they were and
                    ' skips the divisor below.
                    Exit Sub

            End Select
        Else
            ' With m_fcc at 0, k in Calculation becomes 1/0.57 = 1.754.
            m_fcc = 0
            _fctk = 0

        End If

        ' The divisor is 1.5·(1 + (class − 1)/10): class 3 gives 1.8, so C30 gives 29/1.8 =
        ' 16.1. m_fcc is reassigned first, so the division applies once to the table value.
        m_fcc /= 1.5 * (1 + (m_SafetyClass - 1) / 10.0)  ' Tabelle 6.1DE : Bemessungswert der Druckfestigkeit =alpha*fck/(gamma_c*eta)

    End Sub

    ''' <summary>
    ''' Always reports True to the base class.
    ''' </summary>
    Protected Overrides Function Get_erfls_Dyn() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sets _ex, _ey, _eta and m_InnerPerimeterType for the current case. Cases 2 to 4 and 6, 7
    ''' branch on m_TempPerimeterType, which Get_u sets, so this must run after Get_u_BHB, as
    ''' Calculation does. The moments are divided by m_VEd, so a VEd of zero gives infinite or NaN
    ''' eccentricities.
    ''' </summary>
    Private Sub Eccentricity()
        _x1 = 0
        _y1 = 0

        Select Case m_Fall
            Case 1
                'Innen
                detNueValuesInternalRectangle()
            Case 2
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterColumn Then
                    detNueValues_EdgeUpDown()
                Else
                    detNueValuesInternalRectangle()
                End If
            Case 3
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterColumn Then
                    detNueValues_EdgeLeftRight()
                Else
                    detNueValuesInternalRectangle()
                End If
            Case 4

                ' The edge-type branch compares the two edge perimeter lengths; the left/right
                ' helper is used when length1 is strictly greater, so a tie goes to the up/down
                ' helper.
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown _
                        Or m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner _
                        Or m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer Then
                    Dim length1 As Double = m_A + 2 * (m_B + m_E) + (m_d / 2 * Math.PI - m_dui)
                    Dim length2 As Double = m_B + 2 * (m_A + m_c) + (m_d / 2 * Math.PI - m_dui)
                    If length1 > length2 Then
                        detNueValues_EdgeLeftRight()
                    Else
                        detNueValues_EdgeUpDown()
                    End If
                ElseIf m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound Then
                    detNueValuesInternalRound()

                Else
                    ' Corner of a rectangular column: eta = 1/(1 + 1.5·|ex − ey + 0.5·(A − B)|/s),
                    ' with s = √2·(A + B + c + E) + d. Example: A = B = 400, c = E = 0, d = 200,
                    ' ex = 100, ey = 0 gives s = 1331.4 and eta = 0.899; equal ex and ey would
                    ' give 1, capped to 0.9.
                    Dim schwerachsenEck As Double

                    _ex = _Mx / m_VEd
                    _ey = _My / m_VEd

                    schwerachsenEck = (Math.Sqrt(2) * (m_A + m_B + m_c + m_E) + m_d)
                    _eta = (1 / (1 + (1.5 * Math.Abs(_ex - _ey + 0.5 * (m_A - m_B))) / schwerachsenEck))

                    If _eta > 0.9 Then _eta = 0.9

                    m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner
                End If
            Case 5
                detNueValuesInternalRound()
            Case 6
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterColumn Then
                    detNueValues_EdgeRound()
                Else
                    detNueValuesInternalRound()
                End If
            Case 7
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown Or m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner Or m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer Then
                    detNueValues_EdgeRound()
                ElseIf m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound Then
                    detNueValuesInternalRound()
                Else
                    ' Round column at a corner; the side length appears once more outside the √2
                    ' term, so s = √2·(A + c + E) + d + A.
                    Dim schwerachsenEck As Double

                    _ex = _Mx / m_VEd
                    _ey = _My / m_VEd

                    schwerachsenEck = (m_A + m_c + m_E) * Math.Sqrt(2) + m_d + m_A

                    _eta = (1 / (1 + (1.5 * Math.Abs(_ex - _ey)) / schwerachsenEck))

                    If _eta > 0.9 Then _eta = 0.9

                    m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner

                End If
            Case 8

                ' Case 8 always uses the corner formula with both sides equal to m_A. Example: A =
                ' 400 and d = 200 give s = √2·800 + 200 = 1331.4.
                _ex = _Mx / m_VEd
                _ey = _My / m_VEd

                Dim schwerachsenEck As Double = (Math.Sqrt(2) * (m_A + m_A) + m_d)
                _eta = (1 / (1 + (1.5 * Math.Abs(_ex - _ey)) / schwerachsenEck))
                If _eta > 0.9 Then _eta = 0.9
                m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner
            Case 9
                ' Zeroing m_E and m_c changes the fields themselves, so they stay zero after this
                ' call for later steps of the run.
                m_E = 0.0
                m_c = 0.0
                If m_Fall9Twisted = False Then
                    detNueValues_EdgeUpDown()
                Else
                    ' m_A and m_B are swapped only for the left/right helper and swapped back at
                    ' once, so later code sees the original sides again.
                    Dim swap As Double
                    swap = m_A
                    m_A = m_B
                    m_B = swap

                    detNueValues_EdgeLeftRight()

                    swap = m_A
                    m_A = m_B
                    m_B = swap
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Round interior column: eta = 1/(1 + 2·e/(A + d)), with e the resultant eccentricity.
    ''' Example: A = 400, d = 200, ex = 30, ey = 40 give e = 50 and eta = 1/(1 + 100/600) = 0.857.
    ''' Unlike the edge and corner formulas, this result is not capped at 0.9.
    ''' </summary>
    Private Sub detNueValuesInternalRound()
        _x1 = 0
        _y1 = 0


        _ex = _Mx / m_VEd
        _ey = _My / m_VEd

        Dim schwerachsenRund As Double

        schwerachsenRund = Math.Sqrt(Math.Pow(_ex, 2) + Math.Pow(_ey, 2))
        _eta = (1 / (1 + ((2 * schwerachsenRund) / (m_A + m_d))))

        m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound
    End Sub

    ''' <summary>
    ''' Rectangular interior column: lx is the smaller of √(Dd·Bd) and 1.5 times the shorter side.
    ''' Example: A = 400, B = 300, d = 200 give Dd = 600, Bd = 500, lx = 547.7. With ex = 50 and ey
    ''' = 0, eta = 547.7/(547.7 + 75) = 0.880. There is no 0.9 cap, and the type recorded is
    ''' InternRound.
    ''' </summary>
    Private Sub detNueValuesInternalRectangle()
        'Innen Rechteck

        _x1 = 0
        _y1 = 0

        _ex = _Mx / m_VEd
        _ey = _My / m_VEd

        Dim Dd As Double, Bd As Double
        Dd = m_A + m_d
        Bd = m_B + m_d

        Dim lx As Double
        lx = Math.Min(Math.Sqrt(Dd * Bd), 1.5 * Math.Min(Dd, Bd))

        _eta = lx / (lx + 1.5 * (Math.Abs(_ex) + Math.Abs(_ey)))

        m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound
    End Sub

    ''' <summary>
    ''' Edge case with the moment arm taken along x. _x1 is a length-weighted mean position of the
    ''' perimeter pieces over the total length bk, shifted by A/2. Example: A = 300, B = 400, c = 0,
    ''' d = 200 give rk = 100, bk = 1314.2, numerator 90000 + 160000 + 114248, so _x1 = 277.2 − 150
    ''' = 127.2. _ex is then measured from that point.
    ''' </summary>
    Private Sub detNueValues_EdgeLeftRight()
        Dim hk As Double
        Dim Dd As Double
        Dim bk As Double
        Dim rk As Double
        Dim mu As Double 'leichte Bewehrung

        hk = m_A + m_d / 2 + m_c
        Dd = m_B + m_d

        rk = 0.5 * m_d

        bk = 2 * m_A + m_B + Math.PI * rk + 2 * m_c
        _x1 = ((Math.Pow(m_A, 2)) + (m_B * (m_A + rk)) + (Math.PI * rk * (m_A + 2 * rk / Math.PI)) - (m_c ^ 2)) / bk - (m_A / 2)

        _ex = Math.Abs(_Mx / m_VEd - _x1)
        _ey = _My / m_VEd

        mu = Math.Sqrt(hk * Dd)
        _eta = 1 / (1 + ((1.5 * (Math.Abs(_ex) + Math.Abs(_ey))) / mu))

        m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer

        If _eta > 0.9 Then _eta = 0.9

    End Sub

    ''' <summary>
    ''' Mirror of the left/right helper with the roles of m_A/m_B and m_c/m_E swapped: _y1 is
    ''' shifted by B/2, and _ey is measured from it, with mu = √((A + d)·hk).
    ''' </summary>
    Private Sub detNueValues_EdgeUpDown()
        Dim mu As Double
        Dim Dd As Double
        Dim hk As Double
        Dim bk As Double
        Dim rk As Double

        Dd = m_A + m_d
        hk = m_B + m_d / 2 + m_E
        rk = 0.5 * m_d
        bk = 2 * m_B + m_A + Math.PI * rk + 2 * e
        _y1 = ((Math.Pow(m_B, 2)) + (m_A * (m_B + rk)) + Math.PI * rk * (m_B + 2 * rk / Math.PI) - (m_E ^ 2)) / bk - (m_B / 2)

        _ex = _Mx / m_VEd
        _ey = Math.Abs(_My / m_VEd - _y1)

        mu = Math.Sqrt(Dd * hk)
        _eta = 1 / (1 + ((1.5 * (Math.Abs(_ex) + Math.Abs(_ey))) / mu))

        m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner

        If _eta > 0.9 Then _eta = 0.9

    End Sub

    ''' <summary>
    ''' Only the OuterColumn, edge_updown_Inner and edge_updown_Outer perimeter types are
    ''' accepted; any other throws NotSupportedException.
    ''' </summary>
    Private Sub detNueValues_EdgeRound()

        Dim Dd As Double, Bd As Double, mu As Double

        If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.OuterColumn _
                Or m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner Then
            Dd = m_A + m_d
            Bd = m_A + m_d / 2 + m_E

            _x1 = 0

            Dim rk As Double = 0.5 * m_d


            Dim bk As Double = Math.PI * (rk + m_A / 2) + m_A + 2 * m_E
            _y1 = ((Math.PI * (rk + m_A / 2) * (2 / Math.PI * (rk + m_A / 2) + m_A / 2)) + (m_A ^ 2) / 4 - (m_E ^ 2)) / bk - m_A / 2

            m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner

        ElseIf m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer Then
            Dd = m_A + m_d
            Bd = m_A + m_d / 2 + m_c
            _y1 = 0

            Dim rk As Double = 0.5 * m_d

            Dim bk As Double = Math.PI * (rk + m_A / 2) + m_A + 2 * m_c
            _x1 = ((Math.PI * (rk + m_A / 2) * (2 / Math.PI * (rk + m_A / 2) + m_A / 2)) + (m_A ^ 2) / 4 - (m_c ^ 2)) / bk - m_A / 2

            m_InnerPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer
        Else
            Throw New NotSupportedException()
        End If


        ' With PL.Rand_Oben or PL.Rand_Unten set, Mx pairs with the x offset and My with the y
        ' offset; otherwise the moments are swapped, so a column on a left or right edge uses the
        ' same formulas rotated.
        If PL.Rand_Oben Or PL.Rand_Unten Then
            _ey = Math.Abs(_My / m_VEd - _y1)
            _ex = Math.Abs(_Mx / m_VEd - _x1)
        Else
            _ey = Math.Abs(_Mx / m_VEd - _y1)
            _ex = Math.Abs(_My / m_VEd - _x1)
        End If

        ' Both branches feed the same capped eta formula; only Dd, Bd and the offset that is
        ' nonzero differ.
        mu = Math.Sqrt(Dd * Bd)
        _eta = 1 / (1 + ((1.5 * (Math.Abs(_ex) + Math.Abs(_ey))) / mu))
        If _eta > 0.9 Then _eta = 0.9

    End Sub

    ''' <summary>
    ''' Sets m_dui to the summed opening reduction of the perimeter at distance lp. lp goes to the
    ''' opening service divided by 10, and each opening's dui comes back multiplied by 10, so the
    ''' service works at one tenth of this class's scale. The collection is indexed from 1. With no
    ''' openings m_dui is 0. Example: two openings with dui 3.2 and 1.5 give 47.
    ''' </summary>
    Protected Overrides Sub Get_du_holes(ByVal lp As Double, Optional ByVal affin As Boolean = True)
        m_dui = 0.0 'Zone i
        If Not Öffnungen.Count > 0 Then Exit Sub

        Dim svce As OpeningFunctions = CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions))

        svce.Öff_delta_ui(lp / 10.0, affin)

        For i As Integer = 1 To Öffnungen.Count
            m_dui += Öffnungen(i).dui * 10
        Next

    End Sub

    ''' <summary>
    ''' Returns the perimeter at distance ls minus openings. Cases 4, 7 and 8 are handled here; 1,
    ''' 2, 3, 5, 6 and 9 go to the base class, and any other case returns 0. For cases 4 and 7 the
    ''' shortest candidate wins, and m_TempPerimeterType and m_dui are left describing it.
    ''' </summary>
    Protected Overrides Function Get_u(ByVal ls As Double) As Double
        Dim D1 As Double
        Dim D2 As Double
        Dim D3 As Double
        Dim u_temp As Double
        Dim dui_temp As Double

        Select Case m_Fall
            Case 1, 2, 3, 5, 6, 9
                '1.Fall Innen
                '2.Fall Randstütze mit ufc parallel zum Rand
                '3.Fall Randstütze mit ufc senkrecht zum Rand
                u_temp = MyBase.Get_u(ls)
            Case 4

                ' Full perimeter around the rectangle, with affine opening projection: 2·(A + B) +
                ' 2π·ls − dui. Example: A = 400, B = 300, ls = 100 and no openings give 2028.3.
                Get_du_holes(ls, True)

                '''''''''''''''''''''''''''''''''''''''''
                'Zone i 
                '''''''''''''''''''''''''''''''''''''''''

                u_temp = 2 * (m_A + m_B) + 2 * ls * Math.PI - m_dui

                m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound

                ' Each later Get_du_holes call overwrites m_dui, so dui_temp keeps the reduction
                ' of the current best candidate and is written back when a candidate loses.
                dui_temp = m_dui

                Get_du_holes(ls, False)

                ' Corner candidate, computed without affine projection: √2·(A + B + c + E) + 2·ls.
                ' In the example above it is 989.9 + 200 = 1189.9, so the corner wins over 2028.3.
                D2 = Math.Sqrt(2) * (m_A + m_B + m_c + m_E) + 2 * ls - m_dui

                ' The comparison is strict, so on a tie the earlier candidate and its type are
                ' kept.
                If D2 < u_temp Then
                    u_temp = D2
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner
                    dui_temp = m_dui
                Else
                    m_dui = dui_temp
                End If


                ' Save_Fall and Restore_Fall must stay paired; the opening reduction for this edge
                ' candidate is taken in the "fall2" setting, and the previous setting is restored
                ' before the comparison.
                InRS.Save_Fall("fall2")
                Get_du_holes(ls, True)
                ' Edge candidate: A + 2·(B + E) + π·ls. In the example it is 1314.2 and loses to
                ' the corner's 1189.9; the fall3 candidate D3 = 1414.2 loses as well.
                D1 = m_A + 2 * (m_B + m_E) + ls * Math.PI - m_dui
                InRS.Restore_Fall()
                If D1 < u_temp Then
                    u_temp = D1
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner
                    dui_temp = m_dui
                Else
                    m_dui = dui_temp
                End If

                InRS.Save_Fall("fall3")
                Get_du_holes(ls, True)
                D3 = m_B + 2 * (m_A + m_c) + ls * Math.PI - m_dui
                InRS.Restore_Fall()
                If D3 < u_temp Then
                    u_temp = D3
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer
                Else
                    m_dui = dui_temp
                End If


            ' Round column near a corner: the full circle (A + 2·ls)·π competes with a corner
            ' candidate and two half-circle edge candidates that add A + 2·E or A + 2·c. Both edge
            ' candidates use the "fall6" setting.
            Case 7
                Get_du_holes(ls, True)

                '''''''''''''''''''''''''''''''''
                'Zone a
                '''''''''''''''''''''''''''''''''

                u_temp = (m_A + 2 * ls) * Math.PI - m_dui
                m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound


                dui_temp = m_dui

                Get_du_holes(ls, False)

                D2 = Math.Sqrt(2) * (m_A + m_c + m_E) + m_A + 2 * ls - m_dui
                If D2 < u_temp Then
                    u_temp = D2
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner
                    dui_temp = m_dui
                Else
                    m_dui = dui_temp
                End If


                InRS.Save_Fall("fall6")
                Get_du_holes(ls, True)
                D1 = (m_A + 2 * ls) * Math.PI / 2 + m_A + 2 * m_E - m_dui

                InRS.Restore_Fall()
                If D1 < u_temp Then
                    u_temp = D1
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner
                    dui_temp = m_dui
                Else
                    m_dui = dui_temp
                End If

                InRS.Save_Fall("fall6")
                Get_du_holes(ls, True)

                D3 = (m_A + 2 * ls) * Math.PI / 2 + m_A + 2 * m_c - m_dui

                InRS.Restore_Fall()
                If D3 < u_temp Then
                    u_temp = D3
                    m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer
                Else
                    m_dui = dui_temp
                End If

            Case 8
                Get_du_holes(ls, False)

                ' Case 8 has a single corner candidate: √2·2·A + 2·ls − dui. Example: A = 400 and
                ' ls = 100 give 1331.4.
                u_temp = Math.Sqrt(2) * 2 * m_A + 2 * ls - m_dui
                m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner
        End Select
        Return u_temp
    End Function

    ''' <summary>
    ''' Computes m_ucrit through Get_u, then scales a B_id-based perimeter by ucrit/(ucrit + dui),
    ''' the share left after openings. Example: ucrit 1800 and dui 200 give a factor of 0.9. B_id
    ''' must already be set. Cases 5 to 7 return m_ucrit unscaled, and any other case returns 0.
    ''' </summary>
    Private Function Get_u_BHB(ByVal ls As Double) As Double
        m_ucrit = Get_u(ls)
        Dim factor As Double

        ' The factor is taken right after Get_u, so the Get_du_holes calls further down, which
        ' overwrite m_dui, do not change it.
        factor = m_ucrit / (m_ucrit + m_dui)

        Select Case m_Fall
            ' Example: B_id = 445.6 and ls = 100 give (645.6)·π = 2028.2 before scaling.
            Case 1
                'Innen
                Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI
                Get_u_BHB *= factor

            Case 2
                'Randstütze U_parallel
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InnerColumn Then
                    Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI
                Else
                    Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI / 2 + Me.B_id + 2 * m_E
                End If

                Get_u_BHB *= factor

            Case 3
                'Randstütze U_senkrecht
                If m_TempPerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InnerColumn Then
                    Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI
                Else
                    Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI / 2 + Me.B_id + 2 * m_c
                End If

                Get_u_BHB *= factor
            Case 4

                '''''''''''''''''''''''''''''''''
                'Zone i
                '''''''''''''''''''''''''''''''''
                Dim length1 As Double, length2 As Double

                ' The choice follows the candidate Get_u kept. Edge types re-evaluate both edge
                ' lengths, without the opening reduction, to decide whether the E side or the c
                ' side forms the straight part. These calls leave m_dui as computed in the fall3
                ' setting.
                Select Case MyBase.m_TempPerimeterType
                    Case SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound
                        Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI
                    Case SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown, SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Inner, _
                        SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_Outer

                        InRS.Save_Fall("fall2") 'Randkraft parallel zu u
                        Get_du_holes(ls, True)
                        length1 = m_A + 2 * (m_B + m_E) + ls * Math.PI
                        InRS.Restore_Fall()
                        InRS.Save_Fall("fall3") 'Randkraft senkrecht zu u
                        Get_du_holes(ls, True)
                        length2 = m_B + 2 * (m_A + m_c) + ls * Math.PI
                        InRS.Restore_Fall()


                        If (length1 < length2) Then
                            Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI / 2 + Me.B_id + 2 * m_E
                        Else
                            Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI / 2 + Me.B_id + 2 * m_c
                        End If
                    Case Else
                        Get_u_BHB = Math.Sqrt(2) * (B_id + m_c + m_E) + B_id + 2 * ls
                End Select

                Get_u_BHB *= factor

            Case 5

                Get_u_BHB = m_ucrit
            Case 6
                Get_u_BHB = m_ucrit
            Case 7

                '''''''''''''''''''''''''''''''''
                'Zone a
                '''''''''''''''''''''''''''''''''
                'Interner Umfang

                Get_u_BHB = m_ucrit

            Case 8
                Get_u_BHB = Math.Sqrt(2) * B_id + B_id + 2 * ls

                Get_u_BHB *= factor
            Case 9
                'Randstütze U_parallel

                Get_u_BHB = (Me.B_id + 2 * ls) * Math.PI / 2 + Me.B_id

                Get_u_BHB *= factor
        End Select


    End Function


    ''' <summary>
    ''' BETAfak is 1/eta, so eta = 0.9 gives 1.111. Ka = 1/(1 + 0.1·ls/d), floored at 0.714: ls = 2d
    ''' gives 0.833, ls = 5d would give 0.667 and becomes 0.714. m_vRd_ct_m is the value Calculation
    ''' sets just before it calls Get_erfls.
    ''' </summary>
    Protected Overrides Sub Get_VRd_ct_a()
        m_BETAfak = 1 / _eta
        m_Ka = Math.Max(1.0 / (1.0 + 0.1 * m_ls / m_d), 0.714)

        'Behälter-Strukturen Stahlbetonbau 8.5 Seite 514                   
        Select Case m_Fall
            Case 1, 5
                'Innen

                m_BETA_red = BetaFak
            Case 4, 7

                ' Corner cases reduce more strongly with ls/d (0.2 against 0.15) and never go
                ' below 1. Example: βfak = 1.111 and ls/d = 2 give 1.17·1.111/1.4 = 0.929, raised
                ' to 1.
                m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.2 * m_ls / m_d), 1)

            Case Else


                m_BETA_red = Math.Max(1.17 * m_BETAfak / (1 + 0.15 * m_ls / m_d), 1)
        End Select

        m_VRd_ct_a_HDB = (m_Ka * m_vRd_ct_m * m_ua_HDB)
    End Sub

    ''' <summary>
    ''' max_roh is rounded to two decimals and a tolerance of 0.0001 is allowed; the check fails if
    ''' either m_roh or m_roh_crit exceeds it. Example: max_roh 0.9773 rounds to 0.98, so m_roh =
    ''' 0.9801 passes and 0.9802 fails. On failure it prompts, unless writing back, and sets error
    ''' 1100.
    ''' </summary>
    Private Function RohGreaterMaxRoh() As Boolean
        Dim max_roh_r As Double = Math.Round(Me.max_roh, 2)
        Dim der_vergleich_wert As Double = 0.0001
        If RohGreaterMaxRohIsError And (max_roh_r < m_roh - der_vergleich_wert Or max_roh_r < m_roh_crit - der_vergleich_wert) Then
            If Not m_IsDataWritingBack Then
                OnRequesting(New ParameterRequest(Of OkRequest)("RohGreaterMaxRoh", OkRequest.Ok,
                    New KeyValuePair(Of String, Double)("roh", m_roh),
                    New KeyValuePair(Of String, Double)("maxRoh", max_roh_r)))
            End If

            m_ErrorCode = 1100
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Runs one full check. The order matters: B_id before Get_u_BHB, Get_u_BHB before Eccentricity
    ''' (it sets m_TempPerimeterType), and vRd,ct before Get_erfls. When an early exit sets an error
    ''' code, the results not yet reached keep their previous values.
    ''' </summary>
    Protected Overrides Sub Calculation()


        Me.Reporting.WriteLine("- SWE -")

        VARIABLE.D = m_A
        VARIABLE.B = m_B
        IsOk = True

        ' Returns before m_ErrorCode is reset below, so the 1100 set by the check stays as the
        ' result.
        If Not RohGreaterMaxRoh() Then Exit Sub
        'Fy ist nur ein Vorschlag man kann auch einen kleinere Werte nehem

        'Vorschlag für die Stahlspannung (Zugspannung) :
        _fst = m_fyk / (1.15 * (1 + (m_SafetyClass - 1) / 10.0))
        ' fst = fyk/(1.15·(1 + (class − 1)/10)); with fyk = 500, class 3 gives 500/1.38 = 362.3
        ' and class 1 gives 434.8.
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "fst", Me.fst))
        ' Both m_roh and m_roh_crit have already passed the limit check, so replacing one with the
        ' other cannot break the limit here.
        If m_WithImputRoh_a = False Then m_roh = m_roh_crit

        m_ConstructiveDIN4149 = False
        m_HDBcompleteAs2er3er = False

        m_ErrorCode = 0

        m_Is_As_necessary = True

        ' Sets the case-level perimeter type reported through ISWEResult; an m_Fall outside 1 to 9
        ' keeps the previous value.
        Select Case m_Fall

            Case 1, 5
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRound

            Case 2, 3, 6
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown
            Case 4, 7
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.corner

            Case 8
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.InternRectangle

            Case 9
                m_PerimeterType = SOLRITO.Contracts.EnumDictionary.PerimeterType.edge_updown_edge
        End Select
        IsBladeColumn()
        SetB_id()

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "B_id", Me.B_id))


        ' u1 is taken at ls = 0.5·d; this call also sets m_ucrit, m_dui and m_TempPerimeterType,
        ' which Eccentricity and the later formulas read.
        _u1 = Get_u_BHB(0.5 * m_d)
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "u1", Me.U1))
        Eccentricity()
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "eta", _eta))

        Dim c As Double

        ' c = 0.5·√(VEd/σ0). A σ0 of zero or below is replaced by 0.0001, which makes c very
        ' large, and c is never smaller than 6·d. Example: VEd = 500000, σ0 = 5, d = 200 give
        ' 158.1, raised to 1200.
        If m_SIGMA_0 > 0 Then
            c = 0.5 * Math.Sqrt(m_VEd / m_SIGMA_0)

        Else
            c = 0.5 * Math.Sqrt(m_VEd / 0.0001)
        End If

        If (c < (6 * m_d)) Then c = 6 * m_d

        Me.Reporting.WriteLine(String.Format("{0} = {1} ({2})", "c", c, "Abstand zwischen Momentennullpunkten"))

        Dim k As Double

        ' Example: C30 at class 3 gives m_fcc = 16.11, and with fst = 362.3 the denominator is
        ' 0.57 + 0.43·1.239·1.051 = 1.130, so k = 0.885.
        k = 1 / (0.57 + 0.43 * (m_fcc / 13) * Math.Sqrt(400 / _fst))
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "k", k))

        Dim z As Double
        ' m_roh is divided by 100 here, so it is handled as a percentage. The factors reduce to
        ' d·(3 + 2·k·ρ)/(3 + 3·k·ρ); with k = 0.885 and ρ = 1, d = 200 gives z = 168.7.
        z = m_d * (3 + (200 * k * m_roh / 100)) / (3 + (300 * k * m_roh / 100))

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "z", z))

        ' B_id/c is capped at 0.3. Example: ρ = 1, fst = 362.3, B_id = 445.6, d = 200, c = 1200
        ' give 7.246/(3.228·0.7) = 3.207, times z/d = 0.8435, so fv1_id = 2.705.
        _fv1_id = 2 * m_roh / 100 * _fst / ((1 + _B_id / m_d) * (1 - Math.Min(_B_id / c, 0.3))) * z / m_d  'Eq (5.7)
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "fv1_id", Me.fv1_id))

        Dim k2 As Double
        ' k2 rises above 1 only for a B_id greater than 2·d; in the example B_id/d = 2.228 gives
        ' 1.034.
        If _B_id / m_d > 2 Then
            k2 = 0.7 + 0.15 * _B_id / m_d
        Else
            k2 = 1
        End If
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "k2", k2))

        Dim k1 As Double
        ' A zero m_roh or _B_id makes an inner quotient infinite. Example: kρ = 0.885 gives (3.8 +
        ' 0.203)/(0.885 + 0.449)·1.034 = 3.103.
        k1 = (3.8 + 0.4 * (m_d / (k * m_roh * _B_id))) / (k * m_roh + m_d / _B_id) * k2  'NEU 2010-09-22

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "k1", k1))

        ' Example: 3.103·200·380/362.3 = 650.9.
        _rs = k1 * m_d * 380 / _fst
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "rs", Me.rs))

        Dim c0 As Double
        ' Example: 0.5·445.6 + 1.8·200 = 582.8.
        c0 = 0.5 * _B_id + 1.8 * m_d
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "c0", c0))

        Dim alfa As Double

        ' Piecewise alfa that stays continuous: at rs = c0 both logarithmic forms agree, and at rs
        ' = c/2 the second gives exactly 1. In the example rs = 650.9 is above c0 = 582.8 but not
        ' below c/2 = 600, so alfa = 1.
        Select Case _rs
            Case Is <= c0
                alfa = 2 * _rs / c * (1 + Math.Log(c / (2 * c0)))
            Case Is < c / 2
                alfa = 2 * _rs / c * (1 + Math.Log(c / (2 * _rs)))
            Case Else
                alfa = 1
        End Select
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "alfa", alfa))

        Dim Zeta_Min As Double
        ' The pieces join at d = 200 (1.4), 500 (1.1) and 1000 (0.9); d = 300 gives 1.3.
        Select Case m_d
            Case Is <= 200
                Zeta_Min = 1.4
            Case Is <= 500
                Zeta_Min = 1.6 - m_d / 1000
            Case Is <= 1000
                Zeta_Min = 1.3 - 0.4 * m_d / 1000
            Case Else
                Zeta_Min = 0.9
        End Select

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "zetaMin", Zeta_Min))
        Dim Zeta As Double

        ' Rises linearly from Zeta_Min at 2·rs/c = 0.3 to Zeta_Min + 0.15 at 0.6 and stays there.
        ' In the example 2·650.9/1200 = 1.085, so Zeta = 1.55.
        Select Case 2 * _rs / c
            Case Is <= 0.3
                Zeta = Zeta_Min
            Case Is <= 0.6
                Zeta = Zeta_Min + (2 * _rs / c - 0.3) / 2
            Case Else
                Zeta = Zeta_Min + 0.15
        End Select
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "zeta", Zeta))

        ' Example: 0.54·1.55·1·2.705 = 2.264.
        _fv1 = 0.54 * Zeta * alfa * _fv1_id ' Eq (5.20)
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "fv1", _fv1))

        ' Uses u1, the B_id-based perimeter. Example: eta = 0.9, d = 200, u1 = 2028 give about
        ' 826450.
        _VRd_BHB = _eta * _fv1 * m_d * _u1
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "VRd_BHB", Me.VRd_BHB))

        Dim ZetaS_Min As Double
        ' The pieces join at d = 100 (1.55), 500 (1.35) and 1000 (1.25).
        Select Case m_d
            Case Is <= 100
                ZetaS_Min = 1.55
            Case Is <= 500
                ZetaS_Min = 1.6 - 0.5 * m_d / 1000
            Case Is <= 1000
                ZetaS_Min = 1.45 - 0.2 * m_d / 1000
            Case Else
                ZetaS_Min = 1.25
        End Select
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "zetaSMin", ZetaS_Min))
        Dim ZetaS As Double
        ' The last branch has no upper cap; it reaches 1.5 at 2·rs/c = 1. Example: d = 200 gives a
        ' minimum of 1.5, and 1.085 gives 1.6 − 0.1·0.685/0.6 = 1.486.
        Select Case 2 * _rs / c
            Case Is <= 0.2
                ZetaS = ZetaS_Min
            Case Is <= 0.4
                ZetaS = ZetaS_Min + (2 * rs / c - 0.2) / 2
            Case Else
                ZetaS = ZetaS_Min + 0.1 + (1.4 - ZetaS_Min) * (2 * rs / c - 0.4) / 0.6
        End Select
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "zetaS", ZetaS))

        Dim BetaHDB_Calc As Double

        ' Unlike VRd_BHB, this uses m_ucrit, so openings enter only through Get_u. Values below 1
        ' are raised to 1, meaning no increase is needed.
        BetaHDB_Calc = m_VEd / (_eta * 0.9 * 0.6 * ZetaS * alfa * _fv1_id * m_ucrit * m_d)      'auf der sicheren Seite

        If BetaHDB_Calc < 1 Then BetaHDB_Calc = 1

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "erf Beta", BetaHDB_Calc))


        'BetaHDB_Calc, ergibt sich aus den VRd_Calc HDB=(vEd,BetaFak)

        m_kappa = ((BetaHDB_Calc - 1) / (0.35 * (1 - 2.4 * rs / c)))

        ' Kappa comes from the required beta through (β − 1)/(0.35·(1 − 2.4·rs/c)) and is kept
        ' between 1 and 2. When 2.4·rs/c exceeds 1, as in the example (1.30), the result is not
        ' positive and is clamped to 1.
        If m_kappa > 2 Then
            m_kappa = 2
        ElseIf kappa < 1 Then
            m_kappa = 1
        End If

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "kappa", m_kappa))

        ' Example: kappa = 1 and eta = 0.9 give 1.25·0.6/0.9 = 0.833·VEd; kappa = 2 gives
        ' 2.222·VEd.
        m_VEd_BetaFak = 1.25 * (kappa - 0.4) * m_VEd / _eta
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "VEd,BetaFakor", m_VEd_BetaFak))

        Dim betaValue As Double
        ' Reported only; the later checks use max_betaValue and kappa.
        betaValue = Math.Max(1 + 0.35 * kappa * (1 - 2.4 * rs / c), 1)
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "betaValue", betaValue))

        Dim max_betaValue As Double
        ' Equals betaValue at kappa = 2, the upper clamp.
        max_betaValue = Math.Max(1 + 0.7 * (1 - 2.4 * rs / c), 1)
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "max BetaValue", max_betaValue))


        ' It is the denominator of BetaHDB_Calc times max_betaValue, so VEd > VRd,max is the same
        ' as the required beta exceeding the maximum.
        m_VRd_max_HDB = (_eta * 0.9 * 0.6 * ZetaS * alfa * fv1_id * max_betaValue * m_ucrit * m_d)

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "VRd,max HDB", m_VRd_max_HDB))

        Dim k_DIN As Double

        ' d = 200 gives 2, and d = 400 gives 1.707.
        k_DIN = 1 + Math.Sqrt(200 / m_d)
        If k_DIN > 2 Then k_DIN = 2
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "Kappa, DIN", k_DIN))

        ' Here m_roh enters without the division by 100 used in z. Example: ρ = 1, fck = 30, σcp =
        ' 0, d = 200 give 0.14·2·3.107·200 = 174.
        m_vRd_ct_m = ((0.14 * m_n1 * k_DIN * ((m_roh * m_fck) ^ (1 / 3)) - 0.12 * m_SIGMA_cp) * m_d)  'Werte richtig

        Me.Reporting.WriteLine(String.Format("{0} = {1}", "vRd,ct", m_vRd_ct_m))
        Get_erfls()
        Me.Reporting.WriteLine(String.Format("{0} = {1}", "erf ls", Me.m_ls))

        ' Only the failing case sizes studs; otherwise the stud results of an earlier run are left
        ' untouched.
        If _VRd_BHB < m_VEd Then

            If TestWithoutVrdMax = False Then

                ' Error 10 stops the sizing before As,c is computed.
                If m_VEd > m_VRd_max_HDB Then

                    m_ErrorCode = 10
                    If Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                    End If

                    Exit Sub

                End If


            End If

            'Berechnung der As_c1 
            m_AsC = (m_VEd_BetaFak) / _fsw

            ' As,c is VEd,BetaFak divided by _fsw; 150000/300 gives 500.
            Me.Reporting.WriteLine(String.Format("{0} = {1}", "erf As,c", m_AsC))

            m_max_nStud = 8
            m_ThreeStudC_accept = False


            ' Stud count per bar diameter from As,c over one bar area. Example: As,c = 500 over
            ' the Ø10 area of 78.54 gives 6.37, which goes to MathPlus.RoundUp.
            m_nds10 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 10 ^ 2))
            m_nds12 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 12 ^ 2))
            m_nds14 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 14 ^ 2))
            m_nds16 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 16 ^ 2))
            m_nds18 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 18 ^ 2))
            m_nds20 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 20 ^ 2))
            m_nds25 = MathPlus.RoundUp(Of Integer)(m_AsC / (Math.PI / 4 * 25 ^ 2))

            Get_Stud_ha_ld()
            ' Error 1000 is raised when Get_Stud_ha_ld leaves an error number on AV.
            If AV.ErrorNr > 0 Then
                m_ErrorCode = 1000

                Exit Sub
            End If

            ' Stud count from ls: spacing ld for the 2er3er kind, spacing 0.75·d after the first d
            ' for the others. Example: ls = 400 and ld = 150 give 3.17; ls = 400 and d = 200 give
            ' (2 − 1)/0.75 + 2 = 3.33, both rounded up.
            Select Case m_HDBArt
                Case EnumDictionary.eHDBArt.HDB2er3er
                    m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_ld) + 0.5)

                Case EnumDictionary.eHDBArt.HDBcomplete

                    ' Short complete rails are laid out as 2er3er unless PLUS is active without
                    ' its HDBcompleteAs2er3er option; the flag records that choice for the length
                    ' and naming steps below.
                    If MathPlus.RoundUp(m_ls / m_ld + 0.5) <= 3 Then

                        If PLUS.active And Not PLUS.HDBcompleteAs2er3er Then
                            m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                        Else
                            m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_ld) + 0.5)
                            m_HDBcompleteAs2er3er = True
                        End If

                    Else

                        m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)
                    End If

                Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_31, EnumDictionary.eHDBArt.LANLADEX_32
                    m_nStud = MathPlus.RoundUp(Of Integer)((m_ls / m_d - 1) / 0.75 + 2)

            End Select
            If m_nStud < 2 Then m_nStud = 2

            Get_Is3Stud()

            ' The extra stud from the three-stud check is counted here and subtracted again in the
            ' existing-length formulas below.
            If m_Is3Stud Then m_nStud = m_nStud + 1
            If m_nStud > 3 And m_HDBcompleteAs2er3er Then m_HDBcompleteAs2er3er = False

            ' Error 1020 means too many studs (above m_max_nStud = 8) or too long a rail. For
            ' 2er3er within the length limit the user may accept, which clears the code and marks
            ' a repeat, but IsOk is still set False and the method returns.
            If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_d Then
                m_ErrorCode = 1020

                If m_HDBArt = EnumDictionary.eHDBArt.HDB2er3er _
                    And m_ls <= Maxls_n_x_dm * m_d Then
                    If Not m_IsDataWritingBack Then

                        Dim Request = New ParameterRequest(Of YesNoRequest)("LengthHDB2er3erGreaterN_x_dm",
                            YesNoRequest.Yes, New KeyValuePair(Of String, Double)(
                            "n_x_dm", Maxls_n_x_dm))
                        Me.OnRequesting(Request)

                        If Request.Answer = YesNoRequest.Yes Then
                            m_ErrorCode = 0
                            m_IsRepeated = True
                        End If
                    End If
                End If


                IsOk = False
                Exit Sub
            End If
            ' Inverts the count formulas to the length the chosen studs cover. Example: 4 studs at
            ' ld = 150 give 3.5·150 = 525; 4 complete studs at d = 200 give 2.5·200 = 500.
            If Not m_Is3Stud Then
                Select Case m_HDBArt

                    Case EnumDictionary.eHDBArt.HDB2er3er

                        m_lsExisting = (0.5 + m_nStud - 1) * m_ld
                    Case EnumDictionary.eHDBArt.HDBcomplete
                        If m_HDBcompleteAs2er3er Then
                            m_lsExisting = (0.5 + m_nStud - 1) * m_ld

                        Else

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

            Dim anord_temp As Integer

            ' Keeps the arrangement so that each retry of Get_Typ starts from the same m_anord.
            anord_temp = m_anord


            ' Without a StudrailPosition no layout, type or VRd_sy is determined, and the method
            ' ends without an error code.
            If Not StudrailPosition Is Nothing Then
                SetDistanceLimits()
                StudrailPosition.Create(m_Combination, m_lsExisting + 50, zulElemabst)

                Get_Typ()

                ' If no diameter fits (m_dA below 1), the type search is repeated once with three
                ' studs allowed in zone C.
                If m_dA < 1 Then
                    m_ThreeStudC_accept = True
                    m_anord = anord_temp
                    Get_Typ()
                End If

                ' With small spacing and division 2, the count is recomputed at 0.5·d spacing
                ' after the first d, at least 3. Example: ls = 500 and d = 200 give 3 + 3 = 6 and
                ' an existing length of 2.5·200 = 500; one stud is then removed unless m_Is3Stud.
                If m_Small_Interval And Elementteilung = 2 Then
                    m_nStud = CInt(Math.Max(MathPlus.RoundUp(((m_ls - m_d)) / (0.5 * m_d)) + 3, 3))

                    m_lsExisting = (1 + (m_nStud - 3) * 0.5) * m_d

                    m_anord = anord_temp

                    Get_Typ()

                    If Not m_Is3Stud Then m_nStud = m_nStud - 1
                End If

                ' Bar area per element is two quarter-circles' worth, π/2·dA², for division 1 and
                ' 3π/4·dA² for division 2, matching CountAnchorInZoneC. Example: dA = 12 gives
                ' 226.2 per element, times 300.
                If Elementteilung = 1 Then
                    m_VRd_sy = (Math.PI / 2 * m_dA ^ 2 * _fsw * m_Elementanzahl)
                    m_vorhAsC = Math.PI / 2 * m_dA ^ 2 * m_Elementanzahl
                Else
                    m_VRd_sy = (3 * Math.PI / 4 * m_dA ^ 2 * _fsw * m_Elementanzahl) 'Eq (8.4)
                    m_vorhAsC = 3 * Math.PI / 4 * m_dA ^ 2 * m_Elementanzahl
                End If


                ' Error 40 means no diameter fitted even after the retry; VRd_sy above is then
                ' based on the m_dA that Get_Typ left.
                If (m_dA < 1) Then
                    m_ErrorCode = 40
                    If Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("MoreCombinations"))
                    End If

                    Exit Sub
                End If

                ' Error 50 stops the run when the inner element spacing is above the allowed
                ' value.
                If Bemess.ElemabstD > zulElemabst Then
                    m_ErrorCode = 50
                    If Not m_IsDataWritingBack Then
                        OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                    End If

                    Exit Sub
                End If

                ' For outer spacing the user may accept (code back to 0) or decline (results
                ' cleared, code 160). When writing back, no prompt is shown and the spacing is
                ' accepted.
                If Bemess.ElemabstDaus > zulElemabst_Aussen Then
                    m_ErrorCode = 160
                    If Not m_IsDataWritingBack Then
                        Dim request = New ParameterRequest(Of YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge",
                            YesNoRequest.Yes,
                            {New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                             New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen)})

                        OnRequesting(request)

                        If request.Answer = YesNoRequest.Yes Then
                            m_ErrorCode = 0
                        Else
                            Clear()
                            m_ErrorCode = 160
                            Exit Sub
                        End If
                    Else
                        m_ErrorCode = 0

                    End If

                End If

                ' m_SK is only ever set True here, never reset.
                If AV.IsSpecialHa(m_dA) Then m_SK = True

                ' The naming routine follows the layout decided above: 2er3er naming for the
                ' 2er3er kind and for complete rails flagged as 2er3er.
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
                'Weiter mit Ecken im Interfall
                'anzahl unserer zulaessigen Ecken
                If m_Accept_Secoundary = True And Elementteilung = 2 And m_nStud > 3 Then
                    Select Case m_Fall
                        Case 1, 2, 3, 4, 8, 9 'Innen, Rand und Eckfall
                            m_nSecoundary = MathPlus.RoundUp(Of Integer)(0.5 * m_Elementanzahl / m_nSecCorner)
                        Case 5
                            'Fall ohne Ecke
                            m_nSecoundary = 1
                        Case 6, 7
                            'Fall ohne Ecke
                            m_nSecoundary = 1
                    End Select
                Else

                    m_nSecoundary = 0

                End If
                ' Runs only when a StudrailPosition is present and all checks above passed.
                Get_vorhua()
            End If
        Else
            m_Is_As_necessary = False
        End If


    End Sub

    ''' <summary>
    ''' Left empty, so this class raises no request for blade columns.
    ''' </summary>
    Public Overrides Sub BladeColumnRequest()

    End Sub

End Class
