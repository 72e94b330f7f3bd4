' Checks a design action m_VEd against resistances computed over control perimeters. When those
' resistances fall short, it sizes stud elements, a provided length, a type string and a cost.
' Calculation wraps DoCalculation, which runs its steps in a fixed order: the ratio checks, the
' inner perimeter and Acrit, the resistance iterations and the required length, then the stud
' count, layout, naming and cost. Each resistance iteration writes one slot of the five-slot
' result arrays. The perimeter functions Get_u, Get_u_SIA43627 and Get_ua_SIA43627 overwrite
' shared fields such as m_a0, m_b0, m_dui, m_delta and m_TempPerimeterType, so a caller must read
' those fields right after the call that set them. Questions to the user go through OnRequesting,
' and each one is skipped while m_IsDataWritingBack is set. The answers set m_IsRepeated or
' m_ErrorCode.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports ASFramework
Imports ZUL6
Imports SOLRITO.Contracts.EnumDictionary
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Math
Imports SellaVia.Measurement

Namespace HDB974

    <Serializable>
    Partial Public Class SIA262Calculation
        Inherits DesignCodeMethodBase
        Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, _
            IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType))
        Implements IInnerPerimeterResultSIA262(Of PerimeterType)
        Implements IOuterPerimeterResultSIA262(Of PerimeterType)


        ''' <summary>
        ''' Returns m_PerimeterType, which DoCalculation assigns from m_Fall before any perimeter is
        ''' computed: cases 1, 5 and 10 give Type_0, cases 2, 3, 6 and 11 give Type_1, cases 4 and 7
        ''' give Type_3, case 8 gives Type_4 and case 9 gives Type_5. Any other m_Fall keeps the
        ''' previous value. It can differ from InnerPerimeterType and OuterPerimeterType, which name
        ''' the shape that actually won.
        ''' </summary>
        Public ReadOnly Property PerimeterType As PerimeterType Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).PerimeterType
            Get
                Return m_PerimeterType
            End Get
        End Property


#Region "readonly properties"


        ''' <summary>
        ''' Slot 0 of m_VRd holds the Get_VRd result with n = 1 on m_ucrit. DoCalculation compares
        ''' m_VEd / m_ke against it to decide whether any reinforcement is needed at all.
        ''' </summary>
        Public ReadOnly Property VRdeff As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VRdeff
            Get
                Return m_VRd(0)
            End Get
        End Property

        ''' <summary>
        ''' Slot 1 is the upper resistance. DoCalculation has already capped it at 3.5 * m_tau_cd *
        ''' m_ucrit * dm and, with m_WithHDB, first at 4 * m_ucrit * dm, so the value read here is
        ''' the limited one.
        ''' </summary>
        Public ReadOnly Property VRdMaxHDB As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VRdMaxHDB
            Get
                Return m_VRd(1)
            End Get
        End Property


        ''' <summary>
        ''' Slot 2 is the value Get_erflw_HDB compares with m_VEd / m_ke_red after each Get_VRd_a
        ''' call. After a run it holds the value from the last bisection step.
        ''' </summary>
        Public ReadOnly Property VRda As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VRda
            Get
                Return m_VRd(2)
            End Get
        End Property

        ''' <summary>
        ''' InitValues sets this to True. Only the branch where m_VEd / m_ke stays within m_VRd(0)
        ''' sets it to False.
        ''' </summary>
        Public ReadOnly Property AsNecessary As Boolean Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).AsNecessary
            Get
                Return m_Is_As_necessary
            End Get
        End Property


        ''' <summary>
        ''' The division is unguarded. In Double arithmetic m_ke = 0 yields Infinity, or NaN when
        ''' m_VEd is also 0, rather than an exception.
        ''' </summary>
        Public ReadOnly Property VdKe As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VdKe
            Get
                Return m_VEd / m_ke
            End Get
        End Property
        ''' <summary>
        ''' DoCalculation caps m_ke_u at 1, and at 0.9 for m_Fall 8 and 9. So for a positive m_ke_u
        ''' and m_VEd this value is never below m_VEd itself.
        ''' </summary>
        Public ReadOnly Property VdKeU As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VdKeU
            Get
                Return m_VEd / m_ke_u
            End Get
        End Property
        ''' <summary>
        ''' Reads the same m_WithSteelShearHead field as WithSteelShearHead, so both interface
        ''' members always agree.
        ''' </summary>
        Public ReadOnly Property WidthSteelShearHead As Boolean Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).WidthSteelShearHead
            Get
                Return m_WithSteelShearHead
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation of CSSH. It shares m_cSSH with the public cSSH property,
        ''' the offset subtracted from m_d to get m_dmX when a steel shear head is used.
        ''' </summary>
        Private ReadOnly Property CSSHValue As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).CSSH
            Get
                Return m_cSSH
            End Get
        End Property

        ''' <summary>
        ''' m_d is the mean of m_dm_x and m_dm_y, recomputed by either depth setter. While
        ''' Calculation runs with a steel shear head it is raised by m_hA_PenetrationDepth, so
        ''' outside a run this reads the reduced mean.
        ''' </summary>
        Public ReadOnly Property DmValue As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Dm
            Get
                Return m_d
            End Get
        End Property

        ''' <summary>
        ''' Above 0.0000009, DoCalculation subtracts m_Acrit * m_SIGMA_0 from m_VEd before every
        ''' resistance check. Zero, negative and tiny values leave m_VEd unchanged.
        ''' </summary>
        Public ReadOnly Property SIGMA_0 As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).SIGMA_0
            Get
                Return m_SIGMA_0
            End Get
        End Property


        ''' <summary>
        ''' Records which cap limited m_VRd(1). It is VRdmax_2 without HDB and VRdmax_3 with it,
        ''' raised to VRdmax_4 when the 4 * m_ucrit * dm cap applies and to VRdmax_35 when the 3.5 *
        ''' m_tau_cd cap applies. The later check wins when both apply.
        ''' </summary>
        Public ReadOnly Property VrdMaxLimitType As eVRdmaxLimitType Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VrdMaxLimitType
            Get
                Return m_VRdmaxLimitType
            End Get
        End Property

        ''' <summary>
        ''' Red selects the Get_u_SIA43627 family and Krit the Get_u family in GetU and Get_ua. The
        ''' ke_From setter chooses it, and DoCalculation sets it again from m_ke_From and
        ''' m_IsBladeColumn.
        ''' </summary>
        Public ReadOnly Property UTypeSIA As eU_TYP_SIA Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).UTypeSIA
            Get
                Return m_u_Type
            End Get
        End Property


        ''' <summary>
        ''' m_nue is derived only on the branch that needs reinforcement, and InitValues does not
        ''' reset it. So runs that end earlier report the previous run's value.
        ''' </summary>
        Public ReadOnly Property Nue As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Nue
            Get
                Return m_nue
            End Get
        End Property


        ''' <summary>
        ''' m_l is set by the type-name routines, for example to m_lel1 in
        ''' Get_Typ_Name_complete_SteelShearHead. Get_CostLanladexRiss31 prices the rail length from
        ''' it.
        ''' </summary>
        Public ReadOnly Property L As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).L
            Get
                Return m_l
            End Get
        End Property

        ''' <summary>
        ''' InitValues clears m_lu each run. Get_Typ_Name_complete_SteelShearHead sets it to 75 and
        ''' adds it to the printed total.
        ''' </summary>
        Public ReadOnly Property Lu As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Lu
            Get
                Return m_lu
            End Get
        End Property

        ''' <summary>
        ''' GetAsEmergency computes it as 1.5 * m_VEd / (1.4 * m_fsd): m_VEd = 600000 and m_fsd =
        ''' 435 give 900000 / 609 ≈ 1477.8. It runs only on the layout path, so other outcomes keep
        ''' the prior value.
        ''' </summary>
        Public ReadOnly Property AsEmergency As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).AsEmergency
            Get
                Return m_AsEmergency
            End Get
        End Property


        ''' <summary>
        ''' Returns the same m_SteelShearHead object as SteelShearHead, without the interface
        ''' mapping.
        ''' </summary>
        Public ReadOnly Property ISteelShearHead As ISSHProperties
            Get
                Return m_SteelShearHead
            End Get
        End Property

        ''' <summary>
        ''' Set only for m_Fall 1, 5 and 10, to whether m_VEd / (m_fcd * St0.a * 100) exceeds 3
        ''' after the m_SIGMA_0 reduction. Every other case keeps the previous value.
        ''' </summary>
        Public ReadOnly Property Kc4218 As Boolean Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Kc4218
            Get
                Return m_kc4218
            End Get
        End Property


        ''' <summary>
        ''' MaximumAllowableLocalConcretePressureRequest sets this to True when m_VEd exceeds m_Kc *
        ''' m_fcd * St0.a * 100. The run continues either way.
        ''' </summary>
        Public ReadOnly Property IsLocalPressureExceeded As Boolean Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).IsLocalPressureExceeded
            Get
                Return m_IsLocalPressureExceeded
            End Get
        End Property

        ''' <summary>
        ''' Comes from the table in the Beton setter. A concrete string the table does not cover
        ''' keeps the earlier value.
        ''' </summary>
        Public ReadOnly Property TauCd As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).TauCd
            Get
                Return m_tau_cd
            End Get
        End Property
        ''' <summary>
        ''' Private explicit implementation of Fsd. The constructor sets m_fsd to 435, and max_roh,
        ''' the ω conversions and GetAsEmergency divide by it.
        ''' </summary>
        Private ReadOnly Property FsdValue As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Fsd
            Get
                Return m_fsd
            End Get
        End Property


        ''' <summary>
        ''' m_VRd_sy is set near the end of the layout path from m_dA, m_fyd, m_Elementanzahl and
        ''' m_nue, with factor 2 or 3 depending on Elementteilung.
        ''' </summary>
        Public ReadOnly Property Vrdsy As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Vrdsy
            Get
                Return m_VRd_sy
            End Get
        End Property

#End Region

#Region "index readonly properties all"

        ''' <summary>
        ''' Returns the array reference, not a copy, so a caller writing into it changes this
        ''' object's results. The same holds for every array property in this region.
        ''' </summary>
        Private ReadOnly Property M0d_xValues As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).M0d_x
            Get
                Return m_m0d_x
            End Get
        End Property

        Public ReadOnly Property M0d_y As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).M0d_y
            Get
                Return m_m0d_y
            End Get
        End Property

        ''' <summary>
        ''' After Get_VRd, each slot holds the clamped moment of the last iteration step, raised to
        ''' at least half of m0d for that slot.
        ''' </summary>
        Public ReadOnly Property MRd_x As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).MRd_x
            Get
                Return m_mRd_x
            End Get
        End Property

        Public ReadOnly Property MRd_y As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).MRd_y
            Get
                Return m_mRd_y
            End Get
        End Property

        ''' <summary>
        ''' Each slot is 0.15 * l / 1000 * (m0d / mRd)^1.5, with l the lx or ly chosen in Get_VRd.
        ''' DoCalculation feeds the larger of the x and y values into kr.
        ''' </summary>
        Public ReadOnly Property Ry_x As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Ry_x
            Get
                Return m_ry_x
            End Get
        End Property

        Public ReadOnly Property Ry_y As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Ry_y
            Get
                Return m_ry_y
            End Get
        End Property


        ''' <summary>
        ''' DoCalculation zeroes all five slots at its start and then writes slots 0 to 2. Each is
        ''' the larger of 1 / (0.45 + 0.9 * grain factor * max ry) and a depth-based lower bound.
        ''' </summary>
        Public ReadOnly Property Kr As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).Kr
            Get
                Return m_kr
            End Get
        End Property


        Private ReadOnly Property VRd_x As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VRd_x
            Get
                Return m_VRd_x
            End Get
        End Property

        Private ReadOnly Property VRd_y As Double() Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).VRd_y
            Get
                Return m_VRd_y
            End Get
        End Property

#End Region


#Region "Calculated Inner Perimeter properties"

        ''' <summary>
        ''' Because this returns Me, the inner-perimeter interface members are served by this
        ''' object's own explicit implementations, InnerPerimeterType and UCrit.
        ''' </summary>
        Public ReadOnly Property InnerPerimeter As IInnerPerimeterResultSIA262(Of PerimeterType) Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).InnerPerimeter
            Get
                '' die Werte kommen direkt aus dem Objekt wegen des Json Serialisieren
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' GetU and Get_Acrit copy m_InnerPerimeterType from m_TempPerimeterType, so it names the
        ''' shape of the last control perimeter those methods computed.
        ''' </summary>
        Private ReadOnly Property InnerPerimeterType As PerimeterType Implements IInnerPerimeterResultSIA262(Of PerimeterType).PerimeterType
            Get
                Return m_InnerPerimeterType
            End Get
        End Property

        ''' <summary>
        ''' GetU computes m_ucrit at half of Get_dm(dm_5_ucrit). Slots 0 and 1, both caps and the
        ''' required-ratio searches all scale with it.
        ''' </summary>
        Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultSIA262(Of PerimeterType).UCrit
            Get
                Return m_ucrit
            End Get
        End Property

#End Region

#Region "Calculated Outer Perimeter properties"

        ''' <summary>
        ''' Returns Me, like InnerPerimeter, so the outer values come from UReq, UAvailable,
        ''' LsAvailable and LsReq on this object.
        ''' </summary>
        Public ReadOnly Property OuterPerimeter As IOuterPerimeterResultSIA262(Of PerimeterType) Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).OuterPerimeter
            Get
                '' die Werte kommen direkt aus dem Objekt wegen des Json Serialisieren
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Set from m_TempPerimeterType after Get_erflw_HDB on the path without HDB, and again in
        ''' Get_vorhua for the perimeter at m_lsExisting.
        ''' </summary>
        Private ReadOnly Property OuterPerimeterType As PerimeterType Implements IOuterPerimeterResultSIA262(Of PerimeterType).PerimeterType
            Get
                Return m_OuterPerimeterType
            End Get
        End Property

        ''' <summary>
        ''' Every Get_ua call overwrites m_ua. Get_vorhua ends by recomputing it at the required
        ''' m_ls, so after a full run this is the perimeter for the required length, not the
        ''' provided one.
        ''' </summary>
        Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultSIA262(Of PerimeterType).UReq
            Get
                Return m_ua
            End Get
        End Property

        ''' <summary>
        ''' Captured in Get_vorhua while m_ls is temporarily set to m_lsExisting.
        ''' </summary>
        Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultSIA262(Of PerimeterType).UAvailable
            Get
                Return m_vorh_ua
            End Get
        End Property
        ''' <summary>
        ''' m_lsExisting is the length provided by the chosen stud count. DoCalculation computes it
        ''' per HDBArt and recomputes it for small intervals and steel shear heads.
        ''' </summary>
        Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultSIA262(Of PerimeterType).LsAvailable
            Get
                Return m_lsExisting
            End Get
        End Property
        Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultSIA262(Of PerimeterType).LsReq
            Get
                Return erf_ls_HDB
            End Get
        End Property

        ''' <summary>
        ''' Private explicit implementation that forwards to the overridable HDBArt property.
        ''' </summary>
        Private ReadOnly Property ResultHDBArt As HDBArt Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).HDBArt
            Get
                Return Me.HDBArt
            End Get
        End Property
#End Region


#Region "Öffnung"

        ''' <summary>
        ''' Always returns 0.
        ''' </summary>
        Public ReadOnly Property deltaVEdSlab As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).deltaVEdSlab
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Holds m_Acrit * m_SIGMA_0, the same amount DoCalculation removed from m_VEd. It is
        ''' written only when m_SIGMA_0 exceeds 0.0000009.
        ''' </summary>
        Public ReadOnly Property deltaVEdSigma0_qD As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).deltaVEdSigma0_qD
            Get
                Return m_deltaVEdSigma0_qD
            End Get
        End Property
        ''' <summary>
        ''' m_dua is the deduction for the outer perimeter. Get_ua copies the hole deduction of the
        ''' Get_u path into it, or Get_dua_OPENING sums the opening values on the SIA43627 path.
        ''' </summary>
        Public ReadOnly Property dua As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).dua
            Get
                Return m_dua
            End Get
        End Property

        ''' <summary>
        ''' m_dui is the hole deduction of the last perimeter call. Get_ua puts the inner value back
        ''' after its outer Get_u call.
        ''' </summary>
        Public ReadOnly Property dui As Double Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).dui
            Get
                Return m_dui
            End Get
        End Property

#End Region


#Region "Constructor"

        ''' <summary>
        ''' Sizes each result array to indices 0 to 4, five slots addressed by eSIA262_Value. It
        ''' also sets m_fsd = 435 and m_GAMMA_S = 1.15. m_fyd is left to the HDBArt setter, which
        ''' divides by m_GAMMA_S.
        ''' </summary>
        Public Sub New(ByVal serviceContainer As IApplicationService,
                ByVal calculationKernelService As CalculationKernelServices)
            MyBase.New(serviceContainer, calculationKernelService)
            m_WithSteelShearHead = False
            ReDim m_kr(4)
            ReDim m_ry_x(4)
            ReDim m_ry_y(4)
            ReDim m_m0d_x(4)
            ReDim m_m0d_y(4)
            ReDim m_mRd_x(4)
            ReDim m_mRd_y(4)
            ReDim m_VRd(4)
            ReDim m_VRd_x(4)
            ReDim m_VRd_y(4)
            m_fsd = 435
            m_ShowMessage = True
            m_GAMMA_S = 1.15
        End Sub
