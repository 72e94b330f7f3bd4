' Turns a kernel inner perimeter result into a serializable, unit-aware snapshot. The constructor
' reads each value from the source and tags it with the unit the source delivers: N/mm² for
' stresses, mm for lengths, N for forces and mm² for areas. Each getter converts the stored value
' into the matching unit of the application measurement service. Factors and perimeter types are
' copied without units. The service is not serialized and is looked up again when it is missing.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.EnumDictionary

<Serializable>
Public Class InnerPerimeterResultETA
    Implements IInnerPerimeterResultETA(Of PerimeterType)

#Region "Fields"
    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance starts with Nothing here and the
    ''' MeasurementService getter fetches the service again on first use.
    ''' </summary>
    <NonSerialized>
    Private m_measurementService As AppMeasureUnit = Nothing

    Private m_vmin_m2 As Distributedload = Nothing
    Private m_vmin_Factor As Double
    Private m_vRdc1_m2 As Distributedload = Nothing
    Private m_perimeterType As PerimeterType = Nothing
    Private m_perimeterType_Acrit As PerimeterType = Nothing
    Private m_u0 As Linear = Nothing
    Private m_u1 As Linear = Nothing
    Private m_ls_aCrit As Linear = Nothing
    Private m_ucrit_ls_aCrit As Linear = Nothing
    Private m_VRdc As Pointload = Nothing
    Private m_VRdcAddDeltaVEd As Pointload = Nothing
    Private m_VRdmax As Pointload = Nothing
    Private m_CRdc As Double
    Private m_CRdc_VRdMax As Double
    Private m_ACrit As Surface = Nothing

#End Region

    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultETA(Of PerimeterType))
        ' The service comes from the global ApplicationServices instance, not from the
        ' serviceContainer argument.
        MeasurementService = DirectCast(ApplicationServices.GetInstance(), IServiceProvider).GetService(Of AppMeasureUnit)()

        ' Checked before any member is read, so a missing source fails with ArgumentNullException
        ' and not a NullReferenceException.
        If perimeter Is Nothing Then
            Throw New ArgumentNullException("perimeter")
        End If
        ' Both stresses are taken as N/mm², so the kernel must deliver them in that unit or every
        ' converted reading is off by the unit ratio.
        m_vmin_m2 = Distributedload.Create(perimeter.vmin_m2, Distributedload.N_mm2)
        m_vRdc1_m2 = Distributedload.Create(perimeter.vRdc1_m2, Distributedload.N_mm2)
        ' Lengths are tagged as mm. For example, 1500 mm reads back as 1.5 when MainLinearUnit is
        ' metres.
        m_ls_aCrit = Linear.Create(perimeter.ls_ACrit, Linear.mm)
        m_ucrit_ls_aCrit = Linear.Create(perimeter.ucrit_ls_ACrit, Linear.mm)
        ' Forces are tagged as N. For example, 250000 N reads back as 250 when PointloadUnit is
        ' kN.
        m_VRdc = Pointload.Create(perimeter.VRdc, Pointload.N)
        m_VRdcAddDeltaVEd = Pointload.Create(perimeter.VRdcAddDeltaVEd, Pointload.N)
        m_VRdmax = Pointload.Create(perimeter.VRdmax, Pointload.N)
        m_perimeterType = perimeter.PerimeterType
        m_perimeterType_Acrit = perimeter.PerimeterType_Acrit
        m_u0 = Linear.Create(perimeter.u0, Linear.mm)
        m_u1 = Linear.Create(perimeter.u1, Linear.mm)
        ' The factors and the perimeter types are stored as they come, so no unit conversion ever
        ' applies to them.
        m_vmin_Factor = perimeter.vmin_Factor
        m_CRdc = perimeter.CRdc
        m_CRdc_VRdMax = perimeter.CRdc_VRdMax
        ' The area is tagged as mm², and the ACrit getter converts it with
        ' SoilPressureSurfaceUnit. For example, 1000000 mm² reads back as 1 in square metres.
        m_ACrit = Surface.Create(perimeter.ACrit, Surface.mm2)
    End Sub

