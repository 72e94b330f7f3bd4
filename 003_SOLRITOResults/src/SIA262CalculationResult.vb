' Holds the complete SIA 262 calculation result, built once from a kernel result object and
' read-only afterwards. The public constructor copies every value from the kernel. Forces and
' lengths are wrapped as measurements tagged in newtons and millimetres, and the inner and outer
' perimeters are wrapped in their own result objects. Flags, enums, counts, scalars and arrays are
' stored as they come. Measurement getters convert to the units the MeasurementService names at
' each read, while the other getters return their fields unchanged. The dui and dua values of the
' opening-result contract follow the same mm-in, main-unit-out pattern through private setters.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

''' <summary>
''' Binary serialization walks every field, so any field type added to this class also needs to be
''' serializable.
''' </summary>
<Serializable>
Public Class SIA262CalculationResult
    Inherits CalculationResultBase
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262)

    ''' <summary>
    ''' Runs only the base constructor. Every field keeps its declared default: zero counts and
    ''' scalars, empty TypeIn and TypeOut, Nothing for measurements, arrays, perimeters and the
    ''' shear head, and zero centimetres for dui and dua.
    ''' </summary>
    Protected Sub New(ByVal serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' Accepts the kernel typed with perimeter interfaces, and re-exposes the perimeters as the
    ''' concrete InnerPerimeterResultSIA262 and OuterPerimeterResultSIA262 classes that this class's
    ''' own interface binding names. The kernel is dereferenced on the first statement, so it is a
    ''' required argument.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal kernel As ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, IInnerPerimeterResultSIA262(Of PerimeterType), IOuterPerimeterResultSIA262(Of PerimeterType)))
        MyBase.New(serviceContainer)

        m_ErrorID = kernel.ErrorID

        ' Each kernel perimeter goes to its own result constructor with the same service
        ' container. This gives InnerPerimeter and OuterPerimeter concrete result objects instead
        ' of the kernel's interface instances.
        m_innerPerimeterResult = New InnerPerimeterResultSIA262(serviceContainer, kernel.InnerPerimeter)
        m_outerPerimeterResult = New OuterPerimeterResultSIA262(serviceContainer, kernel.OuterPerimeter)

        m_typeIn = kernel.TypeIn
        m_typeOut = kernel.TypeOut
        ' Margins arrive as raw millimetre numbers. Tagging them here lets the margin getters
        ' return them in MainLinearUnit, so 40 reads back as 4 when that unit is cm.
        m_elementMarginInside = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.ElementMarginInside, Linear.mm)
        m_elementMarginOutside = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(kernel.ElementMarginOutside, Linear.mm)
        ' Keeps the reference the kernel property returned; no copy is made at this point.
        m_SteelShearHead = kernel.SteelShearHead

        ' Eight independent integer counts are kept, one per property. None of them is summed,
        ' compared or range-checked here.
        m_anchorCount10 = kernel.AnchorCount10
        m_anchorCount12 = kernel.AnchorCount12
        m_anchorCount14 = kernel.AnchorCount14
        m_anchorCount16 = kernel.AnchorCount16
        m_anchorCount18 = kernel.AnchorCount18
        m_anchorCount20 = kernel.AnchorCount20
        m_anchorCount24 = kernel.AnchorCount24
        m_anchorCount25 = kernel.AnchorCount25


        ' Stored as a bare Double rather than a measurement, so ha is returned in whatever unit
        ' the kernel produced it, with no conversion.
        m_ha = kernel.ha

        ' Forces come from the kernel in newtons. The getters return them in PointloadUnit, so
        ' 12500 N reads back as 12.5 when that unit is kN.
        m_VRdeff = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdeff, Pointload.N)
        m_VRdmaxHDB = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdMaxHDB, Pointload.N)
        m_VRda = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRda, Pointload.N)
        ' Each assignment in this constructor reads only from the kernel and never from another
        ' field, so the order of these lines does not change the result.
        m_asNecessary = kernel.AsNecessary
        m_vdke = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VdKe, Pointload.N)
        m_vdkeu = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VdKeU, Pointload.N)
        m_widthSteelShearHead = kernel.WidthSteelShearHead
        m_cSSH = kernel.CSSH
        m_dm = kernel.Dm
        m_vrdMaxLimitType = kernel.VrdMaxLimitType
        ' SIGMA_0, Nue, L, Lu, AsEmergency and the later scalars are bare Doubles with no unit
        ' tag, and their getters return them exactly as the kernel gave them.
        m_sigma_0 = kernel.SIGMA_0
        m_uTypeSIA = kernel.UTypeSIA
        m_nue = kernel.Nue
        m_l = kernel.L
        m_lu = kernel.Lu


        m_asEmergency = kernel.AsEmergency


        m_SteelShearHead = kernel.SteelShearHead
        m_kc4218 = kernel.Kc4218
        m_isLocalPressureExceeded = kernel.IsLocalPressureExceeded
        m_taucd = kernel.TauCd
        m_fsd = kernel.Fsd
        m_vrdsy = kernel.Vrdsy

        ' Arrays are stored by reference. This object, the kernel's returned array and any caller
        ' of the matching getter share one array, so writing into a returned array changes what
        ' later reads see. Nothing here checks them for Nothing or compares the lengths of the x
        ' and y arrays.
        m_m0d_x = kernel.M0d_x
        m_m0d_y = kernel.M0d_y

        m_mRd_x = kernel.MRd_x
        m_mRd_y = kernel.MRd_y

        m_ry_x = kernel.Ry_x
        m_ry_y = kernel.Ry_y

        m_kr = kernel.Kr

        m_vrd_x = kernel.VRd_x
        m_vrd_y = kernel.VRd_y

        m_HDBArt = kernel.HDBArt

        ' Both delta forces use the same newton tagging as the resistances, so their getters also
        ' answer in PointloadUnit.
        m_deltaVEdSlab = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.deltaVEdSlab, Pointload.N)

        m_deltaVEdSigma0_qD = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.deltaVEdSigma0_qD, Pointload.N)

        ' Goes through the private setters, which retag the kernel numbers as millimetres and
        ' replace the 0 cm field defaults.
        dui = kernel.dui
        dua = kernel.dua

    End Sub

    ''' <summary>
    ''' Filled only by the public constructor; they stay Nothing after the protected one.
    ''' </summary>
    Private m_innerPerimeterResult As InnerPerimeterResultSIA262 = Nothing
    Private m_outerPerimeterResult As OuterPerimeterResultSIA262 = Nothing
    ''' <summary>
    ''' Start as empty strings rather than Nothing, so TypeIn and TypeOut return Nothing only if the
    ''' kernel itself supplied Nothing.
    ''' </summary>
    Private m_typeIn As String = String.Empty
    Private m_typeOut As String = String.Empty
    Private m_elementMarginInside As Linear = Nothing
    Private m_elementMarginOutside As Linear = Nothing

    ''' <summary>
    ''' Counts default to zero, which is also what an instance built through the protected
    ''' constructor reports.
    ''' </summary>
    Private m_anchorCount10 As Integer = 0
    Private m_anchorCount12 As Integer = 0
    Private m_anchorCount14 As Integer = 0
    Private m_anchorCount16 As Integer = 0
    Private m_anchorCount18 As Integer = 0
    Private m_anchorCount20 As Integer = 0
    Private m_anchorCount24 As Integer = 0
    Private m_anchorCount25 As Integer = 0

    ''' <summary>
    ''' Has no initializer but still starts at 0, the Double default, like the explicitly zeroed
    ''' scalars below.
    ''' </summary>
    Private m_ha As Double

    ''' <summary>
    ''' Measurement fields stay Nothing until the public constructor wraps the kernel's newton
    ''' values.
    ''' </summary>
    Private m_VRdeff As Pointload = Nothing
    Private m_VRdmaxHDB As Pointload = Nothing
    Private m_VRda As Pointload = Nothing
    Private m_vdke As Pointload = Nothing
    Private m_vdkeu As Pointload = Nothing

    Private m_deltaVEdSlab As Pointload = Nothing
    Private m_deltaVEdSigma0_qD As Pointload = Nothing

    Private m_asNecessary As Boolean = False

    Private m_widthSteelShearHead As Boolean = False

    Private m_cSSH As Double = 0
    Private m_dm As Double = 0

    Private m_vrdMaxLimitType As eVRdmaxLimitType = Nothing

    Private m_sigma_0 As Double = 0

    Private m_uTypeSIA As eU_TYP_SIA = Nothing

    Private m_nue As Double = 0
    Private m_l As Double = 0
    Private m_lu As Double = 0


    Private m_asEmergency As Double = 0


    Private m_SteelShearHead As ISSHProperties = Nothing
    Private m_kc4218 As Boolean = False
    Private m_isLocalPressureExceeded As Boolean = False
    Private m_taucd As Double = 0
    Private m_fsd As Double = 0
    Private m_vrdsy As Double = 0

    ''' <summary>
    ''' Array fields hold whatever references the kernel returned, and each x and y pair is kept as
    ''' two separate arrays.
    ''' </summary>
    Private m_m0d_x As Double() = Nothing
    Private m_m0d_y As Double() = Nothing

    Private m_mRd_x As Double() = Nothing
    Private m_mRd_y As Double() = Nothing

    Private m_ry_x As Double() = Nothing
    Private m_ry_y As Double() = Nothing

    Private m_kr As Double() = Nothing

    Private m_vrd_x As Double() = Nothing
    Private m_vrd_y As Double() = Nothing

    Private m_HDBArt As EnumDictionary.HDBArt

    ''' <summary>
    ''' Start at zero centimetres. Zero converts to zero in any linear unit, so an instance built
    ''' through the protected constructor reports dui and dua as 0 even though the public path tags
    ''' them in millimetres.
    ''' </summary>
    Private m_dui As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0, Linear.cm)
    Private m_dua As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0, Linear.cm)

    Public ReadOnly Property AnchorCount10 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount10
        Get
            ' Returned as stored, with no unit and no conversion.
            Return m_anchorCount10
        End Get
    End Property

    Public ReadOnly Property AnchorCount12 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount12
        Get
            Return m_anchorCount12
        End Get
    End Property

    Public ReadOnly Property AnchorCount14 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount14
        Get
            Return m_anchorCount14
        End Get
    End Property
    Public ReadOnly Property AnchorCount16 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount16
        Get
            Return m_anchorCount16
        End Get
    End Property

    Public ReadOnly Property AnchorCount18 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount18
        Get
            Return m_anchorCount18
        End Get
    End Property

    Public ReadOnly Property AnchorCount20 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount20
        Get
            Return m_anchorCount20
        End Get
    End Property

    Public ReadOnly Property AnchorCount24 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount24
        Get
            Return m_anchorCount24
        End Get
    End Property

    Public ReadOnly Property AnchorCount25 As Integer _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AnchorCount25
        Get
            Return m_anchorCount25
        End Get
    End Property

    Public ReadOnly Property ha As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).ha
        Get
            Return m_ha
        End Get
    End Property

    Public ReadOnly Property TypeIn As String _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).TypeIn
        Get
            Return m_typeIn
        End Get
    End Property

    Public ReadOnly Property TypeOut As String _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).TypeOut
        Get
            Return m_typeOut
        End Get
    End Property
    ''' <summary>
    ''' Converted on each read, so the same object returns different numbers after
    ''' MeasurementService.MainLinearUnit changes.
    ''' </summary>
    Public ReadOnly Property ElementMarginInside As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).ElementMarginInside
        Get
            Return m_elementMarginInside.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property ElementMarginOutside As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).ElementMarginOutside
        Get
            Return m_elementMarginOutside.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property InnerPerimeter As InnerPerimeterResultSIA262 _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).InnerPerimeter
        Get
            ' Returns the wrapper created in the constructor, which is the same instance on every
            ' call.
            Return m_innerPerimeterResult
        End Get
    End Property

    Public ReadOnly Property OuterPerimeter As OuterPerimeterResultSIA262 _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).OuterPerimeter
        Get
            Return m_outerPerimeterResult
        End Get
    End Property

    ''' <summary>
    ''' VRdeff, VRdMaxHDB, VRda, VdKe and VdKeU all convert their newton-tagged fields to
    ''' PointloadUnit at read time rather than at construction.
    ''' </summary>
    Public ReadOnly Property VRdeff As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VRdeff
        Get
            Return m_VRdeff.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRdMaxHDB As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VRdMaxHDB
        Get
            Return m_VRdmaxHDB.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VRda As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VRda
        Get
            Return m_VRda.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property AsNecessary As Boolean _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AsNecessary
        Get
            Return m_asNecessary
        End Get
    End Property

    Public ReadOnly Property VdKe As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VdKe
        Get
            Return m_vdke.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property VdKeU As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VdKeU
        Get
            Return m_vdkeu.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' One property serves two interface members with different names, WidthSteelShearHead and
    ''' WithSteelShearHead, so both views always read the same flag.
    ''' </summary>
    Public ReadOnly Property WidthSteelShearHead As Boolean _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).WidthSteelShearHead, ISteelShearHeadResults.WithSteelShearHead
        Get
            Return m_widthSteelShearHead
        End Get
    End Property

    Public ReadOnly Property CSSH As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).CSSH
        Get
            Return m_cSSH
        End Get
    End Property

    Public ReadOnly Property Dm As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Dm
        Get
            Return m_dm
        End Get
    End Property

    Public ReadOnly Property VrdMaxLimitType As eVRdmaxLimitType _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VrdMaxLimitType
        Get
            Return m_vrdMaxLimitType
        End Get
    End Property

    ''' <summary>
    ''' Plain stored value; the unit is whatever the kernel used, because no measurement wraps it.
    ''' </summary>
    Public ReadOnly Property SIGMA_0 As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).SIGMA_0
        Get
            Return m_sigma_0
        End Get
    End Property

    Public ReadOnly Property UTypeSIA As eU_TYP_SIA _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).UTypeSIA
        Get
            Return m_uTypeSIA
        End Get
    End Property

    Public ReadOnly Property Nue As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Nue
        Get
            Return m_nue
        End Get
    End Property

    Public ReadOnly Property L As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).L
        Get
            Return m_l
        End Get
    End Property

    Public ReadOnly Property Lu As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Lu
        Get
            Return m_lu
        End Get
    End Property
    Public ReadOnly Property AsEmergency As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).AsEmergency
        Get
            Return m_asEmergency
        End Get
    End Property

    Public ReadOnly Property SteelShearHead As ISSHProperties _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).SteelShearHead
        Get
            Return m_SteelShearHead
        End Get
    End Property

    Public ReadOnly Property Kc4218 As Boolean _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Kc4218
        Get
            Return m_kc4218
        End Get
    End Property

    Public ReadOnly Property IsLocalPressureExceeded As Boolean _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).IsLocalPressureExceeded
        Get
            Return m_isLocalPressureExceeded
        End Get
    End Property

    Public ReadOnly Property TauCd As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).TauCd
        Get
            Return m_taucd
        End Get
    End Property

    Public ReadOnly Property Fsd As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Fsd
        Get
            Return m_fsd
        End Get
    End Property

    Public ReadOnly Property Vrdsy As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Vrdsy
        Get
            Return m_vrdsy
        End Get
    End Property

    ''' <summary>
    ''' Hands out the stored array itself, not a copy, as every array getter in this class does.
    ''' </summary>
    Public ReadOnly Property M0d_x As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).M0d_x
        Get
            Return m_m0d_x
        End Get
    End Property
    Public ReadOnly Property M0d_y As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).M0d_y
        Get
            Return m_m0d_y
        End Get
    End Property

    Public ReadOnly Property MRd_x As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).MRd_x
        Get
            Return m_mRd_x
        End Get
    End Property
    Public ReadOnly Property MRd_y As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).MRd_y
        Get
            Return m_mRd_y
        End Get
    End Property

    Public ReadOnly Property Ry_x As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Ry_x
        Get
            Return m_ry_x
        End Get
    End Property
    Public ReadOnly Property Ry_y As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Ry_y
        Get
            Return m_ry_y
        End Get
    End Property

    Public ReadOnly Property Kr As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).Kr
        Get
            Return m_kr
        End Get
    End Property

    Public ReadOnly Property VRd_x As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VRd_x
        Get
            Return m_vrd_x
        End Get
    End Property

    Public ReadOnly Property VRd_y As Double() _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).VRd_y
        Get
            Return m_vrd_y
        End Get
    End Property

    ''' <summary>
    ''' No field backs this property and the constructor reads no perimeter type from the kernel, so
    ''' it returns Nothing whatever the kernel held.
    ''' </summary>
    Public ReadOnly Property PerimeterType As PerimeterType _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).PerimeterType
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HDBArt() As EnumDictionary.HDBArt _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).HDBArt
        Get
            Return m_HDBArt
        End Get
    End Property

    Public ReadOnly Property deltaVEdSlab As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).deltaVEdSlab
        Get
            ' Converted from the newton-tagged field at each read, like the other force getters.
            Return m_deltaVEdSlab.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    Public ReadOnly Property deltaVEdSigma0_qD As Double _
    Implements ISIA262Result(Of PerimeterType, eVRdmaxLimitType, eU_TYP_SIA, InnerPerimeterResultSIA262, OuterPerimeterResultSIA262).deltaVEdSigma0_qD
        Get
            Return m_deltaVEdSigma0_qD.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Readable through the IOpeningResult contract, but settable only inside this class. The
    ''' setter treats every incoming number as millimetres.
    ''' </summary>
    Public Property dui As Double _
    Implements Contracts.IOpeningResult.dui
        Get
            ' Reads in MainLinearUnit. A kernel dui of 300 becomes 30 when that unit is cm, and an
            ' instance built through the protected constructor reports 0.
            Return m_dui.Value(MeasurementService.MainLinearUnit)
        End Get
        Private Set(ByVal value As Double)
            m_dui = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property

    ''' <summary>
    ''' Mirrors dui, with the same millimetre input, main-unit output and private setter.
    ''' </summary>
    Public Property dua As Double _
    Implements Contracts.IOpeningResult.dua
        Get
            Return m_dua.Value(MeasurementService.MainLinearUnit)
        End Get
        Private Set(ByVal value As Double)
            m_dua = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
        End Set
    End Property

End Class