#End Region

        ''' <summary>
        ''' With False most OnRequesting calls are skipped. RohGreaterMaxRoh, RohGreaterEqualMinRoh
        ''' and Get_erflw_HDB still ask unless m_IsDataWritingBack is set. It also decides how the
        ''' outer element-distance check ends.
        ''' </summary>
        Public Property ShowMessage As Boolean
            Set(ByVal value As Boolean)
                m_ShowMessage = value
            End Set
            Get
                Return m_ShowMessage
            End Get
        End Property

        ''' <summary>
        ''' InitValues and Get_Cost reset m_Cost. A run that stops after the ratio checks reports 0;
        ''' one stopped by those checks keeps the prior cost.
        ''' </summary>
        Public ReadOnly Property Costs As Double
            Get
                Return m_Cost
            End Get
        End Property

#Region "Steel Shear Head "

        ''' <summary>
        ''' m_dmX = m_d − m_cSSH and m_dmMin depend on this offset. m_cSSH / m_d also sets PreFac =
        ''' max(2, 3 − 6 * ratio): 20 / 200 gives 2.4.
        ''' </summary>
        Public Property cSSH As Double
            Set(ByVal Value As Double)
                m_cSSH = Value
            End Set
            Get
                Return m_cSSH
            End Get
        End Property

        ''' <summary>
        ''' Whenever m_WithSteelShearHead is True, the run reads A, X, Name and PF from this object,
        ''' so it must be assigned before Calculation. Only CheckOpenings tests it for Nothing.
        ''' </summary>
        Public Property SteelShearHead As ISSHProperties Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).SteelShearHead
            Set(Value As ISSHProperties)
                m_SteelShearHead = Value
            End Set
            Get
                Return m_SteelShearHead
            End Get
        End Property
#End Region

        Public Overrides Property HDBArt As EnumDictionary.eHDBArt
            Get
                Return MyBase.HDBArt
            End Get
            Set(ByVal Value As EnumDictionary.eHDBArt)
                MyBase.HDBArt = Value
                ' Read after the base assignment, so the new kind decides. LANLADEX_RISS_31 gives
                ' fyd = 355/1.15 ≈ 308.7 and every other kind 500/1.15 ≈ 434.8. Both m_WithHDB
                ' branches give the same value.
                If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                    If Not m_WithHDB Then
                        m_fyd = 355 / m_GAMMA_S
                    Else
                        m_fyd = 355 / m_GAMMA_S
                    End If
                Else
                    m_fyd = 500 / m_GAMMA_S
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stores the string through the base first and then reads m_Beton. The second two-digit
        ''' group picks m_fcd and m_tau_cd: "C30/37" yields groups 30 and 37, hence m_fcd = 20 and
        ''' m_tau_cd = 1.1.
        ''' </summary>
        Public Overrides Property Beton As String
            Get
                Return m_Beton
            End Get
            Set(ByVal Value As String)
                MyBase.Beton = Value
                Dim C_Klasse As String = "C *(\d{2}) *\/ *(\d{2})" ' => Match.Groups(1).Value = 25 / Match.Groups(2).Value = 30
                Dim fcd As String = Text.RegularExpressions.Regex.Match(m_Beton, C_Klasse).Groups(2).Value
                ' A string without a match, or with a second number not listed, keeps the earlier
                ' m_fcd and m_tau_cd. max_roh and every resistance then use those earlier values.
                Select Case fcd
                    Case "25"
                        m_fcd = 13.5
                        m_tau_cd = 0.9
                    Case "30"
                        m_fcd = 16.5
                        m_tau_cd = 1
                    Case "37"
                        m_fcd = 20
                        m_tau_cd = 1.1
                    Case "45"
                        m_fcd = 22
                        m_tau_cd = 1.2
                    Case "50"
                        m_fcd = 24
                        m_tau_cd = 1.25
                    Case "55"
                        m_fcd = 26
                        m_tau_cd = 1.35
                    Case "60"
                        m_fcd = 28
                        m_tau_cd = 1.4
                End Select
            End Set
        End Property

        Public ReadOnly Property fsd As Double
            Get
                Return m_fsd
            End Get
        End Property

        Public ReadOnly Property tau_cd As Double
            Get
                Return m_tau_cd
            End Get
        End Property

        ''' <summary>
        ''' Default property, so calc(i) reads m_m0d_x(i). Indices outside 0 to 4 throw
        ''' IndexOutOfRangeException here and in the other indexed properties below.
        ''' </summary>
        Default Public ReadOnly Property m0d_x(ByVal index As Integer) As Double
            Get
                Return m_m0d_x(index)
            End Get
        End Property

        Public ReadOnly Property m0d_y(ByVal index As Integer) As Double
            Get
                Return m_m0d_y(index)
            End Get
        End Property

        Public ReadOnly Property mRd_x(ByVal index As Integer) As Double
            Get
                Return m_mRd_x(index)
            End Get
        End Property

        Public ReadOnly Property mRd_y(ByVal index As Integer) As Double
            Get
                Return m_mRd_y(index)
            End Get
        End Property

        Public ReadOnly Property ry_x(ByVal index As Integer) As Double
            Get
                Return m_ry_x(index)
            End Get
        End Property

        Public ReadOnly Property ry_y(ByVal index As Integer) As Double
            Get
                Return m_ry_y(index)
            End Get
        End Property

        Public ReadOnly Property kr(ByVal index As Integer) As Double
            Get
                Return m_kr(index)
            End Get
        End Property

        Public ReadOnly Property VRd_x(ByVal index As Integer) As Double
            Get
                Return m_VRd_x(index)
            End Get
        End Property

        Public ReadOnly Property VRd_y(ByVal index As Integer) As Double
            Get
                Return m_VRd_y(index)
            End Get
        End Property

        Public ReadOnly Property V_Rd(ByVal index As Integer) As Double
            Get
                Return m_VRd(index)
            End Get
        End Property

        ''' <summary>
        ''' DoCalculation overwrites m_ke with 1 on the LEF_SIA_43627 and blade-column paths, so a
        ''' value set here survives only on the remaining paths.
        ''' </summary>
        Public Property ke As Double
            Set(ByVal Value As Double)
                m_ke = Value
            End Set
            Get
                Return m_ke
            End Get
        End Property

        ''' <summary>
        ''' Maps LEF_SIA_43627 to the Red perimeter and every other source to Krit. DoCalculation
        ''' forces m_ke_From to LEF_Input for a steel shear head by assigning the field, which
        ''' bypasses this mapping.
        ''' </summary>
        Public Property ke_From As EnumDictionary.eLEF_InputCalculation Implements ISIAClass.ke_From
            Set(ByVal Value As EnumDictionary.eLEF_InputCalculation)
                m_ke_From = Value
                Select Case m_ke_From
                    Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627
                        m_u_Type = eU_TYP_SIA.Red
                    Case Else
                        m_u_Type = eU_TYP_SIA.Krit
                End Select
            End Set
            Get
                Return m_ke_From
            End Get
        End Property

        Public ReadOnly Property ke_u As Double
            Get
                Return m_ke_u
            End Get
        End Property

        Public Property roh_x As Double
            Set(ByVal Value As Double)
                m_roh_x = Value
            End Set
            Get
                Return m_roh_x
            End Get
        End Property

        Public Property roh_y As Double
            Set(ByVal Value As Double)
                m_roh_y = Value
            End Set
            Get
                Return m_roh_y
            End Get
        End Property

        Public Property WithSteelShearHead As Boolean Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)).WithSteelShearHead
            Set(ByVal Value As Boolean)
                m_WithSteelShearHead = Value
            End Set
            Get
                Return m_WithSteelShearHead
            End Get
        End Property

        ''' <summary>
        ''' Set this before dm_x and dm_y. Their setters subtract the current value once, and a
        ''' later change does not update the stored depths.
        ''' </summary>
        Public Property hA_PenetrationDepth As Double
            Set(ByVal Value As Double)
                m_hA_PenetrationDepth = Value
            End Set
            Get
                Return m_hA_PenetrationDepth
            End Get
        End Property

        ''' <summary>
        ''' Stores the input and the reduced depth, then recomputes m_d from both directions.
        ''' hA_PenetrationDepth = 20, dm_x = 220 and dm_y = 200 store 200 and 180, giving m_d = 190.
        ''' Until dm_y is set, m_d averages with whatever m_dm_y holds.
        ''' </summary>
        Public Property dm_x As Double
            Set(ByVal Value As Double)
                m_dm_x_Input = Value
                m_dm_x = Value - m_hA_PenetrationDepth
                m_d = (m_dm_x + m_dm_y) / 2
            End Set
            Get
                Return m_dm_x
            End Get
        End Property

        Public Property dm_y As Double
            Set(ByVal Value As Double)
                m_dm_y_input = Value
                m_dm_y = Value - m_hA_PenetrationDepth
                m_d = (m_dm_x + m_dm_y) / 2
            End Set
            Get
                Return m_dm_y
            End Get
        End Property


        ''' <summary>
        ''' lx and ly enter the term 0.15 * l / 1000 in Get_VRd and Get_rohVRd. They are raised to
        ''' at least 25 times the direction's depth, except in GetSIA calls of Get_VRd and on the
        ''' path of Get_rohVRd without HDB.
        ''' </summary>
        Public Property lx As Double
            Set(ByVal Value As Double)
                m_lx = Value
            End Set
            Get
                Return m_lx
            End Get
        End Property


        Public Property ly As Double
            Set(ByVal Value As Double)
                m_ly = Value
            End Set
            Get
                Return m_ly
            End Get
        End Property

        ''' <summary>
        ''' DoCalculation turns this into m_MostGrainSize_Factor = max(1, 48 / (size + 16)): 32
        ''' gives 1, 16 gives 1.5 and 0 gives 3. The factor scales every rotation term and every kr
        ''' lower bound.
        ''' </summary>
        Public Property MostGrainSize As Integer
            Set(ByVal Value As Integer)
                m_MostGrainSize = Value
            End Set
            Get
                Return m_MostGrainSize
            End Get
        End Property

        ''' <summary>
        ''' A manual factor nue (PLUS) that replaces the one from d, as in the SIA 262:2013 kernel.
        ''' </summary>
        Public Property IsScaleFactorManually As Boolean

        ''' <summary>
        ''' Used only when IsScaleFactorManually is True, and only on the HDB path, because the path
        ''' without HDB resets m_nue to 1 afterwards.
        ''' </summary>
        Public Property ScaleFactorManually As Double = 1.0

        ''' <summary>
        ''' Same value as UReq.
        ''' </summary>
        Public ReadOnly Property erf_ua As Double
            Get
                Return m_ua
            End Get
        End Property

        ''' <summary>
        ''' m_a0, m_b0 and m_delta are scratch fields of the perimeter functions, so these
        ''' properties report whatever the last perimeter call left. Get_ua_SIA43627 starts its
        ''' outward extension from them.
        ''' </summary>
        Public ReadOnly Property a0 As Double Implements ISIAClass.a0
            Get
                Return m_a0
            End Get
        End Property

        Public ReadOnly Property b0 As Double Implements ISIAClass.b0
            Get
                Return m_b0
            End Get
        End Property
        Public ReadOnly Property delta As Double Implements ISIAClass.delta
            Get
                Return m_delta
            End Get
        End Property

        ''' <summary>
        ''' Codes without a Case, such as 80 from HeightOfCompressionArea, 1020 from the length
        ''' checks or 1300 from CheckOpenings, are returned as their number.
        ''' </summary>
        Public ReadOnly Property ErrorCodeText As String
            Get
                Select Case m_ErrorCode
                    Case 0 : Return "-"
                    Case 10, 100, 120, 121 : Return "m_Vd / m_ke > VRd max"
                    Case 20 : Return "Die zul. Spannung ist im äußeren Rundschnitt überschritten."
                    Case 30 : Return "Max. Anzahl der Anker überschritten "
                    Case 40 : Return "Keinen Ankerdurchmesser gefunden"
                    Case 50 : Return "Elementabstand Innen überschritten"
                    Case 160 : Return "Elementabstand Außen überschritten"
                    Case 70 : Return "zulässige Auflagerpressung überschritten"
                    Case 115 : Return "Die bezogene Druckzonenhöhe ist größer als ..."
                    Case 1000 : Return "Ankerhöhe zu niedrig"
                    Case 1100 : Return "CollisionColumnOpening"
                    Case 1200 : Return "BladeColumn"
                    Case Else : Return m_ErrorCode.ToString()
                End Select
            End Get
        End Property


#Region "Berechnung"


        ''' <summary>
        ''' Resets the per-run outputs. DoCalculation calls it only after both ratio checks pass, so
        ''' a run stopped by those checks keeps the previous outputs.
        ''' </summary>
        Private Sub InitValues()
            m_ErrorCode = 0
            m_Cost = 0
            m_Is_As_necessary = True
            m_nSecoundary = 0
            ' Elementteilung 1 is the default layout. Only the steel shear head stud count sets 2,
            ' which switches the m_VRd_sy factor to 3 and enables the small-interval recount and
            ' secondary elements.
            Elementteilung = 1
            m_typinnen = ""
            m_typaussen = ""
            m_lsExisting = 0
            m_lel1 = 0
            m_lel2 = 0
            m_lel3 = 0
            m_lel4 = 0
            m_lu = 0
            m_l1 = 0
            m_l2 = 0
            m_l3 = 0
            m_l4 = 0
            m_l5 = 0
            m_l6 = 0
            m_l7 = 0
            m_l8 = 0
            m_l9 = 0
            m_l10 = 0
            m_l11 = 0
            m_l12 = 0
            m_typ = ""
            m_SK = False
            m_ha = 0
            m_ld = 0
            m_dA = 0
        End Sub

#Region "Overrides"

        ''' <summary>
        ''' With m_fcd = 16.5 and m_fsd = 435: 0.425 * 16.5 / 435 * 100 ≈ 1.61. The same 0.425
        ''' bounds ω in HeightOfCompressionArea and Get_rohVRd.
        ''' </summary>
        Public Overrides ReadOnly Property max_roh As Double
            Get
                Dim roh As Double = 0.425 * m_fcd / m_fsd * 100
                Return roh
            End Get
        End Property

#End Region


#End Region

#Region "Private Function"

        ''' <summary>
        ''' Rounds max_roh to two decimals and lets each ratio exceed it by 0.0001: with 1.61, a
        ''' ratio of 1.6101 passes and 1.6102 fails. Failure sets code 1100 and ends the run.
        ''' </summary>
        Private Function RohGreaterMaxRoh() As Boolean
            Dim max_roh As Double = System.Math.Round(Me.max_roh, 2)

            Dim toleranz As Double = 0.0001

            If max_roh < m_roh_x - toleranz Or max_roh < m_roh_y - toleranz Then
                If Not m_IsDataWritingBack Then
                    OnRequesting(New ParameterRequest(Of OkRequest)("RohGreaterMaxRoh", OkRequest.Ok))
                End If

                m_ErrorCode = 1100
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Every branch where the minimum is not met returns False, so the run stops. Yes only sets
        ''' m_IsRepeated, and only while the larger minimum stays within max_roh; above it, and on No
        ''' or write-back, error 100 is set.
        ''' </summary>
        Private Function RohGreaterEqualMinRoh() As Boolean
            Dim min_roh As Double

            ' Get_min_rohM writes m0d at the e_ucrit slot and the minima. The minima are rounded
            ' again here before the comparison.
            Get_min_rohM()
            m_min_roh_x = System.Math.Round(m_min_roh_x, 2)
            m_min_roh_y = System.Math.Round(m_min_roh_y, 2)
            Dim toleranz As Double = 0.0001
            ' A ratio up to 0.0001 below its minimum still passes: a minimum of 0.30 accepts
            ' 0.2999.
            If m_min_roh_x > m_roh_x + toleranz Or m_min_roh_y > m_roh_y + toleranz Then

                min_roh = System.Math.Max(m_min_roh_x, m_min_roh_y)
                If min_roh > Me.max_roh Then m_ErrorCode = 100

                ' The request carries both minima and max_roh for display. It is built even when
                ' write-back then returns without sending it.
                Dim param = New ParameterRequest(Of YesNoRequest)("RohGreaterEqualMinRoh", YesNoRequest.Yes)
                param.Params.Add("min_roh_Mx", m_min_roh_x)
                param.Params.Add("min_roh_My", m_min_roh_y)
                param.Params.Add("max_roh_M", Me.max_roh)
                If m_IsDataWritingBack Then
                    m_ErrorCode = 100
                    Return False
                End If
                OnRequesting(param)

                Select Case param.Answer
                    Case YesNoRequest.Yes

                        m_IsRepeated = min_roh <= Me.max_roh
                        Return False
                    Case YesNoRequest.No
                        m_ErrorCode = 100
                        Return False
                End Select
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Only ω above 0.425 in either direction fails. Values between 0.2975 and 0.425 pass the
        ''' outer test and fall through to True. Failure sets code 80.
        ''' </summary>
        Private Function HeightOfCompressionArea() As Boolean

            If m_Omega_x > 0.2975 Or m_Omega_y > 0.2975 Then
                If m_Omega_x > 0.425 Or m_Omega_y > 0.425 Then
                    m_ErrorCode = 80
                    If m_ShowMessage And m_IsDataWritingBack = False Then
                        OnRequesting(New ParameterRequest(Of OkRequest)("HeightOfCompressionArea", OkRequest.Ok))

                    End If
                    Return False
                End If
            End If

            Return True
        End Function
        ''' <summary>
        ''' Always returns True. Code 70 is set only while the request is raised and is then reset
        ''' to 0, so an exceeded pressure is reported by IsLocalPressureExceeded rather than by
        ''' stopping. DoCalculation sets m_Kc just before calling.
        ''' </summary>
        Private Function MaximumAllowableLocalConcretePressureRequest() As Boolean
            m_IsLocalPressureExceeded = False
            If m_VEd > m_Kc * m_fcd * St0.a * 100 Then
                m_ErrorCode = 70
                Dim param = New ParameterRequest(Of OkRequest)("MaximumAllowableLocalConcretePressure", OkRequest.Ok)
                If m_ShowMessage And m_IsDataWritingBack = False Then
                    OnRequesting(param)
                End If
                m_ErrorCode = 0
                m_IsLocalPressureExceeded = True
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns True only for a Yes, which also sets m_IsRepeated so the caller leaves for
        ''' another pass. Suppressed messages or write-back return False without asking. The
        ''' parameters are the ratios from the preceding Get_rohVRd.
        ''' </summary>
        Protected Overrides Function VEdGreaterVRdmaxIncreaseRohRequest() As Boolean
            Dim param = New ParameterRequest(Of YesNoRequest)("VEdGreaterVRdmaxIncreaseRoh", YesNoRequest.Yes)
            param.Params.Add("erf_roh_x", m_erf_roh_x)
            param.Params.Add("erf_roh_y", m_erf_roh_y)
            If Not m_ShowMessage = True Or m_IsDataWritingBack Then Return False

            OnRequesting(param)
            Select Case param.Answer
                Case YesNoRequest.Yes
                    m_IsRepeated = True
                    Return True
                Case YesNoRequest.No
                    Return False
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Puts a trial resistance with n = 3.5 on m_ucrit into the e_tmp slot and reads m_VRd(4)
        ''' after it. It asks only when m_VEd / m_ke fits under that value. Only a Yes returns True
        ''' and sets m_IsRepeated.
        ''' </summary>
        Private Function RissShearRailRequest() As Boolean
            Get_VRd(False, EnumDictionary.eSIA262_Value.e_tmp, 3.5, m_ucrit, Get_dm(edm.dm_6_VRd))
            If m_VEd / m_ke <= m_VRd(4) Then
                Dim param = New ParameterRequest(Of YesNoRequest)("RissShearRail", YesNoRequest.Yes)
                If Not m_ShowMessage = True Or m_IsDataWritingBack Then Return False

                OnRequesting(param)
                Select Case param.Answer
                    Case YesNoRequest.Yes
                        m_IsRepeated = True
                        Return True
                    Case YesNoRequest.No
                        Return False
                End Select

            End If

            Return False
        End Function

#End Region

#Region "SIA 262 Calculation"

#Region "Override"


        ''' <summary>
        ''' The depth setters store depths reduced by m_hA_PenetrationDepth. For a steel shear head
        ''' this adds it back for the run and removes it afterwards: input 220 with 20 is stored as
        ''' 200 and used as 220. Every Exit Sub in DoCalculation returns here, so the removal runs
        ''' unless an exception escapes.
        ''' </summary>
        Protected Overrides Sub Calculation()
            If m_WithSteelShearHead Then
                m_dm_x += m_hA_PenetrationDepth
                m_dm_y += m_hA_PenetrationDepth
                m_d += m_hA_PenetrationDepth
            End If
            DoCalculation()
            If m_WithSteelShearHead Then
                m_dm_x -= m_hA_PenetrationDepth
                m_dm_y -= m_hA_PenetrationDepth
                m_d -= m_hA_PenetrationDepth
            End If
        End Sub

#End Region

#Region "Calculation"

        ''' <summary>
        ''' One design pass. Each failed check sets m_ErrorCode and returns, and some also set
        ''' m_IsRepeated for another pass. The order matters: Get_m0d sets the divisors Get_VRd
        ''' needs, GetU sets the m_ucrit every resistance uses, and Get_erflw_HDB sets the m_ls the
        ''' stud count reads.
        ''' </summary>
        Private Sub DoCalculation()
            Dim True_ = True

            ' When RohGreaterEqualMinRoh returns False, RohGreaterMaxRoh is never evaluated.
            If RohGreaterEqualMinRoh() Then
                If RohGreaterMaxRoh() Then

                    VARIABLE.D = m_A
                    VARIABLE.B = m_B
                    InitValues()
                    m_HDBcompleteAs2er3er = False
                    m_MostGrainSize_Factor = System.Math.Max(1, 48 / (m_MostGrainSize + 16))

                    Dim j As Byte

                    ' Sets m_a1, m_b1 and the blade flags. Without a steel shear head
                    ' Get_dm(dm_15_BladeColumn) is m_d; with one it is m_dmX, which is recomputed
                    ' and IsBladeColumn called again further down.
                    IsBladeColumn()

                    ' Same mapping as GetInnerPerimeterType. An m_Fall outside 1 to 11 keeps the
                    ' previous run's m_PerimeterType.
                    Select Case m_Fall
                        Case 1, 5, 10
                            m_PerimeterType = PerimeterType.Type_0
                        Case 2, 3, 6, 11
                            m_PerimeterType = PerimeterType.Type_1
                        Case 4, 7
                            m_PerimeterType = PerimeterType.Type_3
                        Case 8
                            m_PerimeterType = PerimeterType.Type_4
                        Case 9
                            m_PerimeterType = PerimeterType.Type_5
                    End Select
                    '' Arrays sind verkappte Pointer und werden vom Serialiser nicht erkannt
                    For j = 0 To 4
                        ' Clears all five slots of every result array before they are refilled.
                        ' m_ua is cleared here too.
                        m_kr(j) = 0
                        m_ry_x(j) = 0
                        m_ry_y(j) = 0
                        m_m0d_x(j) = 0
                        m_m0d_y(j) = 0
                        m_mRd_x(j) = 0
                        m_mRd_y(j) = 0
                        m_VRd(j) = 0
                        m_VRd_x(j) = 0
                        m_VRd_y(j) = 0
                        m_ua = 0
                    Next

                    ' With a steel shear head Get_dm returns m_dmX for several keys, so those keys
                    ' give 0 until m_dmX is set below.
                    m_dmX = 0 ' nur bei setzten von steelshunearhead
                    ' A positive AV.ErrorNr after Get_Stud_ha_ld ends the run with code 1000
                    ' before any perimeter is computed.
                    Get_Stud_ha_ld()
                    If AV.ErrorNr > 0 Then
                        m_ErrorCode = 1000
                        Exit Sub

                    End If

                    ' m_dm_red subtracts m_co for a BottomPlate slab and m_cu otherwise. The outer
                    ' perimeter offset, the outer distance limit and the Get_VRd_a depth all use
                    ' it.
                    If m_SlabTyp = EnumDictionary.eSlabTyp.BottomPlate Then
                        m_dm_red = m_d - m_co
                    Else
                        m_dm_red = m_d - m_cu
                    End If

                    m_dmMin = m_dm_red

                    ' m_dmX = m_d − m_cSSH, and m_dmMin is the smaller of that and m_dm_red: m_d
                    ' 220, m_cSSH 40 and m_dm_red 170 give 180 and 170. IsBladeColumn runs again
                    ' because dm_15_BladeColumn now resolves to m_dmX. A blade column sets 1200,
                    ' but the run continues.
                    If m_WithSteelShearHead Then
                        m_dmMin = System.Math.Min(m_d - m_cSSH, m_dm_red)
                        m_dmX = m_d - m_cSSH
                        ' Assigning the field bypasses the ke_From setter, so the Select below,
                        ' not the setter, decides m_u_Type.
                        m_ke_From = EnumDictionary.eLEF_InputCalculation.LEF_Input
                        PL.hm = m_dmX / 10
                        IsBladeColumn()
                        If m_IsBladeColumn Then
                            m_ErrorCode = 1200
                        End If
                        ST.IsBladeColumn = m_IsBladeColumn
                    End If

                    ' LEF_SIA_43627 uses the reduced perimeter with m_ke = 1 and m_ke_u = reduced
                    ' / full perimeter at 0.5 * m_d: 1600 over 2000 gives 0.8. Other sources keep
                    ' the given m_ke as m_ke_u unless a blade column forces the reduced variant.
                    Select Case m_ke_From
                        Case EnumDictionary.eLEF_InputCalculation.LEF_SIA_43627
                            m_u_Type = eU_TYP_SIA.Red
                            Select Case m_Fall
                                Case 1, 5, 10
                                    m_ke = 1
                                Case Else
                                    m_ke = 1
                            End Select
                            ' The left operand Get_u_SIA43627 runs first, then Get_u. Both
                            ' overwrite the shared perimeter fields, so afterwards m_a0, m_b0 and
                            ' m_TempPerimeterType belong to the Get_u call.
                            m_ke_u = Get_u_SIA43627(0.5 * m_d) / Get_u(0.5 * m_d)
                        Case Else
                            If Not m_IsBladeColumn Then
                                m_u_Type = eU_TYP_SIA.Krit
                                m_ke_u = m_ke
                            Else
                                m_u_Type = eU_TYP_SIA.Red
                                m_ke = 1
                                m_ke_u = Get_u_SIA43627(0.5 * m_d) / Get_u(0.5 * m_d)
                            End If
                    End Select

                    ' With m_ke = 1.2 on the Krit path, m_ke_u becomes 1.
                    m_ke_u = System.Math.Min(m_ke_u, 1)
                    If m_Fall = 8 Or m_Fall = 9 Then m_ke_u = System.Math.Min(m_ke_u, 0.9)

                    ' These report calls run both perimeter functions again and rewrite m_Anom and
                    ' the geometry fields. A nom prints the value the preceding Get_u_SIA43627
                    ' report call produced.
                    Reporting.WriteLine("u krit = " & Format(Get_u(0.5 * m_d), "0.00"))
                    Reporting.WriteLine("u red = " & Format(Get_u_SIA43627(0.5 * m_d), "0.00"))
                    Reporting.WriteLine("A nom = " & Format(m_Anom, "0.00"))
                    Reporting.WriteLine("ke = " & Format(m_ke, "0.00"))
                    Reporting.WriteLine("ke,u = " & Format(m_ke_u, "0.00"))

                    ' GetU uses half of Get_dm(dm_5_ucrit), which is m_dmX with a steel shear head
                    ' and m_d otherwise, and it records m_InnerPerimeterType.
                    m_ucrit = GetU()
                    ' m_SIGMA_0 = 0.05 and m_Acrit = 400000 remove 20000 from m_VEd and store it
                    ' as m_deltaVEdSigma0_qD. Every later check uses the reduced m_VEd.
                    If m_SIGMA_0 > 0.0000009 Then
                        Get_Acrit()
                        m_deltaVEdSigma0_qD = m_Acrit * m_SIGMA_0
                        m_VEd = m_VEd - m_Acrit * m_SIGMA_0
                    End If

                    ' m_Kc enters the local limit m_Kc * m_fcd * St0.a * 100. It is 3 for m_Fall
                    ' 1, 5 and 10 and 1 for all others.
                    Select Case m_Fall
                        Case 1, 5, 10
                            m_Kc = 3
                            m_kc4218 = m_VEd / (m_fcd * St0.a * 100) > 3
                        Case 2, 3, 6, 9

                            m_Kc = 1
                        Case Else

                            m_Kc = 1
                    End Select
                    ' MaximumAllowableLocalConcretePressureRequest always returns True, so this
                    ' block always runs.
                    If MaximumAllowableLocalConcretePressureRequest() Then

                        ' Get_m0d also sets m_a0d_x and m_a0d_y, which every later Get_VRd and
                        ' Get_rohVRd divides by, so it has to come first.
                        Get_m0d(m_VEd, EnumDictionary.eSIA262_Value.e_ucrit)
                        ' With m_roh_x = 1.0, m_fsd = 435 and m_fcd = 16.5: 0.01 * 435 / 16.5 ≈
                        ' 0.264, which passes HeightOfCompressionArea.
                        m_Omega_x = (m_roh_x / 100 * m_fsd) / m_fcd
                        m_Omega_y = (m_roh_y / 100 * m_fsd) / m_fcd

                        If HeightOfCompressionArea() Then

                            ' GetSIA True with n = 1 keeps lx and ly and uses lower-bound factor
                            ' 1. For kr: grain factor 1, max ry 0.02 and m_d 200 give 1 / 0.468 ≈
                            ' 2.14 against the bound 1 / 1.44 ≈ 0.69, so kr = 2.14.
                            Get_VRd(True_, EnumDictionary.eSIA262_Value.e_ucrit, 1, m_ucrit, Get_dm(edm.dm_6_VRd))
                            m_kr(0) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(0), m_ry_y(0))), 1 / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))

                            ' Without HDB the upper resistance is a GetSIA call with n = 2 at
                            ' dm_8_VRd_max. Only the 3.5 * m_tau_cd cap below applies to it.
                            If Not m_WithHDB Then
                                Get_VRd(True_, EnumDictionary.eSIA262_Value.e_VRdmax, 2, m_ucrit, Get_dm(edm.dm_8_VRd_max))
                                m_kr(1) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(1), m_ry_y(1))), 1 / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))
                                m_VRdmaxLimitType = eVRdmaxLimitType.VRdmax_2
                            Else


                                ' With HDB the calls use GetSIA False, so l is at least 25 depths
                                ' and Get_VRd scales its lower bound by 2/3, or 4/7 for
                                ' LANLADEX_RISS_31.
                                m_VRdmaxLimitType = eVRdmaxLimitType.VRdmax_3

                                If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                                    ' LANLADEX_RISS_31 uses factor 3.5 and a 4/7 share in the kr
                                    ' lower bound.
                                    Get_VRd(False, EnumDictionary.eSIA262_Value.e_VRdmax, 3.5, m_ucrit, Get_dm(edm.dm_8_VRd_max))
                                    m_kr(1) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(1), m_ry_y(1))), (4 / 7) / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))
                                Else
                                    ' PreFac = max(2, 3 − 6 * m_cSSH / m_d): m_cSSH 20 and m_d 200
                                    ' give 2.4. From m_cSSH / m_d = 1/6 upward it stays at 2.
                                    If m_WithSteelShearHead Then
                                        Dim PreFac As Double = System.Math.Max(2, 3 - (m_cSSH / m_d) * 6) ' bei geringerem Abstand wird der kr-Faktor =1 verkleinert
                                        PlusRTF.OutText(m_SteelShearHead.Name & " : kr-PreFac = " & PreFac)
                                        Get_VRd(False, EnumDictionary.eSIA262_Value.e_VRdmax, PreFac, m_ucrit, Get_dm(edm.dm_8_VRd_max))
                                        m_kr(1) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(1), m_ry_y(1))), 1 / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))
                                    Else
                                        ' Without a steel shear head the factor is 3 and the kr
                                        ' lower bound is scaled by 3 / 4.5.
                                        Get_VRd(False, EnumDictionary.eSIA262_Value.e_VRdmax, 3, m_ucrit, Get_dm(edm.dm_8_VRd_max))
                                        m_kr(1) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(1), m_ry_y(1))), (3 / 4.5) / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))
                                    End If
                                End If

                                ' m_ucrit 2000 and dm 200 allow 4 * 2000 * 200 = 1600000. A larger
                                ' m_VRd(1) is clipped to that and flagged VRdmax_4.
                                If m_VRd(1) > 4 * m_ucrit * Get_dm(edm.dm_8_VRd_max) Then m_VRdmaxLimitType = eVRdmaxLimitType.VRdmax_4
                                m_VRd(1) = System.Math.Min(m_VRd(1), 4 * m_ucrit * Get_dm(edm.dm_8_VRd_max))
                            End If


                            ' Applies on both branches. With m_tau_cd 1 and the same numbers the
                            ' cap is 1400000, below the 4x cap, so this check sets the final limit
                            ' type.
                            If m_VRd(1) > 3.5 * m_tau_cd * m_ucrit * Get_dm(edm.dm_8_VRd_max) Then m_VRdmaxLimitType = eVRdmaxLimitType.VRdmax_35

                            m_VRd(1) = System.Math.Min(m_VRd(1), 3.5 * m_tau_cd * m_ucrit * Get_dm(edm.dm_8_VRd_max))
                            ' Reinforcement is needed only when m_VEd / m_ke exceeds slot 0.
                            ' Otherwise the final Else only records that no As is needed and
                            ' prices a steel shear head.
                            If (m_VEd / m_ke > m_VRd(0)) Then

                                Select Case m_WithHDB

                                    Case True_
                                        ' With HDB, exceeding the capped upper resistance sets
                                        ' code 10. Below 4 * m_ucrit * m_d, required ratios are
                                        ' computed with factor 3.5 for LANLADEX_RISS_31, 3
                                        ' otherwise, or 2 with a steel shear head. A higher ratio
                                        ' is offered only when both ratios are positive and within
                                        ' Get_rohVRd's maxima.
                                        If m_VEd / m_ke > m_VRd(1) Then

                                            m_ErrorCode = 10
                                            If m_VEd / m_ke < 4 * m_ucrit * m_d Then


                                                If Not m_WithSteelShearHead Then


                                                    If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                                                        Get_rohVRd(m_VEd / m_ke, EnumDictionary.eSIA262_Value.e_ucrit, 3.5)

                                                    Else

                                                        Get_rohVRd(m_VEd / m_ke, EnumDictionary.eSIA262_Value.e_ucrit, 3)

                                                    End If

                                                Else

                                                    Get_rohVRd(m_VEd / m_ke, EnumDictionary.eSIA262_Value.e_ucrit, 2)
                                                End If

                                                If m_erf_roh_x <= m_max_roh_x And m_erf_roh_y <= m_max_roh_y And m_erf_roh_x > 0 And m_erf_roh_y > 0 Then
                                                    ' A Yes sets m_IsRepeated and leaves. Any other
                                                    ' outcome falls through to the error message.
                                                    If VEdGreaterVRdmaxIncreaseRohRequest() Then
                                                        Exit Sub
                                                    End If
                                                End If

                                            End If

                                            ' The run stops with code 10 here whether or not the
                                            ' message is shown.
                                            If m_ShowMessage And m_IsDataWritingBack = False Then
                                                OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                                            End If
                                            Exit Sub
                                        End If


                                    Case False
                                        ' Without HDB the first option is a higher ratio with
                                        ' factor 2. If it is feasible, the request path is taken
                                        ' and the run leaves whatever the answer. At or above 4 *
                                        ' m_ucrit * m_d every option is skipped.
                                        If m_VEd / m_ke > m_VRd(1) Then


                                            m_ErrorCode = 10
                                            If m_VEd / m_ke < 4 * m_ucrit * m_d Then
                                                Get_rohVRd(m_VEd / m_ke, EnumDictionary.eSIA262_Value.e_ucrit, 2)

                                                If m_erf_roh_x <= m_max_roh_x And m_erf_roh_y <= m_max_roh_y And m_erf_roh_x > 0 And m_erf_roh_y > 0 Then

                                                    VEdGreaterVRdmaxIncreaseRohRequest()
                                                    Exit Sub
                                                End If


                                                ' Next a trial with factor 3 goes into the e_tmp
                                                ' slot. If it covers m_VEd / m_ke, the user is asked
                                                ' to switch to the HDB rail and m_IsRepeated records
                                                ' the answer, or False when no question may be
                                                ' asked.
                                                Get_VRd(False, EnumDictionary.eSIA262_Value.e_tmp, 3, m_ucrit, Get_dm(edm.dm_6_VRd))


                                                If m_VEd / m_ke <= m_VRd(4) Then
                                                    If Not m_IsDataWritingBack AndAlso m_ShowMessage Then
                                                        Dim param = New ParameterRequest(Of YesNoRequest)("VEdGreaterVRdmaxUseHDBShearrail", YesNoRequest.Yes)
                                                        OnRequesting(param)
                                                        m_IsRepeated = param.Answer = YesNoRequest.Yes
                                                    Else
                                                        m_IsRepeated = False
                                                    End If
                                                    Exit Sub
                                                Else
                                                    ' If factor 3 is not enough, RissShearRailRequest
                                                    ' tries 3.5. A Yes leaves with m_IsRepeated;
                                                    ' anything else ends at the error message with code
                                                    ' 10.
                                                    If RissShearRailRequest() Then
                                                        Exit Sub
                                                    End If
                                                End If

                                            End If

                                            If m_ShowMessage And m_IsDataWritingBack = False Then
                                                OnRequesting(New OkSimpleRequest("VEdGreaterVRdmaxError"))
                                            End If
                                            Exit Sub
                                        End If


                                End Select

                                ' m_nue is 1 up to m_d 200, 1.6 from 800 and linear between: m_d
                                ' 500 gives 1 + 0.6 * 300 / 600 = 1.3.
                                If m_d <= 200 Then
                                    m_nue = 1
                                Else
                                    If m_d <= 800 Then
                                        m_nue = 1 + 0.6 * (m_d - 200) / (600)
                                    Else
                                        m_nue = 1.6
                                    End If
                                End If
                                If IsScaleFactorManually Then
                                    m_nue = ScaleFactorManually
                                End If

                                ' Without HDB the ratio requirement at n = 1 is recorded, then
                                ' Get_erflw_HDB bisects m_ls. A False result sets IsOk False after
                                ' that function has already set 1020.
                                If Not m_WithHDB Then
                                    m_nue = 1
                                    Get_rohVRd(m_VEd / m_ke, EnumDictionary.eSIA262_Value.e_ucrit, 1)
                                    If Not Get_erflw_HDB() Then
                                        IsOk = False
                                        Exit Sub
                                    End If
                                    m_OuterPerimeterType = m_TempPerimeterType
                                    m_kr(2) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(2), m_ry_y(2))), 1 / (1 + 2.2 * m_MostGrainSize_Factor * m_d / 1000))

                                    ' 600000 / 434.8 ≈ 1380. With m_nue forced to 1 and m_ke_u
                                    ' 0.8, m_AsC ≈ 1725.
                                    m_AsSIA = m_VEd / m_fyd
                                    m_AsC = m_AsSIA * m_nue / m_ke_u

                                Else
                                    If Not Get_erflw_HDB() Then
                                        IsOk = False
                                        Exit Sub
                                    End If

                                    m_kr(2) = System.Math.Max(1 / (0.45 + 0.9 * m_MostGrainSize_Factor * System.Math.Max(m_ry_x(2), m_ry_y(2))), 1 / (1 + 2.2 / 1000 * m_d * m_MostGrainSize_Factor))

                                    ' Krit divides m_VEd by m_ke and Red by m_ke_u. Above m_d =
                                    ' 400 the area is raised by 15 %.
                                    If m_u_Type = eU_TYP_SIA.Krit Then
                                        m_AsC = m_VEd / m_ke * m_nue / m_fyd
                                    Else
                                        m_AsC = (m_VEd / m_ke_u) * m_nue / m_fyd
                                    End If


                                    If m_d > 400 Then m_AsC = 1.15 * m_AsC
                                End If

                                m_max_nStud = 8
                                m_ThreeStudC_accept = False
                                ' Each count divides m_AsC by one bar's area π * ds² / 4, 113.1
                                ' for ds 12. RoundUp takes 1725 / 113.1 = 15.25 to 16.
                                m_nds10 = MathPlus.RoundUp(Of Integer)(m_AsC / (10 * 10 / 4 * Math.PI))

                                m_nds12 = MathPlus.RoundUp(Of Integer)(m_AsC / (12 * 12 / 4 * Math.PI))

                                m_nds14 = MathPlus.RoundUp(Of Integer)(m_AsC / (14 * 14 / 4 * Math.PI))

                                m_nds16 = MathPlus.RoundUp(Of Integer)(m_AsC / (16 * 16 / 4 * Math.PI))

                                m_nds18 = MathPlus.RoundUp(Of Integer)(m_AsC / (18 * 18 / 4 * Math.PI))

                                m_nds20 = MathPlus.RoundUp(Of Integer)(m_AsC / (20 * 20 / 4 * Math.PI))

                                m_nds24 = MathPlus.RoundUp(Of Integer)(m_AsC / (24 * 24 / 4 * Math.PI))
                                m_nds25 = MathPlus.RoundUp(Of Integer)(m_AsC / (25 * 25 / 4 * Math.PI))


                                ' Runs again now that the counts exist. A positive AV.ErrorNr ends
                                ' the run with code 1000.
                                Get_Stud_ha_ld()

                                If AV.ErrorNr > 0 Then
                                    m_ErrorCode = 1000
                                    Exit Sub

                                End If


                                ' HDB2er3er counts m_ls / m_ld + 0.5. The complete kinds and
                                ' LANLADEX_RISS_31 count (m_ls / m_d − 1) / 0.75 + 2, so m_ls 600
                                ' and m_d 200 give 4.67 before rounding up. The steel shear head
                                ' variant measures from the head edge with spacing 0.75 * m_dmMin
                                ' and keeps at least 3.
                                Select Case m_HDBArt
                                    Case EnumDictionary.eHDBArt.HDB2er3er
                                        m_nStud = MathPlus.RoundUp(Of Integer)(m_ls / m_ld + 0.5) 'Aufrunden, da Fehler in Excel bei m_ls / m_ld +0.5 = 5,9999999, muss aber 6 sein. Aufrunden da m_ld passend
                                    Case EnumDictionary.eHDBArt.HDBcomplete, EnumDictionary.eHDBArt.HDB_F
                                        If m_WithSteelShearHead Then
                                            m_nStud = MathPlus.RoundUp(Of Integer)(((m_ls - ((m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) + dAk) / 2) - m_dmMin) / (0.75 * m_dmMin) + 3)

                                            If m_nStud < 3 Then m_nStud = 3


                                            ' Elementteilung 2 marks the steel shear head layout
                                            ' for the m_VRd_sy factor, the small-interval recount
                                            ' and secondary elements.
                                            Elementteilung = 2

                                        Else

                                            If m_WithHDB Then

                                                m_nStud = MathPlus.RoundUp(Of Integer)(((m_ls / m_d) - 1) / 0.75 + 2)
                                            Else
                                                m_nStud = MathPlus.RoundUp(Of Integer)(((m_ls / m_d) - 1) / 0.75 + 2)

                                            End If
                                            ' A complete rail with m_WithHDB and at most 3 studs
                                            ' is later named with Get_Typ_Name, like HDB2er3er.
                                            m_HDBcompleteAs2er3er = (m_WithHDB And m_nStud <= 3)

                                        End If


                                    Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
                                        m_nStud = MathPlus.RoundUp(Of Integer)((((m_ls / m_d) - 1) / 0.75) + 2)


                                End Select
                                ' At least 2 studs. More than m_max_nStud (8), or a length beyond
                                ' Maxls_n_x_dm * m_d, ends the run with 1020 and IsOk False. Only
                                ' HDB2er3er within the length limit asks, and a Yes clears the
                                ' code and sets m_IsRepeated.
                                If m_nStud < 2 Then m_nStud = 2
                                If m_nStud > m_max_nStud Or m_ls > Maxls_n_x_dm * m_d Then
                                    m_ErrorCode = 1020
                                    If m_HDBArt = (EnumDictionary.eHDBArt.HDB2er3er) And m_ls <= Maxls_n_x_dm * m_d Then


                                        If Not m_IsDataWritingBack AndAlso m_ShowMessage Then

                                            Dim param = New ParameterRequest(Of YesNoRequest)("LengthHDB2er3erGreaterN_x_dm", YesNoRequest.Yes, {New KeyValuePair(Of String, Double)("n_x_dm", Maxls_n_x_dm)})

                                            OnRequesting(param)
                                            If param.Answer = YesNoRequest.Yes Then
                                                m_ErrorCode = 0
                                                m_IsRepeated = True

                                            End If
                                        End If
                                    End If

                                    IsOk = False
                                    Exit Sub

                                End If


                                ' HDB2er3er with 3 studs and m_ld 150 gives (0.5 + 2) * 150 = 375.
                                ' The complete kinds with m_d 200 and 4 studs give 2 * 100 + 2 *
                                ' 150 = 500.
                                Select Case m_HDBArt


                                    Case EnumDictionary.eHDBArt.HDB2er3er
                                        m_lsExisting = (0.5 + m_nStud - 1) * m_ld 'Note Fall 8 u 9  Anker kann mit ld m_lu berechnet werden
                                    Case EnumDictionary.eHDBArt.HDBcomplete, EnumDictionary.eHDBArt.HDB_F

                                        If m_WithSteelShearHead Then

                                            Dim frfh As Double = Get_dm(edm.dm_26_radial_Anchor_Distance) - m_cSSH
                                            m_lsExisting = (((m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) + dAk) / 2) + m_dmMin + (m_nStud - 3) * 0.75 * m_dmMin

                                        Else

                                            If m_WithHDB Then
                                                m_lsExisting = (2 * System.Math.Round(m_d * 0.5) + (m_nStud - 2) * System.Math.Round(0.75 * m_d))
                                            Else
                                                m_lsExisting = (2 * System.Math.Round(m_d * 0.5) + (m_nStud - 2) * System.Math.Round(0.75 * m_d))
                                            End If
                                        End If

                                    Case EnumDictionary.eHDBArt.LANLADEX_RISS_31
                                        m_lsExisting = (2 * System.Math.Round(m_d * 0.5) + (m_nStud - 2) * System.Math.Round(0.75 * m_d)) ' 'Note Fall 8  und 9 Anker kann mit ld m_lu berechnet werden

                                End Select
                                ' Two studs without a steel shear head set m_ThreeStudC_accept,
                                ' the flag also set below when no diameter is found.
                                If m_nStud = 2 And Not m_WithSteelShearHead Then m_ThreeStudC_accept = True

                                ' m_anord is saved so that each repeated Get_Typ call starts from
                                ' the same value.
                                Dim Anord As Integer = m_anord
                                ' The layout, checks, naming and cost run only when
                                ' StudrailPosition is set. Without it the run ends after the stud
                                ' count with no cost.
                                If StudrailPosition IsNot Nothing Then

                                    ' zulElemabst goes into Create, so SetDistanceLimits must come
                                    ' first. The length passed is m_lsExisting + 50.
                                    SetDistanceLimits()

                                    StudrailPosition.Create(m_Combination, m_lsExisting + 50, zulElemabst, m_SteelShearHead)


                                    If m_IsBladeColumn Then Get_u_SIA43627(0.5 * m_d)

                                    Get_Typ()

                                    ' m_dA below 1 after Get_Typ means no diameter was found. It
                                    ' is retried once with three studs accepted and m_anord
                                    ' restored; if it stays below 1 the run stops with code 40.
                                    If m_dA < 1 And Not m_WithSteelShearHead Then
                                        m_ThreeStudC_accept = True
                                        m_anord = Anord
                                        Get_Typ()
                                    End If


                                    ' Steel shear head layouts with small intervals recount with
                                    ' spacing 0.5 * m_d. m_ls 600 and m_d 200 give 4 + 3 = 7 studs
                                    ' and 70 + 130 + 400 = 600. After Get_Typ the count drops by
                                    ' 1.
                                    If m_Small_Interval And Elementteilung = 2 Then

                                        m_nStud = System.Math.Max(MathPlus.RoundUp((m_ls - m_d) / (0.5 * m_d)) + 3, 3)
                                        m_lsExisting = (System.Math.Round(0.35 * m_d)) + (2 * System.Math.Round(0.325 * m_d) + (m_nStud - 3) * System.Math.Round(0.5 * m_d))
                                        m_anord = Anord
                                        Get_Typ()
                                        m_nStud = m_nStud - 1
                                    End If

                                    ' With a steel shear head the provided length is rebuilt from:
                                    ' the overhang (A − X) / 2; a first spacing of 40 for m_dA 25,
                                    ' otherwise 1.5 * m_dA; two half spacings; and (m_nStud − 3)
                                    ' spacings of 0.75 * csh, where csh = m_d − m_cSSH.
                                    If m_WithSteelShearHead Then

                                        Dim csh As Double = Get_dm(edm.dm_26_radial_Anchor_Distance) - m_cSSH
                                        Dim temp As Double
                                        Select Case m_dA
                                            Case 25
                                                temp = 40
                                            Case Else
                                                temp = 1.5 * m_dA
                                        End Select

                                        m_lsExisting = ((m_SteelShearHead.A.Value(Linear.mm) - m_SteelShearHead.X.Value(Linear.mm)) / 2) + temp + System.Math.Round(0.5 * csh) * 2 + (m_nStud - 3) * System.Math.Round(3 / 4 * csh)

                                    End If


                                    ' m_dA 14, m_fyd 434.8, m_Elementanzahl 8, m_nue 1.3 and
                                    ' Elementteilung 1 give 2 * 153.9 * 434.8 * 8 / 1300 ≈ 824.
                                    If Elementteilung = 1 Then
                                        m_VRd_sy = 2 * Math.PI / 4 * m_dA ^ 2 * m_fyd * m_Elementanzahl / (m_nue * 1000)
                                    Else
                                        m_VRd_sy = 3 * Math.PI / 4 * m_dA ^ 2 * m_fyd * m_Elementanzahl / (m_nue * 1000)
                                    End If

                                    'Hilfsgröße erforderliche lsvorhanden
                                    m_erf_ls = m_ls


                                    If m_dA < 1 Then
                                        m_ErrorCode = 40
                                        If m_ShowMessage And m_IsDataWritingBack = False Then
                                            OnRequesting(New OkSimpleRequest("MoreCombinations"))
                                        End If
                                        Exit Sub
                                    End If

                                    ' The inner element distance of the layout may not exceed
                                    ' zulElemabst; otherwise code 50 and the run stops.
                                    If Bemess.ElemabstD > zulElemabst Then
                                        m_ErrorCode = 50
                                        If m_ShowMessage And m_IsDataWritingBack = False Then
                                            OnRequesting(New OkSimpleRequest("AnchorDistanceInnerPerimeterTooLarge"))
                                        End If
                                        Exit Sub
                                    End If

                                    ' Three outcomes. With messages and no write-back the user
                                    ' decides: Yes continues, No clears and stops with 160. With
                                    ' messages during write-back the code is cleared and the run
                                    ' continues. Without messages the result is cleared and the
                                    ' run stops with 160.
                                    If Bemess.ElemabstDaus > zulElemabst_Aussen Then


                                        m_ErrorCode = 160
                                        If Not (Not m_ShowMessage Or m_IsDataWritingBack) Then
                                            Dim param = New ParameterRequest(Of YesNoRequest)("AnchorDistanceOuterPerimeterTooLarge", YesNoRequest.Yes, {
                                                New KeyValuePair(Of String, Double)("ElemabstDaus", Bemess.ElemabstDaus),
                                                New KeyValuePair(Of String, Double)("zulElemabst_Aussen", zulElemabst_Aussen)
                                                })
                                            OnRequesting(param)
                                            If param.Answer = YesNoRequest.Yes Then
                                                m_ErrorCode = 0
                                            Else
                                                Clear()
                                                m_ErrorCode = 160
                                                Exit Sub
                                            End If

                                        ElseIf m_ShowMessage Then
                                            m_ErrorCode = 0
                                        Else
                                            Clear()
                                            m_ErrorCode = 160
                                            Exit Sub
                                        End If
                                    End If

                                    ' InitValues resets m_SK to False. It becomes True when
                                    ' AV.IsSpecialHa accepts the chosen m_dA.
                                    If AV.IsSpecialHa(m_dA) Then
                                        m_SK = True
                                    End If


                                    ' HDB2er3er, and complete rails counted as 2er/3er, use
                                    ' Get_Typ_Name. The steel shear head has its own builder, and
                                    ' the rest use the complete builder, whose override swaps in
                                    ' the dm_26 depth.
                                    Select Case m_HDBArt

                                        Case EnumDictionary.eHDBArt.HDB2er3er
                                            Get_Typ_Name()
                                        Case EnumDictionary.eHDBArt.HDB_F, EnumDictionary.eHDBArt.LANLADEX_RISS_31
                                            Get_Typ_Name_complete()
                                        Case EnumDictionary.eHDBArt.HDBcomplete
                                            If m_WithSteelShearHead Then
                                                Get_Typ_Name_complete_SteelShearHead()
                                            ElseIf m_HDBcompleteAs2er3er Then
                                                Get_Typ_Name()
                                            Else
                                                Get_Typ_Name_complete()
                                            End If
                                    End Select


                                    GetAsEmergency()
                                    ' Secondary elements exist only in the steel shear head layout
                                    ' with more than 3 studs and m_Accept_Secoundary. For m_Fall
                                    ' 1–4, 8 and 9 the count is half the elements per
                                    ' m_nSecCorner, so 8 and 2 give 2. Cases 5, 6, 7, 10 and 11
                                    ' get 1, and any other m_Fall keeps 0.
                                    If m_Accept_Secoundary And Elementteilung = 2 And m_nStud > 3 Then

                                        Select Case m_Fall

                                            Case 1, 2, 3, 4, 8, 9
                                                m_nSecoundary = MathPlus.RoundUp(Of Integer)(0.5 * m_Elementanzahl / (m_nSecCorner))
                                            Case 5
                                                m_nSecoundary = 1
                                            Case 6, 7, 10, 11
                                                m_nSecoundary = 1
                                            Case Else

                                        End Select
                                    Else
                                        m_nSecoundary = 0
                                    End If

                                    ' Get_vorhua evaluates the provided length first.
                                    ' CheckOpenings can still set 1300 before the cost is
                                    ' computed.
                                    Get_vorhua()

                                    CheckOpenings()

                                    Get_Cost()
                                    OutText_dm()
                                    Exit Sub

                                End If
                            Else
                                ' With no reinforcement needed, m_Is_As_necessary False makes
                                ' Get_Cost charge only the steel shear head price.
                                m_Is_As_necessary = False
                                CheckOpenings()
                                Get_Cost()

                            End If ' (m_VEd / m_ke > m_VRd(0))

                        End If 'HeightOfCompressionArea
                    End If 'OK MaximumAllowableLocalConcretePressure
                End If 'RohGreaterMaxRoh
            End If ' RohGreaterEqualMinRoh
        End Sub
#End Region


#Region "Special Get u and ua"

        ''' <summary>
        ''' Full-perimeter family: per m_Fall it evaluates one or more shapes at offset ls and keeps
        ''' the shortest minus m_dui. m_TempPerimeterType names the winner. Every Get_du_holes call
        ''' overwrites m_dui, so the saved _dui1 puts the winner's deduction back. The shared leg
        ''' and angle fields are also written here and read by Get_Acrit and Get_ua_SIA43627.
        ''' </summary>
        Protected Overrides Function Get_u(ByVal ls As Double) As Double
            ' Re-running IsBladeColumn recomputes m_a1 and m_b1 from m_A and m_B, undoing
            ' enlargements Get_u_SIA43627 writes into them.
            If m_IsBladeColumn Then IsBladeColumn()
            m_aA0 = m_A + m_c
            m_bA0 = m_B + m_E

            Dim _u1 As Double
            Dim _u2 As Double
            Dim _dui1 As Double
            Select Case m_Fall
                Case 1
                    m_aA0 = m_a1
                    m_bA0 = m_b1
                    Get_du_holes(ls, False)
                    ' m_a1 = m_b1 = 400 and ls = 100 give 1600 + 628.3 = 2228.3 before the
                    ' deduction.
                    _u1 = 2 * (m_a1 + m_b1) + 2 * (ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                Case 2
                    Get_du_holes(ls, False)
                    _u1 = 2 * (m_a1 + m_b1) + 2 * (ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    _dui1 = m_dui
                    m_b0 = m_b1 + m_E '????? warum B, es bleibt m_A/2 bis B/2 offen  + m_E ????
                    m_bLu = m_b0
                    m_bA0 = m_b0
                    Get_du_holes(ls, True)


                    ' The alternative is m_a1 plus two legs m_b0 plus a half circle. It wins only
                    ' if shorter; otherwise m_dui returns to the closed shape's deduction.
                    _u2 = m_a1 + 2 * m_b0 + (ls) * Math.PI - m_dui
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                    Else
                        m_dui = _dui1
                    End If
                Case 3
                    Get_du_holes(ls, False)
                    _u1 = 2 * (m_a1 + m_b1) + 2 * (ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    _dui1 = m_dui
                    m_a0 = m_a1 + m_c '???? warum b ,es bleibt m_b - m_b1/2 offen???
                    m_aLu = m_a0
                    m_aA0 = m_a0
                    Get_du_holes(ls, True)

                    _u2 = m_b1 + 2 * m_a0 + (ls) * Math.PI - m_dui
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                    Else
                        m_dui = _dui1
                    End If

                Case 4
                    Get_du_holes(ls, False)
                    _u1 = 2 * (m_a1 + m_b1) + 2 * (ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    _dui1 = m_dui
                    m_a0 = m_a1 + m_c
                    m_aLu = m_a0
                    m_aA0 = m_a0
                    m_b0 = m_b1 + m_E '???? warum A es bleibt m_a-m_a1 offen???
                    m_bLu = m_b0
                    m_bA0 = m_b0
                    Get_du_holes(ls, True)
                    _u2 = m_a0 + m_b0 + (ls) * Math.PI / 2 - m_dui
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_3
                        _dui1 = m_dui
                    Else
                        m_dui = _dui1
                    End If
                    ' The two three-sided alternatives take their deductions between
                    ' InRS.Save_Fall and InRS.Restore_Fall under the case names "fall2" and
                    ' "fall3".
                    InRS.Save_Fall("fall2")
                    Get_du_holes(ls, True)
                    _u2 = m_A + 2 * (m_B + m_E) + (ls) * Math.PI - m_dui
                    InRS.Restore_Fall()
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                        _dui1 = m_dui
                    Else
                        m_dui = _dui1
                    End If
                    InRS.Save_Fall("fall3")
                    Get_du_holes(ls, True)
                    _u2 = m_B + 2 * (m_A + m_c) + (ls) * Math.PI - m_dui
                    InRS.Restore_Fall()
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                    Else
                        m_dui = _dui1
                    End If
                Case 5
                    Get_du_holes(ls, False)
                    _u1 = (m_A + 2 * ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    ' m_A 300, ls 100 and m_d 200 give 1570.8 for the circle against a cap of
                    ' 4000, so the circle stays.
                    _u2 = 12 * m_d * (m_A + 2 * (ls)) / m_A
                    If _u2 < _u1 Then _u1 = _u2
                Case 6
                    Get_du_holes(ls, False)
                    _u1 = (m_A + 2 * ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    _dui1 = m_dui
                    m_b0 = m_A / 2 + m_E
                    m_delta = 180
                    m_deltaA = 180
                    m_bA0 = m_b0
                    Get_du_holes(ls, True)
                    _u2 = (m_A + 2 * (ls)) * Math.PI / 2 + 2 * m_b0 - m_dui
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                    Else
                        m_dui = _dui1
                    End If
                    _u2 = 12 * m_d * (m_A + 2 * (ls)) / m_A
                    If _u2 < _u1 Then _u1 = _u2
                Case 7
                    Get_du_holes(ls, False)
                    _u1 = (m_A + 2 * ls) * Math.PI - m_dui
                    m_TempPerimeterType = PerimeterType.Type_0
                    _dui1 = m_dui
                    m_a0 = m_A / 2 + m_c
                    m_b0 = m_A / 2 + m_E
                    m_delta = 90
                    m_deltaA = 90
                    m_aA0 = m_a0
                    m_bA0 = m_b0
                    Get_du_holes(ls, True)
                    _u2 = (m_A + 2 * (ls)) * Math.PI / 4 + m_a0 + m_b0 - m_dui
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_3
                        _dui1 = m_dui
                    Else
                        m_dui = _dui1
                    End If
                    InRS.Save_Fall("fall6")
                    Get_du_holes(ls, True)
                    _u2 = (m_A + 2 * (ls)) * Math.PI / 2 + m_A + 2 * m_c - m_dui
                    InRS.Restore_Fall()
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                        _dui1 = m_dui
                    Else
                        m_dui = _dui1
                    End If
                    InRS.Save_Fall("fall6")
                    Get_du_holes(ls, True)
                    _u2 = (m_A + 2 * (ls)) * Math.PI / 2 + m_A + 2 * m_E - m_dui
                    InRS.Restore_Fall()
                    If _u2 < _u1 Then
                        _u1 = _u2
                        m_TempPerimeterType = PerimeterType.Type_1
                    Else
                        m_dui = _dui1
                    End If
                    ' Case 7 caps with 10 * m_d * (m_A + 2 * ls) / m_A instead of 12.
                    _u2 = (10 * m_d * (m_A + 2 * (ls)) / m_A)
                    If _u2 < _u1 Then
                        _u1 = _u2
                    End If

                Case 8
                    ' m_a0 = min(m_a1, 2 * m_b1, 1.5 * m_d) serves as both legs, plus a quarter
                    ' circle.
                    m_a0 = System.Math.Min(m_a1, 2 * m_b1)    '??? Grundrissmäasige Maße sind doch A und B???
                    m_a0 = System.Math.Min(m_a0, 1.5 * m_d)
                    m_aLu = m_a0
                    m_b0 = m_a0
                    m_bLu = m_b0
                    m_aA0 = m_a0
                    Get_du_holes(ls, True)
                    _u1 = (2 * m_a0) + ((ls) * Math.PI / 2) - m_dui
                    m_TempPerimeterType = PerimeterType.Type_4
                Case 9
                    ' m_Fall9Twisted picks which leg pair is open.
                    If Not m_Fall9Twisted Then
                        m_b0 = m_b1
                        m_bLu = m_b0
                        m_bA0 = m_b0
                        Get_du_holes(ls, True)
                        _u1 = m_a1 + 2 * m_b0 + (ls) * Math.PI - m_dui
                    Else
                        m_a0 = m_a1
                        m_aLu = m_a0
                        m_aA0 = m_a0
                        Get_du_holes(ls, True)
                        _u1 = (2 * m_a0) + (m_b1 + (ls) * Math.PI) - m_dui
                    End If
                    m_TempPerimeterType = PerimeterType.Type_5
                Case 10
                    m_delta = 180
                    m_deltaA = 180
                    ' The smaller of m_A and m_B gives the end arcs, and the straight parts are
                    ' twice the difference.
                    If m_A >= m_B Then
                        m_a0 = (m_A - m_b1) / 2
                        m_aA0 = m_a0
                        Get_du_holes(ls, True)
                        _u1 = (m_b1 + 2 * ls) * Math.PI + 2 * (m_a1 - m_b1) - m_dui
                    Else
                        m_b0 = (m_B - m_a1) / 2
                        m_bA0 = m_b0
                        Get_du_holes(ls, True)
                        _u1 = (m_a1 + 2 * ls) * Math.PI + 2 * (m_b1 - m_a1) - m_dui
                    End If
                    m_TempPerimeterType = PerimeterType.Type_0


            End Select

            Return _u1
        End Function

        Private Function GetU() As Double
            ' A blade column uses the reduced family whatever m_u_Type says.
            If Not m_IsBladeColumn Then
                Select Case m_u_Type
                    Case eU_TYP_SIA.Red
                        GetU = Get_u_SIA43627(Get_dm(edm.dm_5_ucrit) * 0.5)
                    Case eU_TYP_SIA.Krit
                        GetU = Get_u(Get_dm(edm.dm_5_ucrit) * 0.5)
                End Select
            Else

                GetU = Get_u_SIA43627(Get_dm(edm.dm_5_ucrit) * 0.5)
            End If

            ' When m_u_Type is neither Red nor Krit the function returns 0. This is the only place
            ' GetU sets m_InnerPerimeterType.
            m_InnerPerimeterType = m_TempPerimeterType
        End Function

        ''' <summary>
        ''' Reduced-perimeter family. m_Anom = m_VEd / m_fcd, capped at ST.a * 100, is turned per
        ''' case into legs m_a0 and m_b0, each extended by m_d and capped (usually at 2.5 or 3 *
        ''' m_d). Blade cases halve or quarter m_Anom and write enlarged sizes into m_a1, m_b1 and
        ''' ST.a1, ST.b1 in tenths. These persist until IsBladeColumn runs again.
        ''' </summary>
        Public Function Get_u_SIA43627(ByVal ls As Double) As Double
            Dim _u1 As Double
            On Error Resume Next


            If m_IsBladeColumn Then IsBladeColumn()
            ' Legs start from the current m_a1 and m_b1 and are replaced per case below.
            m_a0 = m_a1
            m_b0 = m_b1

            m_Anom = m_VEd / m_fcd
            If m_Anom > ST.a * 100 Then
                m_Anom = ST.a * 100
            End If
            Select Case m_Fall

                Case 1
                    m_TempPerimeterType = PerimeterType.Type_0
                    If m_IsBladeColumn Then
                        If m_aIsBladeColumn And Not m_bIsBladeColumn Then
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                            ' m_Anom 40000, m_b1 400 and m_d 200 give 2 * (100 + 200) = 600, then
                            ' the cap at 3 * m_d.
                            m_a0 = 2 * (m_Anom / m_b1 + m_d)
                            If m_a0 > 3 * m_d Then m_a0 = 3 * m_d
                            m_a1 = m_a0
                        ElseIf Not m_aIsBladeColumn And m_bIsBladeColumn Then
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                            m_b0 = 2 * (m_Anom / m_a1 + m_d)
                            If m_b0 > 3 * m_d Then m_b0 = 3 * m_d
                            m_b1 = m_b0
                        Else

                            m_Anom = (m_VEd / 4) / m_fcd

                            If m_Anom > (m_a1 * m_b1) / 4 Then
                                m_Anom = (m_a1 * m_b1) / 4
                            End If
                            ' A quarter of m_VEd / m_fcd forms a right triangle of that area with
                            ' leg ratio tan(m_Alpha_Rotaxis), taken in radians by Math.Tan. When
                            ' it would exceed b1² / (2 tan α), a trapezoid over m_b1 is used
                            ' instead.
                            If m_Anom > m_b1 ^ 2 / (2 * Math.Tan(m_Alpha_Rotaxis)) Then
                                m_a0 = (m_Anom / m_b1) + m_b1 / (2 * Math.Tan(m_Alpha_Rotaxis))
                                If m_a0 > m_a1 Then m_a0 = m_a1
                                m_a0 = 2 * (m_a0 + m_d)
                                m_b0 = 2 * (m_b1 + m_d)
                            Else
                                m_b0 = Math.Sqrt(2 * m_Anom * Math.Tan(m_Alpha_Rotaxis))
                                m_a0 = m_b0 / Math.Tan(m_Alpha_Rotaxis)
                                If m_a0 > m_a1 Then m_a0 = m_a1
                                m_a0 = 2 * (m_a0 + m_d)
                                m_b0 = 2 * (m_b0 + m_d)
                            End If


                            If m_a0 > 3 * m_d Then m_a0 = 3 * m_d
                            If m_b0 > 3 * m_d Then m_b0 = 3 * m_d
                            m_a1 = m_a0
                            m_b1 = m_b0
                        End If

                        ST.a1 = m_a1 / 10
                        ST.b1 = m_b1 / 10
                    End If

                    Get_du_holes(ls, True)
                    _u1 = 2 * (m_a1 + m_b1) + 2 * (ls) * Math.PI - m_dui
                Case 2
                    m_TempPerimeterType = PerimeterType.Type_1
                    If m_aIsBladeColumn Then
                        m_Anom = (m_VEd / 2) / m_fcd
                        If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                        m_a0 = 3 * m_d
                        m_a1 = m_a0
                        m_b0 = m_Anom / (1.5 * m_d) + m_d
                        ST.a1 = m_a1 / 10
                        ST.b1 = m_b1 / 10
                    Else
                        ' 60000 / 400 + 200 = 350, then capped at m_B + m_E and 2.5 * m_d.
                        m_b0 = m_Anom / m_a1 + m_d
                    End If

                    If m_b0 > m_B + m_E Then m_b0 = m_B + m_E               ' b1 und A1 (z.B. 500 / 800 --> 500 / 800)
                    If m_b0 > 2.5 * m_d Then m_b0 = 2.5 * m_d
                    m_bLu = m_b0

                    Get_du_holes(ls, True)
                    _u1 = m_a1 + 2 * m_b0 + (ls) * Math.PI - m_dui
                Case 3
                    m_TempPerimeterType = PerimeterType.Type_1
                    If m_bIsBladeColumn Then
                        m_Anom = (m_VEd / 2) / m_fcd
                        If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                        m_b0 = 3 * m_d
                        m_b1 = m_b0
                        m_a0 = m_Anom / (1.5 * m_d) + m_d
                        ST.a1 = m_a1 / 10
                        ST.b1 = m_b1 / 10
                    Else
                        m_a0 = m_Anom / m_b1 + m_d
                    End If

                    If m_a0 > m_A + m_c Then m_a0 = m_A + m_c 'warum c???
                    If m_a0 > 2.5 * m_d Then m_a0 = 2.5 * m_d
                    m_aLu = m_a0
                    Get_du_holes(ls, True)
                    _u1 = m_b1 + 2 * m_a0 + (ls) * Math.PI - m_dui

                Case 4
                    m_TempPerimeterType = PerimeterType.Type_3
                    ' The legs grow with the square root of 2 * m_Anom scaled by m_B / m_A. Each
                    ' is limited by m_A or m_B, extended by m_d, then capped at m_A + m_c or m_B +
                    ' m_E and at 2.5 * m_d.
                    m_a0 = m_B / m_A * Math.Sqrt(2 * m_Anom)
                    m_b0 = (m_A ^ 2 / m_B ^ 2) * m_a0       ' ???? wird doch nie verwendet???
                    m_a0 = System.Math.Min(m_A, m_a0)
                    m_b0 = System.Math.Min(m_B, m_b0)
                    m_a0 = m_a0 + m_d                                  '??? A und B verwenden ????
                    m_b0 = m_b0 + m_d
                    If m_a0 > m_A + m_c Then m_a0 = m_A + m_c
                    If m_a0 > 2.5 * m_d Then m_a0 = 2.5 * m_d

                    If m_b0 > m_B + m_E Then m_b0 = m_B + m_E  ' Hier ein anderer Destanz eingetragen E statt c??
                    If m_b0 > 2.5 * m_d Then m_b0 = 2.5 * m_d

                    m_aLu = m_a0
                    m_bLu = m_b0
                    Get_du_holes(ls, True)
                    _u1 = m_a0 + m_b0 + (ls) * Math.PI / 2 - m_dui
                Case 5
                    m_TempPerimeterType = PerimeterType.Type_0
                    Get_du_holes(ls, True)
                    _u1 = (m_A + 2 * (ls)) * Math.PI - m_dui
                    Dim u2 As Double = 12 * m_d * (m_A + 2 * (ls)) / m_A
                    If u2 < _u1 Then _u1 = u2
                Case 6
                    Dim _A As Double = 0
                    Dim _B As Double = 360
                    Dim Anom1 As Double
                    m_TempPerimeterType = PerimeterType.Type_1
                    m_delta = (_B - _A) / 2 + _A
                    ' Bisection on the angle δ in degrees. A²/4 * (πδ/360 − sin(δ/2)cos(δ/2)) is
                    ' the circular-segment area of a circle of diameter m_A at central angle δ.
                    ' The loop narrows [0, 360] to 0.01° so the segment equals m_Anom; for m_Anom
                    ' = π * m_A² / 8, half the disc, δ converges to 180.
                    While (Math.Abs(_B - (_A)) > 0.01)
                        Anom1 = ((m_A ^ 2) / 4 * ((Math.PI * m_delta / 360) - (SinGrad(m_delta / 2) * CosGrad(m_delta / 2))))
                        If m_Anom < Anom1 Then
                            _B = m_delta
                            m_delta = m_delta - (m_delta - _A) / 2
                        Else
                            _A = m_delta
                            m_delta = (_B - m_delta) / 2 + m_delta
                        End If
                    End While
                    ' Up to 180° the perimeter is the arc on diameter m_A + m_d plus 2 * m_d, and
                    ' δ is recomputed from that length. Beyond 180° straight legs are derived
                    ' below.
                    If m_delta <= 180 Then
                        _u1 = ((m_A + m_d) * (Math.PI) * m_delta / 360) + 2 * m_d
                        m_delta = 360 * _u1 / ((m_A + m_d) * (Math.PI))
                    Else
                        _u1 = ((m_A + m_d) * (Math.PI) / 2) + m_A * SinGrad((m_delta - 180) / 2) + 2 * m_d
                    End If


                    If _u1 > ((m_A + m_d) * (Math.PI) / 2) + m_A + 2 * m_E Then _u1 = ((m_A + m_d) * (Math.PI) / 2) + m_A + 2 * m_E   '??? warum 6* m_d'

                    ' Under the cap 6 * m_d * (m_A + m_d) / m_A + 2 * m_d, m_b0 keeps what is left
                    ' for the legs after the half circle.
                    Dim u2 As Double = 6 * m_d * (m_A + m_d) / m_A + (2 * m_d)

                    If _u1 > u2 Then

                        m_b0 = (_u1 - ((Math.PI) * (m_A + m_d) / 2) - (_u1 - u2)) / 2

                        _u1 = u2

                    Else
                        If m_delta > 180 Then
                            m_b0 = (_u1 - ((Math.PI) * (m_A + m_d) / 2)) / 2
                        Else
                            m_b0 = 0
                        End If

                    End If
                    Get_du_holes(ls, True)
                    _u1 = _u1 - m_dui

                Case 7
                    Dim _A As Double = 0
                    Dim _B As Double = 360
                    Dim Anom1 As Double
                    Dim u As Double
                    m_TempPerimeterType = PerimeterType.Type_0
                    m_delta = (_B - _A) / 2 + _A
                    While (Math.Abs(_B - (_A)) > 0.01)
                        Anom1 = ((m_A ^ 2) / 4 * ((Math.PI * m_delta / 360) - (SinGrad(m_delta / 2) * CosGrad(m_delta / 2))))
                        If m_Anom < Anom1 Then
                            _B = m_delta
                            m_delta = m_delta - (m_delta - _A) / 2
                        Else
                            _A = m_delta
                            m_delta = (_B - m_delta) / 2 + m_delta
                        End If
                    End While

                    If m_delta <= 90 Then
                        _u1 = ((m_A + m_d) * (Math.PI) * m_delta / 360) + 2 * m_d
                        m_delta = 360 * _u1 / ((m_A + m_d) * (Math.PI))
                    ElseIf m_delta <= 270 Then
                        _u1 = ((m_A + m_d) * (Math.PI) / 4) + m_A * SinGrad((m_delta - 90) / 2) + 2 * m_d
                    Else
                        _u1 = ((m_A + m_d) * (Math.PI) / 4) + m_A + 2 * m_d
                    End If
                    ' The perimeter is split into two halves, capped using m_c and m_E
                    ' respectively. The legs are the parts beyond an eighth of the circle. Above
                    ' the cap the excess is removed from both legs in proportion to their lengths.
                    Dim _manu As Double = _u1 / 2
                    Dim _Ende As Double = _manu
                    If _manu > ((m_A + m_d) * (Math.PI) / 8) + m_A / 2 + m_c Then _manu = ((m_A + m_d) * (Math.PI) / 8) + m_A / 2 + m_c
                    If _Ende > ((m_A + m_d) * (Math.PI) / 8) + m_A / 2 + m_E Then _Ende = ((m_A + m_d) * (Math.PI) / 8) + m_A / 2 + m_E
                    _u1 = _manu + _Ende
                    m_a0 = _manu - (Math.PI * (m_A + m_d) / 8)
                    m_b0 = _Ende - (Math.PI * (m_A + m_d) / 8)
                    Dim u2 As Double = 3 * m_d * (m_A + m_d) / m_A + (2 * m_d)
                    If _u1 > u2 Then
                        Dim u3 As Double = _u1 - u2
                        u = m_a0 + m_b0

                        m_a0 = m_a0 - u3 * m_a0 / u
                        m_b0 = m_b0 - u3 * m_b0 / u
                        _u1 = u2

                    ElseIf m_delta <= 90 Then
                        m_a0 = 0
                        m_b0 = 0
                    End If

                    Get_du_holes(ls, True)
                    _u1 = _u1 - m_dui

                Case 8
                    m_TempPerimeterType = PerimeterType.Type_4
                    ' The leg follows the triangle area: m_Anom 20000 and m_d 200 give √40000 +
                    ' 200 = 400, which 2.5 * m_d = 500 does not cap. It is then limited by 2 *
                    ' m_b1 and m_a1 and used for both legs.
                    If m_A <= 2 * m_B Then

                        If m_Anom >= m_A ^ 2 / 2 Then
                            m_a0 = m_A + m_d
                        Else
                            m_a0 = Math.Sqrt(2 * m_Anom) + m_d
                        End If
                    Else
                        If m_Anom >= 2 * (m_A * m_B - m_B ^ 2) Then

                            m_a0 = m_A + m_d

                        ElseIf m_Anom <= 2 * m_B ^ 2 Then
                            m_a0 = Math.Sqrt(2 * m_Anom) + m_d

                        Else
                            m_a0 = (m_Anom / 2 + m_B ^ 2) / m_B + m_d 'neu 20071122
                        End If
                    End If
                    If m_a0 > 2 * m_b1 Then
                        m_a0 = 2 * m_b1
                    End If

                    If m_a0 > 2.5 * m_d Then m_a0 = 2.5 * m_d
                    If m_a0 > m_a1 Then m_a0 = m_a1
                    m_b0 = m_a0
                    m_aLu = m_a0
                    m_bLu = m_b0

                    Get_du_holes(ls, True)
                    _u1 = (2 * m_a0) + ((ls) * Math.PI / 2) - m_dui
                Case 9
                    m_TempPerimeterType = PerimeterType.Type_5
                    ' Mirrors case 2 or 3 depending on m_Fall9Twisted. The twisted blade branch
                    ' also turns ST.Alfa by 90.
                    If Not m_Fall9Twisted Then
                        If m_aIsBladeColumn Then
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                            m_a0 = 3 * m_d
                            m_a1 = m_a0
                            m_b0 = m_Anom / (1.5 * m_d) + m_d
                            ST.a1 = m_a1 / 10
                            ST.b1 = m_b1 / 10
                        Else
                            m_a0 = m_a1
                            If m_a0 > 3 * m_d Then m_a0 = 3 * m_d
                            m_b0 = m_Anom / m_a1 + m_d
                        End If


                        If m_b0 > m_b1 Then m_b0 = m_b1
                        If m_b0 > 2.5 * m_d Then m_b0 = 2.5 * m_d
                        If m_b0 > 2 * m_a1 Then m_b0 = 2 * m_a1

                        m_bLu = m_b0

                        Get_du_holes(ls, True)
                        _u1 = m_a0 + (2 * m_b0) + (ls) * Math.PI - m_dui
                    Else
                        If m_bIsBladeColumn Then
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_a1 * m_b1) / 2 Then m_Anom = (m_a1 * m_b1) / 2
                            m_b0 = 3 * m_d
                            m_b1 = m_b0
                            m_a0 = m_Anom / (1.5 * m_d) + m_d
                            ST.a1 = m_a1 / 10
                            ST.b1 = m_b1 / 10
                            ST.Alfa = ST.Alfa + 90
                        Else
                            m_a0 = m_Anom / m_b1 + m_d
                            m_b0 = m_b1
                            If m_b0 > 3 * m_d Then m_b0 = 3 * m_d
                        End If

                        If m_a0 > m_a1 Then m_a0 = m_a1
                        If m_a0 > 2.5 * m_d Then m_a0 = 2.5 * m_d
                        If m_a0 > 2 * m_b1 Then m_a0 = 2 * m_b1
                        m_aLu = m_a0

                        Get_du_holes(ls, True)
                        _u1 = (2 * m_a0) + m_b0 + (ls) * Math.PI - m_dui

                    End If

                Case 10
                    m_TempPerimeterType = PerimeterType.Type_0
                    Dim Anom1 As Double
                    Dim u As Double
                    ' Half of m_VEd / m_fcd spreads first as a circular segment on the smaller
                    ' dimension, using the same bisection, then as legs of at most 1.5 * m_d. The
                    ' end value is doubled.
                    If m_IsBladeColumn Then
                        Dim _A As Double
                        Dim _B As Double
                        If m_aIsBladeColumn Then
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_Alpha_Rotaxis * m_b1 ^ 2 + m_b1 * (m_a1 - m_b1)) Then m_Anom = (m_Alpha_Rotaxis * m_b1 ^ 2 + m_b1 * (m_a1 - m_b1))
                            If m_Anom <= m_b1 ^ 2 * Math.PI / 8 Then
                                _A = 0 : _B = 360
                                m_delta = (_B - _A) / 2 + _A
                                While (Math.Abs(_B - (_A)) > 0.01)
                                    Anom1 = ((m_b1 ^ 2) / 4 * ((Math.PI * m_delta / 360) - (SinGrad(m_delta / 2) * CosGrad(m_delta / 2))))
                                    If m_Anom < Anom1 Then
                                        _B = m_delta
                                        m_delta = m_delta - (m_delta - _A) / 2
                                    Else
                                        _A = m_delta
                                        m_delta = (_B - m_delta) / 2 + m_delta
                                    End If
                                End While
                                u = ((m_b1 + m_d) * (Math.PI) * m_delta / 360) + 2 * m_d
                                If u > (m_b1 + m_d) * (Math.PI) / 2 Then
                                    m_a0 = (u - (m_b1 + m_d) * (Math.PI) / 2) / 2
                                    If m_a0 > m_a1 / 2 - m_b1 / 2 Then m_a0 = m_a1 / 2 - m_b1 / 2
                                    If m_a0 > 1.5 * m_d Then m_a0 = 1.5 * m_d
                                    u = (m_b1 + m_d) * (Math.PI) / 2 + 2 * m_a0
                                Else
                                    m_a0 = 0
                                End If
                                m_delta = 360 * u / ((m_B + m_d) * (Math.PI))
                            Else
                                m_delta = 180
                                m_a0 = (m_Anom - (Math.PI * m_B ^ 2 / 8)) / m_B + m_d
                                If m_a0 > m_a1 / 2 - m_b1 / 2 Then m_a0 = m_a1 / 2 - m_b1 / 2
                                If m_a0 > 1.5 * m_d Then m_a0 = 1.5 * m_d
                                u = (m_B + m_d) * (Math.PI) / 2 + 2 * m_a0
                            End If
                            u = 2 * u

                            If m_a0 > 0 Then ST.a1 = (2 * m_a0 / 10 + m_B / 10)

                            Get_du_holes(ls, True)
                            _u1 = u - m_dui
                        Else
                            m_Anom = (m_VEd / 2) / m_fcd
                            If m_Anom > (m_Alpha_Rotaxis * m_a1 ^ 2 + m_a1 * (m_b1 - m_a1)) Then m_Anom = (m_Alpha_Rotaxis * m_a1 ^ 2 + m_a1 * (m_b1 - m_a1))
                            If m_Anom <= m_a1 ^ 2 * Math.PI / 8 Then
                                _A = 0 : _B = 360
                                m_delta = (_B - _A) / 2 + _A
                                While (Math.Abs(_B - (_A)) > 0.01)
                                    Anom1 = ((m_a1 ^ 2) / 4 * ((Math.PI * m_delta / 360) - (SinGrad(m_delta / 2) * CosGrad(m_delta / 2))))
                                    If m_Anom < Anom1 Then
                                        _B = m_delta
                                        m_delta = m_delta - (m_delta - _A) / 2
                                    Else
                                        _A = m_delta
                                        m_delta = (_B - m_delta) / 2 + m_delta
                                    End If
                                End While
                                u = ((m_a1 + m_d) * (Math.PI) * m_delta / 360) + 2 * m_d
                                If u > (m_a1 + m_d) * (Math.PI) / 2 Then
                                    m_b0 = (u - (m_a1 + m_d) * (Math.PI) / 2) / 2
                                    If m_b0 > m_b1 / 2 - m_a1 / 2 Then m_b0 = m_b1 / 2 - m_a1 / 2
                                    If m_b0 > 1.5 * m_d Then m_b0 = 1.5 * m_d
                                    u = (m_a1 + m_d) * (Math.PI) / 2 + 2 * m_b0
                                Else
                                    m_b0 = 0
                                End If
                                m_delta = 360 * u / ((m_A + m_d) * (Math.PI))
                            Else
                                m_delta = 180
                                m_b0 = (m_Anom - (Math.PI * m_A ^ 2 / 8)) / m_A + m_d
                                If m_b0 > m_b1 / 2 - m_a1 / 2 Then m_b0 = m_b1 / 2 - m_a1 / 2
                                If m_b0 > 1.5 * m_d Then m_b0 = 1.5 * m_d
                                u = (m_A + m_d) * (Math.PI) / 2 + 2 * m_b0
                            End If
                            u = 2 * u
                            If m_b0 > 0 Then ST.b1 = (2 * m_b0 / 10 + m_A / 10)
                            Get_du_holes(ls, True)
                            _u1 = u - m_dui
                        End If
                    Else
                        ' Without a blade, the legs come from the dimension difference and the
                        ' straight parts are twice it.
                        m_delta = 180
                        If m_A >= m_B Then
                            m_a0 = (m_A - m_b1) / 2
                            Get_du_holes(ls, True)
                            _u1 = (m_B + 2 * ls) * Math.PI + 2 * (m_a1 - m_B) - m_dui
                        Else
                            m_b0 = (m_B - m_a1) / 2
                            Get_du_holes(ls, True)
                            _u1 = (m_A + 2 * ls) * Math.PI + 2 * (m_b1 - m_A) - m_dui
                        End If
                    End If
                Case 11
                    m_TempPerimeterType = PerimeterType.Type_1
                    Dim _A As Double = 0
                    Dim _B As Double = 360
                    Dim Anom1 As Double
                    ' Like the blade branch of case 10 on m_B with one end. The leg is limited by
                    ' m_A + m_c − m_B / 2, m_A + m_d − m_B / 2 and 1.5 * m_d.
                    If m_Anom <= m_B ^ 2 * Math.PI / 8 Then

                        m_delta = (_B - _A) / 2 + _A
                        While (Math.Abs(_B - (_A)) > 0.01)
                            Anom1 = ((m_B ^ 2) / 4 * ((Math.PI * m_delta / 360) - (SinGrad(m_delta / 2) * CosGrad(m_delta / 2))))
                            If m_Anom < Anom1 Then
                                _B = m_delta
                                m_delta = m_delta - (m_delta - _A) / 2
                            Else
                                _A = m_delta
                                m_delta = (_B - m_delta) / 2 + m_delta
                            End If
                        End While
                        _u1 = ((m_B + m_d) * (Math.PI) * m_delta / 360) + 2 * m_d
                        If _u1 > (m_B + m_d) * (Math.PI) / 2 Then
                            m_a0 = (_u1 - (m_B + m_d) * (Math.PI) / 2) / 2
                            If m_a0 > m_A + m_c - m_B / 2 Then m_a0 = m_A + m_c - m_B / 2
                            If m_a0 > m_A + m_d - m_B / 2 Then m_a0 = m_A + m_d - m_B / 2
                            If m_a0 > 1.5 * m_d Then m_a0 = 1.5 * m_d
                            _u1 = (m_B + m_d) * (Math.PI) / 2 + 2 * m_a0
                        Else
                            m_a0 = 0
                        End If
                        m_delta = 360 * (_u1) / ((m_B + m_d) * (Math.PI))
                    Else
                        m_delta = 180
                        m_a0 = (m_Anom - (Math.PI * (m_B) ^ 2 / 8)) / m_B + m_d
                        If m_a0 > m_A + m_c - m_B / 2 Then m_a0 = m_A + m_c - m_B / 2
                        If m_a0 > m_A + m_d - m_B / 2 Then m_a0 = m_A + m_d - m_B / 2
                        If m_a0 > 1.5 * m_d Then m_a0 = 1.5 * m_d
                        _u1 = (m_B + m_d) * (Math.PI) / 2 + 2 * m_a0

                    End If
                    Get_du_holes(ls, True)
                    _u1 = _u1 - m_dui
            End Select

            Get_u_SIA43627 = _u1

        End Function

        ''' <summary>
        ''' Offset is m_ls + 0.5 * m_dm_red with a steel shear head, otherwise m_ls + 0.5 *
        ''' (m_dm_red + m_hA_PenetrationDepth): 400, 160 and 20 give 490. The Krit path moves
        ''' Get_u's deduction into m_dua and restores m_dui. The Red path extends the legs of the
        ''' last Get_u_SIA43627 call.
        ''' </summary>
        Protected Overrides Sub Get_ua()
            If m_u_Type = eU_TYP_SIA.Krit Then
                Dim dui1 As Double = m_dui

                If WithSteelShearHead Then
                    m_ua = Get_u(m_ls + 0.5 * m_dm_red)
                Else
                    m_ua = Get_u(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
                End If

                m_dua = m_dui
                m_dui = dui1
            Else
                If WithSteelShearHead Then
                    m_ua = Get_ua_SIA43627(m_ls + 0.5 * m_dm_red)
                Else
                    m_ua = Get_ua_SIA43627(m_ls + 0.5 * (m_dm_red + m_hA_PenetrationDepth))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Each leg from Get_u_SIA43627 grows by (ls − 0.5 * m_d) / √3, or tan(m_Alfa_F9) in case
        ''' 9, and is capped by the geometry. The result is the perimeter at offset ls minus m_dua.
        ''' m_b0 300, ls 500 and m_d 200 give 300 + 400 / 1.732 ≈ 531. It needs m_a0, m_b0 and
        ''' m_delta from a preceding reduced-perimeter call.
        ''' </summary>
        Private Function Get_ua_SIA43627(ByVal ls As Double) As Double
            Dim _u1 As Double
            Dim _A As Double
            Dim _B As Double
            Dim Anom1 As Double
            m_dua = 0
            Select Case m_Fall


                Case 1
                    m_aA0 = m_a1
                    m_bA0 = m_b1
                    If m_IsBladeColumn Then
                        If m_aIsBladeColumn Then
                            m_aA0 = System.Math.Min(m_a1 + 2 * (ls - 0.5 * m_d) / Math.Sqrt(3), m_A)
                        End If
                        If m_bIsBladeColumn Then
                            m_bA0 = System.Math.Min(m_b1 + 2 * (ls - 0.5 * m_d) / Math.Sqrt(3), m_B)
                        End If
                        ' ST.a1 and ST.b1 take the widened sizes, in tenths, only for the opening
                        ' deduction and are restored right after.
                        If Öffnungen.Count > 0 Then
                            Dim _a1 As Double = ST.a1
                            Dim b1 As Double = ST.b1
                            ST.a1 = m_aA0 / 10
                            ST.b1 = m_bA0 / 10
                            Get_dua_OPENING(ls)
                            ST.a1 = _a1
                            ST.b1 = b1
                        End If
                    Else
                        Get_dua_OPENING(ls)
                    End If

                    _u1 = 2 * (m_aA0 + m_bA0) + 2 * (ls) * Math.PI - m_dua

                Case 2
                    m_bA0 = m_b0 + (ls - 0.5 * m_d) / Math.Sqrt(3)

                    If m_bA0 > m_B + m_E Then m_bA0 = m_B + m_E

                    Get_dua_OPENING(ls)
                    _u1 = m_a1 + 2 * m_bA0 + (ls) * Math.PI - m_dua
                Case 3
                    m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                    If m_aA0 > m_A + m_c Then m_aA0 = m_A + m_c 'Warum c???
                    Get_dua_OPENING(ls)
                    _u1 = m_b1 + 2 * m_aA0 + (ls) * Math.PI - m_dua
                Case 4
                    m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                    If m_aA0 > m_A + m_c Then m_aA0 = m_A + m_c
                    m_bA0 = m_b0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                    If m_bA0 > m_B + m_E Then m_bA0 = m_B + m_E
                    Get_dua_OPENING(ls)
                    _u1 = m_aA0 + m_bA0 + (ls) * Math.PI / 2 - m_dua
                Case 5
                    Get_dua_OPENING(ls)
                    _u1 = (m_A + 2 * ls) * Math.PI - m_dua
                Case 6
                    If m_b0 > 0 Then
                        m_deltaA = 180
                        m_bA0 = m_b0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                        If m_bA0 > m_A / 2 + m_E Then m_bA0 = m_A / 2 + m_E
                        Get_dua_OPENING(ls)
                        _u1 = (m_A + 2 * (ls)) * Math.PI / 2 + 2 * m_bA0 - m_dua
                    Else
                        _A = 0
                        _B = 180
                        m_deltaA = (_B - _A) / 2 + _A
                        ' Without legs, a bisection over [0, 180] degrees finds where
                        ' tan(m_Alfa_F9)·cos δ − sin δ meets (0.5 * m_d + m_A / 2)·tan(m_Alfa_F9)
                        ' / (m_A / 2 + ls). Twice that angle is added to m_delta.
                        While (Math.Abs(_B - (_A)) > 0.01)
                            Anom1 = TanGrad(m_Alfa_F9) * CosGrad(m_deltaA) - SinGrad(m_deltaA)
                            If Anom1 < (0.5 * m_d + m_A / 2) * TanGrad(m_Alfa_F9) / (m_A / 2 + ls) Then

                                _B = m_deltaA
                                m_deltaA = m_deltaA - (m_deltaA - _A) / 2
                            Else
                                _A = m_deltaA
                                m_deltaA = (_B - m_deltaA) / 2 + m_deltaA
                            End If
                        End While
                        m_deltaA = m_delta + 2 * m_deltaA
                        If m_deltaA > 180 Then
                            ' Any angle above 180° becomes arc length split over two legs, each
                            ' capped at m_A / 2 + m_E.
                            m_bA0 = (m_A + 2 * (ls)) * Math.PI * (m_deltaA - 180) / 360 / 2
                            If m_bA0 > m_A / 2 + m_E Then m_bA0 = m_A / 2 + m_E
                            m_deltaA = 180
                            _u1 = (m_A + 2 * (ls)) * Math.PI / 2 + 2 * m_bA0
                        Else
                            m_bA0 = 0
                            _u1 = (m_A + 2 * (ls)) * Math.PI * m_deltaA / 360 - m_dua
                        End If
                        Get_dua_OPENING(ls)
                        _u1 = _u1 - m_dua
                    End If


                Case 7
                    If m_a0 > 0 Then
                        m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                        If m_aA0 > m_A / 2 + m_c Then m_aA0 = m_A / 2 + m_c
                    Else
                        m_aA0 = 0

                    End If
                    If m_b0 > 0 Then
                        m_bA0 = m_b0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                        If m_bA0 > m_A / 2 + m_E Then m_bA0 = m_A / 2 + m_E
                    Else
                        m_bA0 = 0
                    End If

                    ' When both legs exist they are used; otherwise the angle comes from the same
                    ' bisection. Each half is then either a leg plus an eighth circle or an arc of
                    ' its own angle.
                    If m_aA0 <= 0.001 Or m_bA0 <= 0.001 Then

                        _A = 0
                        _B = 180
                        m_deltaA = (_B - _A) / 2 + _A
                        While (Math.Abs(_B - (_A)) > 0.01)
                            Anom1 = TanGrad(m_Alfa_F9) * CosGrad(m_deltaA) - SinGrad(m_deltaA)
                            If Anom1 < (0.5 * m_d + m_A / 2) * TanGrad(m_Alfa_F9) / (m_A / 2 + ls) Then
                                _B = m_deltaA
                                m_deltaA = m_deltaA - (m_deltaA - _A) / 2
                            Else
                                _A = m_deltaA
                                m_deltaA = (_B - m_deltaA) / 2 + m_deltaA
                            End If
                        End While
                    Else
                        m_deltaA = 0
                    End If

                    Dim delta1 As Double
                    Dim bogen1 As Double
                    Dim delta2 As Double
                    Dim bogen2 As Double
                    If m_aA0 > 0.001 Then
                        delta1 = 45
                        bogen1 = m_aA0 + (m_A + 2 * (ls)) * Math.PI / 8
                    Else
                        delta1 = m_delta / 2 + m_deltaA
                        bogen1 = (m_A + 2 * (ls)) * Math.PI * delta1 / 360

                    End If

                    If m_bA0 > 0.001 Then
                        delta2 = 45
                        bogen2 = m_bA0 + (m_A + 2 * (ls)) * Math.PI / 8
                    Else
                        delta2 = m_delta / 2 + m_deltaA
                        bogen2 = (m_A + 2 * (ls)) * Math.PI * delta2 / 360
                    End If
                    m_deltaA = delta1 + delta2
                    Get_dua_OPENING(ls)
                    _u1 = bogen1 + bogen2 - m_dua

                Case 8
                    m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3) '??? grundrissmäßige Maße sind doch A und B ????
                    Get_dua_OPENING(ls)
                    _u1 = (2 * m_aA0) + ((ls) * Math.PI / 2) - m_dua
                Case 9
                    If Not m_Fall9Twisted Then
                        ' Case 9 widens with TanGrad(m_Alfa_F9), in degrees, instead of 1/√3.
                        m_bA0 = m_b0 + (ls - 0.5 * m_d) * TanGrad(m_Alfa_F9)

                        Get_dua_OPENING(ls)
                        _u1 = m_a0 + (2 * m_bA0) + (ls) * Math.PI - m_dua
                    Else
                        m_aA0 = m_a0 + (ls - 0.5 * m_d) * TanGrad(m_Alfa_F9)
                        Get_dua_OPENING(ls)
                        _u1 = (2 * m_aA0) + m_b0 + (ls) * Math.PI - m_dua
                    End If

                Case 10
                    m_deltaA = 180
                    If m_IsBladeColumn Then
                        If m_aIsBladeColumn Then
                            If m_a0 > 0 Then
                                m_deltaA = 180
                                m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                                If m_aA0 > m_A / 2 - m_b1 / 2 Then m_aA0 = m_A / 2 - m_b1 / 2
                                _u1 = (m_B + 2 * (ls)) * Math.PI / 2 + 2 * m_aA0
                            Else
                                _A = 0
                                _B = 180
                                m_deltaA = (_B - _A) / 2 + _A
                                While (Math.Abs(_B - (_A)) > 0.01)
                                    Anom1 = TanGrad(m_Alfa_F9) * CosGrad(m_deltaA) - SinGrad(m_deltaA)
                                    If Anom1 < (0.5 * m_d + m_B / 2) * TanGrad(m_Alfa_F9) / (m_B / 2 + ls) Then
                                        _B = m_deltaA
                                        m_deltaA = m_deltaA - (m_deltaA - _A) / 2
                                    Else
                                        _A = m_deltaA
                                        m_deltaA = (_B - m_deltaA) / 2 + m_deltaA
                                    End If
                                End While
                                m_deltaA = m_delta + 2 * m_deltaA
                                If m_deltaA > 180 Then
                                    m_aA0 = (m_B + 2 * (ls)) * Math.PI * (m_deltaA - 180) / 360 / 2
                                    If m_aA0 > m_A / 2 - m_b1 / 2 Then m_aA0 = m_A / 2 - m_b1 / 2
                                    m_deltaA = 180
                                    _u1 = (m_B + 2 * (ls)) * Math.PI / 2 + 2 * m_aA0
                                Else
                                    m_aA0 = 0
                                    _u1 = (m_B + 2 * (ls)) * Math.PI * m_deltaA / 360
                                End If
                            End If
                            ' The blade perimeter covers one end and is doubled. ST.a1 is widened
                            ' only for the opening deduction.
                            _u1 = 2 * _u1

                            If Öffnungen.Count > 0 Then
                                Dim temp As Double = ST.a1
                                If m_aA0 > 0 Then ST.a1 = (2 * m_aA0 / 10 + m_B / 10)
                                Get_dua_OPENING(ls)
                                ST.a1 = temp
                            End If
                            _u1 = _u1 - m_dua

                        Else
                            If m_b0 > 0 Then
                                m_deltaA = 180
                                m_bA0 = m_b0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                                If m_bA0 > m_B / 2 - m_a1 / 2 Then m_bA0 = m_B / 2 - m_a1 / 2
                                _u1 = (m_A + 2 * (ls)) * Math.PI / 2 + 2 * m_bA0
                            Else
                                _A = 0
                                _B = 180
                                m_deltaA = (_B - _A) / 2 + _A
                                While (Math.Abs(_B - (_A)) > 0.01)
                                    Anom1 = TanGrad(m_Alfa_F9) * CosGrad(m_deltaA) - SinGrad(m_deltaA)
                                    If Anom1 < (0.5 * m_d + m_A / 2) * TanGrad(m_Alfa_F9) / (m_A / 2 + ls) Then
                                        _B = m_deltaA
                                        m_deltaA = m_deltaA - (m_deltaA - _A) / 2
                                    Else
                                        _A = m_deltaA
                                        m_deltaA = (_B - m_deltaA) / 2 + m_deltaA
                                    End If
                                End While
                                m_deltaA = m_delta + 2 * m_deltaA
                                If m_deltaA > 180 Then
                                    m_bA0 = (m_A + 2 * (ls)) * Math.PI * (m_deltaA - 180) / 360 / 2
                                    If m_bA0 > m_B / 2 - m_a1 / 2 Then m_bA0 = m_B / 2 - m_a1 / 2
                                    m_deltaA = 180
                                    _u1 = (m_A + 2 * (ls)) * Math.PI / 2 + 2 * m_bA0
                                Else
                                    m_bA0 = 0
                                    _u1 = (m_A + 2 * (ls)) * Math.PI * m_deltaA / 360
                                End If
                            End If

                            _u1 = 2 * _u1
                            If Öffnungen.Count > 0 Then
                                Dim temp As Double = ST.b1
                                If m_bA0 > 0 Then ST.b1 = (2 * m_bA0 / 10 + m_A / 10)
                                Get_dua_OPENING(ls)
                                ST.b1 = temp
                            End If

                            _u1 = _u1 - m_dua
                        End If

                    Else
                        ' Without a blade the deduction is computed once before the formula, for
                        ' either orientation.
                        Get_dua_OPENING(ls)
                        If m_A > m_B Then
                            _u1 = (m_B + 2 * ls) * Math.PI + 2 * (m_a1 - m_B) - m_dua
                        Else
                            _u1 = (m_A + 2 * ls) * Math.PI + 2 * (m_b1 - m_A) - m_dua
                        End If
                    End If
                Case 11
                    If m_a0 > 0 Then
                        m_deltaA = 180
                        m_aA0 = m_a0 + (ls - 0.5 * m_d) / Math.Sqrt(3)
                        If m_aA0 > m_A + m_c - m_B / 2 Then m_aA0 = m_A + m_c - m_B / 2
                        Get_dua_OPENING(ls)
                        _u1 = (m_B + 2 * (ls)) * Math.PI / 2 + 2 * m_aA0 - m_dua
                    Else
                        _A = 0
                        _B = 180
                        m_deltaA = (_B - _A) / 2 + _A
                        While (Math.Abs(_B - (_A)) > 0.01)
                            Anom1 = TanGrad(m_Alfa_F9) * CosGrad(m_deltaA) - SinGrad(m_deltaA)
                            If Anom1 < (0.5 * m_d + m_B / 2) * TanGrad(m_Alfa_F9) / (m_B / 2 + ls) Then
                                _B = m_deltaA
                                m_deltaA = m_deltaA - (m_deltaA - _A) / 2
                            Else
                                _A = m_deltaA
                                m_deltaA = (_B - m_deltaA) / 2 + m_deltaA
                            End If
                        End While
                        m_deltaA = m_delta + 2 * m_deltaA
                        If m_deltaA > 180 Then
                            m_aA0 = (m_B + 2 * (ls)) * Math.PI * (m_deltaA - 180) / 360 / 2
                            If m_aA0 > m_A + m_c - m_B / 2 Then m_aA0 = m_A + m_c - m_B / 2
                            m_deltaA = 180
                            _u1 = (m_B + 2 * (ls)) * Math.PI / 2 + 2 * m_aA0
                        Else
                            m_aA0 = 0
                            _u1 = (m_B + 2 * (ls)) * Math.PI * m_deltaA / 360

                        End If
                        Get_dua_OPENING(ls)
                        _u1 = _u1 - m_dua
                    End If

            End Select

            Return _u1
        End Function

        ''' <summary>
        ''' Öff_delta_ua receives ls / 10 and fills each opening's dua, which is multiplied by 10 on
        ''' the way back, the same tenth scale as ST.a1. With no openings the result is 0. The loop
        ''' reads items 1 to Count.
        ''' </summary>
        Private Sub Get_dua_OPENING(ByVal ls As Double)
            m_dua = 0
            If Öffnungen.Count > 0 Then
                CalculationKernelService.GetService(Of OpeningFunctions)(GetType(OpeningFunctions)).Öff_delta_ua(ls / 10, True)

                For i As Integer = 1 To Öffnungen.Count
                    m_dua = m_dua + Öffnungen.Item(i).dua * 10 ' m_delta_ua
                Next

            End If
        End Sub
#End Region

#Region "Get Acrit"


        ''' <summary>
        ''' Area inside the control perimeter at u1 = 0.5 * m_d, used for the m_SIGMA_0 reduction.
        ''' On the Red path Get_u first runs at 0.5 * m_dmMin so the type and m_aLu, m_bLu follow
        ''' the full shape; Get_u_SIA43627 runs again at the end to restore the reduced type. m_Fall
        ''' outside 1 to 10 keeps m_Acrit.
        ''' </summary>
        Private Sub Get_Acrit()
            If m_u_Type = eU_TYP_SIA.Red Then
                Get_u(0.5 * m_dmMin)
                m_InnerPerimeterType = m_TempPerimeterType
            End If
            Dim u1 As Double = 0.5 * m_d
            Select Case m_Fall
                Case 1
                    ' m_a1 = m_b1 = 400 and u1 = 100 give 160000 + 160000 + 31416 = 351416.
                    m_Acrit = (m_a1 * m_b1 + 2 * u1 * (m_a1 + m_b1) + (Math.PI * u1 ^ 2))
                Case 2

                    If m_InnerPerimeterType = PerimeterType.Type_0 Then
                        m_Acrit = (m_a1 * m_b1 + 2 * u1 * (m_a1 + m_b1) + (Math.PI * u1 ^ 2))
                    Else
                        ' Open on one side: a half circle and one band fewer, using m_bLu from the
                        ' perimeter function.
                        m_Acrit = (m_a1 * m_bLu + u1 * (m_a1 + 2 * m_bLu) + (Math.PI * u1 ^ 2) / 2)
                    End If
                Case 3
                    If m_InnerPerimeterType = PerimeterType.Type_0 Then
                        m_Acrit = (m_a1 * m_b1 + 2 * u1 * (m_a1 + m_b1) + (Math.PI * u1 ^ 2))
                    Else
                        m_Acrit = (m_aLu * m_b1 + u1 * (m_b1 + 2 * m_aLu) + (Math.PI * u1 ^ 2) / 2)
                    End If
                Case 4
                    Dim _ua1 As Double
                    Dim _ua2 As Double
                    Select Case m_InnerPerimeterType
                        Case PerimeterType.Type_0
                            m_Acrit = (m_a1 * m_b1 + 2 * u1 * (m_a1 + m_b1) + (Math.PI * u1 ^ 2))
                        Case PerimeterType.Type_1
                            _ua2 = m_a1 * (m_b1 + m_E) + u1 * (m_a1 + 2 * (m_b1 + m_E)) + (Math.PI * u1 ^ 2) / 2
                            _ua1 = (m_a1 + m_c) * m_b1 + u1 * (m_b1 + 2 * (m_a1 + m_c)) + (Math.PI * u1 ^ 2) / 2
                            ' Both three-sided variants are computed and the smaller is taken.
                            m_Acrit = System.Math.Min(_ua2, _ua1)
                        Case PerimeterType.Type_3
                            m_Acrit = (m_aLu * m_bLu + u1 * (m_aLu + m_bLu) + (Math.PI * u1 ^ 2) / 4)  ' hier geth die Pilzkopfbewehrung verlorn
                    End Select


                Case 5
                    ' When π * m_A exceeds 12 * m_d the perimeter was capped, so the area comes
                    ' from Get_RoundAcrit_u0_12d instead of the disc of radius m_A / 2 + u1.
                    If Math.PI * m_A > 12 * m_d Then
                        m_Acrit = Get_RoundAcrit_u0_12d() ' Acrit corresponding to u = MIN(pi * A; 12 * d)
                    Else
                        m_Acrit = (Math.PI * (m_A / 2 + u1) ^ 2)
                    End If
                Case 6
                    If m_InnerPerimeterType = PerimeterType.Type_0 Then
                        m_Acrit = (Math.PI * (m_A / 2 + u1) ^ 2) ' Acrit corresponding to MIN(u, pi * A)
                    Else
                        m_Acrit = ((Math.PI * (m_A / 2 + u1) ^ 2) / 2) + ((m_A + 2 * u1) * m_b0)
                    End If
                    If Math.PI * m_A > 12 * m_d Then
                        m_Acrit = System.Math.Min(m_Acrit, Get_RoundAcrit_u0_12d())
                    End If
                Case 7
                    Select Case m_InnerPerimeterType
                        Case PerimeterType.Type_0
                            m_Acrit = (Math.PI * (m_A / 2 + u1) ^ 2) ' Acrit corresponding to MIN(u, pi * A)
                        Case PerimeterType.Type_1
                            Dim A1 As Double = (Math.PI * (m_A / 2 + u1) ^ 2 / 2) + (m_A + 2 * u1) * (m_A / 2 + m_E)
                            Dim A2 As Double = (Math.PI * (m_A / 2 + u1) ^ 2 / 2) + (m_A + 2 * u1) * (m_A / 2 + m_c)
                            m_Acrit = System.Math.Min(A1, A2)
                        Case PerimeterType.Type_3
                            m_Acrit = (Math.PI * (m_A / 2 + u1) ^ 2) / 4 + (m_a0 + m_b0) * (m_A / 2 + u1) + m_a0 * m_b0
                    End Select

                    ' Case 7 takes 0.75 times that capped area when π * m_A exceeds 10 * m_d.
                    If Math.PI * m_A > 10 * m_d Then
                        m_Acrit = System.Math.Min(m_Acrit, Get_RoundAcrit_u0_12d() * 0.75) ' Acrit corresponding to u = MIN(pi * A; 12 * d)
                    End If
                Case 8

                    If m_b0 > m_B Then
                        m_Acrit = (m_a0 + m_b0) * (u1 + m_B) - m_B ^ 2 + m_Alpha_Rotaxis * u1 ^ 2

                    Else
                        m_Acrit = (m_aLu * m_bLu + u1 * (m_aLu + m_bLu) + (Math.PI * u1 ^ 2) / 4)  ' hier geth die Pilzkopfbewehrung verlorn

                    End If
                Case 9
                    If Not m_Fall9Twisted Then
                        m_Acrit = (m_a1 * m_bLu + u1 * (m_a1 + 2 * m_bLu) + (Math.PI * u1 ^ 2) / 2)
                    Else
                        m_Acrit = (m_aLu * m_b1 + u1 * (2 * m_aLu + m_b1) + (Math.PI * u1 ^ 2) / 2)
                    End If

                Case 10
                    ' A disc on m_B plus the rectangle of length m_a1 − m_B and width m_B + 2 *
                    ' u1.
                    m_Acrit = (Math.PI * (m_B / 2 + u1) ^ 2) + ((m_a1 - m_B) * (m_B + 2 * u1))
            End Select
            If m_u_Type = eU_TYP_SIA.Red Then
                Get_u_SIA43627(0.5 * m_dmMin)
                m_InnerPerimeterType = m_TempPerimeterType
            End If
        End Sub
#End Region

#Region "Get m0d_index"
        ''' <summary>
        ''' Moments as V divided by m_a0d_x and m_a0d_y: V = 800000 with divisor 8 gives 100000.
        ''' With PlusService enabled the divisors come from MomentPairs at index m_Fall − 1;
        ''' otherwise from the table. An m_Fall outside the table keeps the divisors of the previous
        ''' call.
        ''' </summary>
        Private Sub Get_m0d(ByVal V As Double, ByVal Index As EnumDictionary.eSIA262_Value)

            If PlusService IsNot Nothing AndAlso PlusService.Enabled Then

                m_a0d_x = PlusService.SIA262Option.MomentPairs(m_Fall - 1).Value.X
                m_a0d_y = PlusService.SIA262Option.MomentPairs(m_Fall - 1).Value.Y

            Else
                Select Case m_Fall
                    Case 1, 5, 10
                        m_a0d_x = 8
                        m_a0d_y = 8

                    Case 2, 6
                        m_a0d_x = 4
                        m_a0d_y = 8

                    Case 3
                        m_a0d_x = 8
                        m_a0d_y = 4

                    Case 9, 11
                        m_a0d_x = 4
                        m_a0d_y = 8

                    Case 8
                        m_a0d_x = 6
                        m_a0d_y = 6

                    Case 4, 7
                        m_a0d_x = 2
                        m_a0d_y = 2
                    Case Else
                End Select
            End If


            m_m0d_x(Index) = V / m_a0d_x
            m_m0d_y(Index) = V / m_a0d_y
        End Sub

#End Region

#Region "Get VRd Index"

        ''' <summary>
        ''' Solves V = n * τcd * dm * u / (0.45 + 0.9 * k * 0.15 * l / 1000 * (V / (a0d * m))^1.5)
        ''' per direction by bisection, then applies the lower bound n * α * τcd * dm * u and stores
        ''' the smaller direction in m_VRd(Index). m_mRd, m_m0d, m_ry, m_VRd_x and m_VRd_y of that
        ''' slot are filled on the way. Get_m0d must have set a0d first.
        ''' </summary>
        Private Sub Get_VRd(ByVal GetSIA As Boolean, ByVal Index As EnumDictionary.eSIA262_Value, ByVal n As Double, ByVal u As Double, ByVal dm As Double)
            Dim _lx As Double
            Dim _ly As Double
            Dim alpha_ry_X As Double
            Dim m_VRd_x_A As Double, m_VRd_x_E As Double, C As Double, m_mRd_x_ua As Double, m_mRd_y_ua As Double

            Dim m_d_Temp As Double = m_d
            Dim m_dm_x_Temp As Double = m_dm_x
            Dim m_dm_y_Temp As Double = m_dm_y
            Dim m_Omega_x_Temp As Double = m_Omega_x
            Dim m_Omega_y_Temp As Double = m_Omega_y
            ' Outer slots e_ua and e_ua_vorh use the input depths during a run. Calculation has
            ' already added the penetration depth back for a steel shear head; otherwise it is
            ' added here. The ω scale input / depth is then 1.
            If Index = EnumDictionary.eSIA262_Value.e_ua Or Index = EnumDictionary.eSIA262_Value.e_ua_vorh Then
                If m_WithSteelShearHead Then
                    m_d_Temp = m_d
                    m_dm_x_Temp = m_dm_x
                    m_dm_y_Temp = m_dm_y
                Else
                    m_d_Temp = m_d + m_hA_PenetrationDepth
                    m_dm_x_Temp = m_dm_x + m_hA_PenetrationDepth
                    m_dm_y_Temp = m_dm_y + m_hA_PenetrationDepth
                End If
                m_Omega_x_Temp = ((m_roh_x * m_dm_x_Input / (m_dm_x_Temp)) / 100 * m_fsd) / m_fcd
                m_Omega_y_Temp = ((m_roh_y * m_dm_y_input / (m_dm_y_Temp)) / 100 * m_fsd) / m_fcd

            Else

                ' Inner slots with a steel shear head subtract m_cSSH and rescale ω by input /
                ' depth: 220 / 180 raises it by about 22 %. Without a head, ω is rescaled only
                ' when a penetration depth exists: 220 / 200 raises it by 10 %.
                If m_WithSteelShearHead Then
                    m_d_Temp = m_d - m_cSSH
                    m_dm_x_Temp = m_dm_x - m_cSSH
                    m_dm_y_Temp = m_dm_y - m_cSSH
                    m_Omega_x_Temp = ((m_roh_x * m_dm_x_Input / (m_dm_x_Temp)) / 100 * m_fsd) / m_fcd
                    m_Omega_y_Temp = ((m_roh_y * m_dm_y_input / (m_dm_y_Temp)) / 100 * m_fsd) / m_fcd
                Else

                    If m_hA_PenetrationDepth > 0 Then
                        m_Omega_x_Temp = ((m_roh_x * m_dm_x_Input / (m_dm_x_Temp)) / 100 * m_fsd) / m_fcd
                        m_Omega_y_Temp = ((m_roh_y * m_dm_y_input / (m_dm_y_Temp)) / 100 * m_fsd) / m_fcd
                    End If
                End If
            End If

            ' dm 200, fcd 16.5 and ω 0.264 give 40000 * 16.5 * 0.264 * 0.868 ≈ 151200.
            m_mRd_x(Index) = m_dm_x_Temp ^ 2 * m_fcd * m_Omega_x_Temp * (1 - m_Omega_x_Temp / 2)
            m_mRd_y(Index) = m_dm_y_Temp ^ 2 * m_fcd * m_Omega_y_Temp * (1 - m_Omega_y_Temp / 2)
            ' GetSIA False raises lx and ly to at least 25 depths and scales α by 2/3, or 4/7 for
            ' LANLADEX_RISS_31. GetSIA True keeps l and uses 1: depth 200 with grain factor 1
            ' gives α = 1 / 1.44 ≈ 0.69.
            If Not GetSIA Then
                If m_WithSteelShearHead Then
                    _lx = System.Math.Max(m_lx, 25 * m_dm_x_Temp)
                    _ly = System.Math.Max(m_ly, 25 * m_dm_y_Temp)
                Else
                    _lx = System.Math.Max(m_lx, 25 * m_dm_x_Temp)
                    _ly = System.Math.Max(m_ly, 25 * m_dm_y_Temp)
                End If

                If m_HDBArt = EnumDictionary.eHDBArt.LANLADEX_RISS_31 Then
                    alpha_ry_X = (4 / 7) / (1 + 0.0022 * m_d_Temp * m_MostGrainSize_Factor)
                Else
                    alpha_ry_X = 2 / 3 / (1 + 0.0022 * m_d_Temp * m_MostGrainSize_Factor)
                End If

            Else
                _lx = m_lx
                _ly = m_ly
                alpha_ry_X = 1 / (1 + 0.0022 * m_d_Temp * m_MostGrainSize_Factor)
            End If
            C = 0 ' Anfangsannahme
            ' The bracket runs from C = 0 to n * τcd * dm * u / 0.45, a value no solution exceeds
            ' because the denominator is at least 0.45. n 1, τcd 1, dm 200 and u 2000 give about
            ' 888889. The loop ends when the bracket is within 0.01.
            m_VRd_x_E = n * m_tau_cd * dm * u / 0.45 '  ' Anfangsannahme

            m_VRd_x(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
            While (Math.Abs(m_VRd_x_E - C) > 0.01)
                ' The trial moment is the slot's mRd clamped to [V / a0d / 2, 4 * V / a0d].
                m_mRd_x_ua = System.Math.Max(m_mRd_x(Index), m_VRd_x(Index) / m_a0d_x / 2)

                m_mRd_x_ua = System.Math.Min(m_mRd_x_ua, 4 * m_VRd_x(Index) / m_a0d_x)

                m_VRd_x_A = n * m_tau_cd * dm * u
                m_VRd_x_A = m_VRd_x_A / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _lx / 1000 * (m_VRd_x(Index) / (m_a0d_x * m_mRd_x_ua)) ^ 1.5)
                ' If the formula gives less than the trial V, the solution lies below and the
                ' upper end moves down; otherwise C moves up.
                If m_VRd_x_A < m_VRd_x(Index) Then
                    m_VRd_x_E = m_VRd_x(Index)
                    m_VRd_x(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
                Else
                    C = m_VRd_x(Index)
                    m_VRd_x(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
                End If
            End While
            ' The clamped moment of the last step replaces mRd for this slot.
            m_mRd_x(Index) = m_mRd_x_ua

            C = 0 ' Anfangsannahme
            m_VRd_x_E = n * m_tau_cd * dm * u / 0.45 '  ' Anfangsannahme

            m_VRd_y(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
            ' The same bisection for y, reusing m_VRd_x_E and m_VRd_x_A as scratch.
            While (Math.Abs(m_VRd_x_E - C) > 0.01)
                m_mRd_y_ua = System.Math.Max(m_mRd_y(Index), m_VRd_y(Index) / m_a0d_y / 2)
                m_mRd_y_ua = System.Math.Min(m_mRd_y_ua, 4 * m_VRd_y(Index) / m_a0d_y)
                m_VRd_x_A = n * m_tau_cd * dm * u
                m_VRd_x_A = m_VRd_x_A / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _ly / 1000 * (m_VRd_y(Index) / (m_a0d_y * m_mRd_y_ua)) ^ 1.5)
                If m_VRd_x_A < m_VRd_y(Index) Then
                    m_VRd_x_E = m_VRd_y(Index)
                    m_VRd_y(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
                Else
                    C = m_VRd_y(Index)
                    m_VRd_y(Index) = (m_VRd_x_E - C) / 2 + C '  ' Anfangsannahme
                End If
            End While
            m_mRd_y(Index) = m_mRd_y_ua
            m_m0d_x(Index) = m_VRd_x(Index) / m_a0d_x
            m_m0d_y(Index) = m_VRd_y(Index) / m_a0d_y
            ' m0d = V / a0d, and mRd is raised to at least half of it before ry = 0.15 * l / 1000
            ' * (m0d / mRd)^1.5 is formed.
            If m_mRd_x(Index) < m_m0d_x(Index) / 2 Then m_mRd_x(Index) = m_m0d_x(Index) / 2
            If m_mRd_y(Index) < m_m0d_y(Index) / 2 Then m_mRd_y(Index) = m_m0d_y(Index) / 2
            m_ry_x(Index) = (0.15 * _lx / 1000) * ((m_m0d_x(Index) / m_mRd_x(Index)) ^ 1.5)
            m_ry_y(Index) = (0.15 * _ly / 1000) * ((m_m0d_y(Index) / m_mRd_y(Index)) ^ 1.5)

            ' With the numbers above the bound is 0.69 * 400000 ≈ 277800. If it exceeds the
            ' bisection result it replaces it, and m0d, mRd and ry are recomputed for it.
            If n * alpha_ry_X * m_tau_cd * dm * u > m_VRd_x(Index) Then
                m_VRd_x(Index) = n * alpha_ry_X * m_tau_cd * dm * u
                m_m0d_x(Index) = m_VRd_x(Index) / m_a0d_x
                If m_mRd_x(Index) < m_m0d_x(Index) / 2 Then m_mRd_x(Index) = m_m0d_x(Index) / 2
                m_ry_x(Index) = (0.15 * _lx / 1000) * ((m_m0d_x(Index) / m_mRd_x(Index)) ^ 1.5)
            End If
            If n * alpha_ry_X * m_tau_cd * dm * u > m_VRd_y(Index) Then
                m_VRd_y(Index) = n * alpha_ry_X * m_tau_cd * dm * u
                m_m0d_y(Index) = m_VRd_y(Index) / m_a0d_y
                If m_mRd_y(Index) < m_m0d_y(Index) / 2 Then m_mRd_y(Index) = m_m0d_y(Index) / 2
                m_ry_y(Index) = (0.15 * _ly / 1000) * ((m_m0d_y(Index) / m_mRd_y(Index)) ^ 1.5)
            End If
            If m_VRd_x(Index) < m_VRd_y(Index) Then
                m_VRd(Index) = m_VRd_x(Index)
            Else
                m_VRd(Index) = m_VRd_y(Index)
            End If

        End Sub

#End Region

#Region "Get rohVRd Index"

        ''' <summary>
        ''' Finds the ratios m_erf_roh_x and m_erf_roh_y at which the resistance with factor n
        ''' equals V. −1 marks a direction where no ratio reaches V. It also sets m_max_Omega and
        ''' m_max_roh from the moments of slot Index.
        ''' </summary>
        Private Sub Get_rohVRd(ByVal V As Double, ByVal Index As EnumDictionary.eSIA262_Value, ByVal n As Double)

            Dim Level_Min As Double
            Dim Level_Max As Double
            Dim Level_Mid As Double
            Dim VRd_Limit As Double
            Dim VRd_Value As Double
            Dim _lx As Double
            Dim _ly As Double
            Dim dmX As Double
            Dim lz As Double
            Dim lz_y As Double
            Dim VRd_Limit1 As Double

            ' dmX = m_d − m_dmX equals m_cSSH once DoCalculation has set m_dmX, so the lever
            ' depths drop by that offset.
            If m_WithSteelShearHead Then
                dmX = m_d - m_dmX
                lz = m_dm_x - dmX
                lz_y = m_dm_y - dmX
            Else
                lz = m_dm_x
                lz_y = m_dm_y
            End If

            Dim dk As Double = Get_dm(edm.dm_8_VRd_max)
            ' 1 − √(1 − 8 * m0d / (dm² * fcd)), capped at 0.425 and set to 0.425 when the root
            ' would be imaginary. dm 200, fcd 16.5 and m0d 50000 give 1 − √0.394 ≈ 0.372.
            If 1 - ((8 * m_m0d_x(Index)) / (m_dm_x ^ 2 * m_fcd)) > 0 Then
                m_max_Omega_x = System.Math.Min(1 - Math.Sqrt(1 - ((8 * m_m0d_x(Index)) / (m_dm_x ^ 2 * m_fcd))), 0.425)
            Else
                m_max_Omega_x = 0.425
            End If

            If 1 - ((8 * m_m0d_y(Index)) / (m_dm_y ^ 2 * m_fcd)) > 0 Then
                m_max_Omega_y = System.Math.Min(1 - Math.Sqrt(1 - ((8 * m_m0d_y(Index)) / (m_dm_y ^ 2 * m_fcd))), 0.425)

            Else
                m_max_Omega_y = 0.425

            End If


            ' Rounded down: ω 0.372 gives 0.372 * 16.5 / 435 * 100 ≈ 1.41.
            m_max_roh_x = MathPlus.RoundDown(m_max_Omega_x * m_fcd / m_fsd * 100, 2)
            m_max_roh_y = MathPlus.RoundDown(m_max_Omega_y * m_fcd / m_fsd * 100, 2)

            VRd_Limit = m_dm_x ^ 2 * m_fcd * m_max_Omega_x * (1 - m_max_Omega_x / 2)
            VRd_Limit1 = m_dm_y ^ 2 * m_fcd * m_max_Omega_y * (1 - m_max_Omega_y / 2)

            If m_WithHDB Then
                If m_WithSteelShearHead Then
                    dmX = m_d - m_dmX
                    _lx = System.Math.Max(m_lx, 25 * (m_dm_x - dmX))
                    _ly = System.Math.Max(m_ly, 25 * (m_dm_y - dmX))
                Else
                    _lx = System.Math.Max(m_lx, 25 * m_dm_x)
                    _ly = System.Math.Max(m_ly, 25 * m_dm_y)
                End If
            Else
                _lx = m_lx
                _ly = m_ly

            End If

            m_erf_roh_x = 0
            m_erf_roh_y = 0
            ' If even at the maximum moment the resistance, capped at 3.5 * τcd * m_ucrit * dm,
            ' stays below V, that direction gets −1. When either direction is −1 the routine
            ' returns without searching.
            Dim vrd_limt2 As Double = (3.5 * m_tau_cd * m_ucrit * Get_dm(edm.dm_8_VRd_max))
            If System.Math.Min(vrd_limt2, (n * m_tau_cd * dk * m_ucrit) / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _lx / 1000 * (V / (m_a0d_x * VRd_Limit)) ^ 1.5)) < V Then
                m_erf_roh_x = -1
            End If
            If System.Math.Min(vrd_limt2, (n * m_tau_cd * dk * m_ucrit) / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _ly / 1000 * (V / (m_a0d_y * VRd_Limit1)) ^ 1.5)) < V Then
                m_erf_roh_y = -1
            End If
            If m_erf_roh_x < 0 Or m_erf_roh_y < 0 Then Exit Sub

            ' Bisection on the moment between 0.0001 and 2 * n times its capacity, to 0.01: a
            ' resistance above V moves the upper end down. The moment becomes ω via 1 − √(1 − 2 *
            ' m / (lz² * fcd)), then a ratio scaled by lz over the input depth, rounded up to two
            ' decimals.
            VRd_Value = 2 * n * VRd_Limit
            Level_Min = 0.0001
            Level_Max = VRd_Value
            Level_Mid = (Level_Max - Level_Min) / 2 + Level_Min

            While Math.Abs(Level_Max - Level_Min) > 0.01

                Dim VRd_Value1 As Double = n * m_tau_cd * dk * m_ucrit / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _lx / 1000 * (V / (m_a0d_x * Level_Mid)) ^ 1.5)
                If VRd_Value1 > V Then
                    Level_Max = Level_Mid
                Else
                    Level_Min = Level_Mid
                End If
                Level_Mid = (Level_Max - Level_Min) / 2 + Level_Min
            End While
            Dim Omega1 As Double
            If 1 - ((2 * Level_Mid) / (lz ^ 2 * m_fcd)) > 0 Then
                Omega1 = 1 - Math.Sqrt(1 - ((2 * Level_Mid) / (lz ^ 2 * m_fcd)))
                m_erf_roh_x = MathPlus.RoundUp(lz / m_dm_x_Input * Omega1 * m_fcd / m_fsd * 100, 2)
            Else
                m_erf_roh_x = -1
            End If

            Level_Min = 0.0001
            Level_Max = 2 * n * VRd_Limit1
            Level_Mid = (Level_Max - Level_Min) / 2 + Level_Min

            While Math.Abs(Level_Max - Level_Min) > 0.01

                Dim VRd_Value1 As Double = (n * m_tau_cd * dk * m_ucrit / (0.45 + 0.9 * m_MostGrainSize_Factor * 0.15 * _ly / 1000 * (V / (m_a0d_y * Level_Mid)) ^ 1.5))
                If VRd_Value1 > V Then
                    Level_Max = Level_Mid
                Else
                    Level_Min = Level_Mid
                End If
                Level_Mid = (Level_Max - Level_Min) / 2 + Level_Min
            End While

            ' Same for y with lz_y and m_dm_y_input. An imaginary root gives −1.
            If 1 - ((2 * Level_Mid) / (lz_y ^ 2 * m_fcd)) > 0 Then
                Omega1 = 1 - Math.Sqrt(1 - ((2 * Level_Mid) / (lz_y ^ 2 * m_fcd)))
                m_erf_roh_y = MathPlus.RoundUp(lz_y / m_dm_y_input * Omega1 * m_fcd / m_fsd * 100, 2)
            Else

                m_erf_roh_y = -1

            End If

        End Sub

#End Region

#Region "Get_min_rohM"


        ''' <summary>
        ''' Minima from the moment in slot 0: ω = 1 − √(1 − m0d / (dm² * fcd)). m0d 100000, dm 200
        ''' and fcd 16.5 give ω ≈ 0.079 and 0.079 * 16.5 / 435 * 100 ≈ 0.30 after rounding up.
        ''' Through Get_m0d this also sets the divisors later Get_VRd calls use.
        ''' </summary>
        Public Sub Get_min_rohM()
            Get_m0d(m_VEd, EnumDictionary.eSIA262_Value.e_ucrit)
            Dim Omega_x As Double = 1 - Math.Sqrt(1 - ((m_m0d_x(0)) / (m_dm_x ^ 2 * m_fcd)))
            Dim Omega_y As Double = 1 - Math.Sqrt(1 - ((m_m0d_y(0)) / (m_dm_y ^ 2 * m_fcd)))


            m_min_roh_x = MathPlus.RoundUp(Omega_x * m_fcd / m_fsd * 100, 2)
            m_min_roh_y = MathPlus.RoundUp(Omega_y * m_fcd / m_fsd * 100, 2)
        End Sub
#End Region

#End Region

    End Class

End Namespace