#Region "Properties"
    Protected Property MeasurementService As AppMeasureUnit
        Get
            ' Lazy lookup. It covers both a fresh instance and a deserialized one whose
            ' non-serialized field came back as Nothing.
            If m_measurementService Is Nothing Then m_measurementService = DirectCast(ApplicationServices.GetInstance(), IServiceProvider).GetService(Of AppMeasureUnit)()
            Return m_measurementService
        End Get
        Private Set(value As AppMeasureUnit)
            ' The setter is private, so only this class can replace the service.
            m_measurementService = value
        End Set
    End Property

    ''' <summary>
    ''' Minimum design shear stress
    ''' </summary>
    Public ReadOnly Property vmin_m2 As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vmin_m2
        Get
            ' Conversion runs on every read rather than at construction, so the stored value
            ' always stays in its source unit.
            Return m_vmin_m2.Value(MeasurementService.DistributedloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' Factor [-]
    ''' </summary>
    Public ReadOnly Property vmin_Factor As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vmin_Factor
        Get
            Return m_vmin_Factor
        End Get
    End Property

    ''' <summary>
    ''' Design shear stress
    ''' </summary>
    Public ReadOnly Property vRdc1_m2 As Double Implements IInnerPerimeterResultETA(Of PerimeterType).vRdc1_m2
        Get
            Return m_vRdc1_m2.Value(MeasurementService.DistributedloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' Location of the ACrit perimeter
    ''' </summary>
    Public ReadOnly Property ls_ACrit As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ls_ACrit
        Get
            ' ls_ACrit, u0, ucrit_ls_ACrit and u1 all convert with MainLinearUnit, so their
            ' readings can be compared directly.
            Return m_ls_aCrit.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Course of basic control perimeter
    ''' </summary>
    Public ReadOnly Property u0 As Double Implements IInnerPerimeterResultETA(Of PerimeterType).u0
        Get
            Return m_u0.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    ''' <summary>
    ''' Perimeter for shear resistence V_Rdct
    ''' </summary>
    Public ReadOnly Property ucrit_ls_ACrit As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ucrit_ls_ACrit
        Get
            Return m_ucrit_ls_aCrit.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property


    ''' <summary>
    ''' Course of enlarged perimeter
    ''' </summary>
    Public ReadOnly Property u1 As Double Implements IInnerPerimeterResultETA(Of PerimeterType).u1
        Get
            Return m_u1.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property


    ''' <summary>
    ''' shear resistance
    ''' </summary>
    Public ReadOnly Property VRdc As Double Implements IInnerPerimeterResultETA(Of PerimeterType).VRdc
        Get
            ' VRdc, VRdcAddDeltaVEd and VRdmax share PointloadUnit, so a resistance can be checked
            ' against VRdmax without further conversion.
            Return m_VRdc.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' shear resistance for inner perimeters
    ''' </summary>
    Public ReadOnly Property VRdcAddDeltaVEd As Double Implements IInnerPerimeterResultETA(Of PerimeterType).VRdcAddDeltaVEd
        Get
            Return m_VRdcAddDeltaVEd.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' limit for shear resistance for inner perimeters
    ''' </summary>
    Public ReadOnly Property VRdmax As Double Implements IInnerPerimeterResultETA(Of PerimeterType).VRdmax
        Get
            Return m_VRdmax.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Perimeter Type
    ''' </summary>
    Public ReadOnly Property PerimeterType As PerimeterType Implements IInnerPerimeterResultETA(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' CRd,c resistance factor for shear
    ''' </summary>
    Public ReadOnly Property CRdc As Double Implements IInnerPerimeterResultETA(Of PerimeterType).CRdc
        Get
            Return m_CRdc
        End Get
    End Property

    ''' <summary>
    ''' CRd,c resistance factor for shear at VRd,max
    ''' </summary>
    Public ReadOnly Property CRdc_VRdMax As Double Implements IInnerPerimeterResultETA(Of PerimeterType).CRdc_VRdMax
        Get
            Return m_CRdc_VRdMax
        End Get
    End Property

    ''' <summary>
    ''' A_ACrit
    ''' </summary>
    Public ReadOnly Property ACrit As Double Implements IInnerPerimeterResultETA(Of PerimeterType).ACrit
        Get
            ' The area uses SoilPressureSurfaceUnit rather than a general surface unit, so it
            ' follows that display setting.
            Return m_ACrit.Value(MeasurementService.SoilPressureSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' Perimeter Type A_ACrit
    ''' </summary>
    Public ReadOnly Property PerimeterType_Acrit As PerimeterType Implements IInnerPerimeterResultETA(Of PerimeterType).PerimeterType_Acrit
        Get
            ' Returned as copied from the source; it can differ from PerimeterType.
            Return m_perimeterType_Acrit
        End Get
    End Property

#End Region

End Class
