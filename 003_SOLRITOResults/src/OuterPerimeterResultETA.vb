Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Project
Imports SellaVia.Measurement

''' <summary>
''' Stores the kernel's outer-perimeter results as quantities with units. The MeasurementService
''' used by the getters is provided by CalculationResultBase.
''' </summary>
<Serializable>
Public NotInheritable Class OuterPerimeterResultETA
    Inherits CalculationResultBase
    Implements IOuterPerimeterResultETA(Of PerimeterType)

    ''' <summary>
    ''' Maximale Länge des Aussenumfangs nutzbar
    ''' </summary>
    Private m_lsAvailable As Linear = Nothing

    ''' <summary>
    ''' Erforderliche Länge des Aussenumfangs
    ''' </summary>
    Private m_lsReq As Linear = Nothing

    ''' <summary>
    ''' Course of outer perimeter - only required to be filled in if construction with local shear reinforcement is selected
    ''' </summary>
    Private m_uAvailable As Linear = Nothing

    ''' <summary>
    ''' Course of outer perimeter
    ''' </summary>
    Private m_uReq As Linear = Nothing

    ''' <summary>
    ''' Einwirkende Querkraftintensität Aussenumfang - nur auszufüllen, wenn Bauweise mit örtlicher Schubbewehrung gewählt wird
    ''' </summary>
    Private m_vEdM As Lineload = Nothing

    ''' <summary>
    ''' Widerstandsfähige Querkraftintensität Aussenumfang - nur auszufüllen, wenn Bauweise mit örtlicher Schubbewehrung gewählt wird
    ''' </summary>
    Private m_vRdCtM As Lineload = Nothing

    ''' <summary>
    ''' Perimeter Type
    ''' </summary>
    Private m_perimeterType As PerimeterType = Nothing

    ''' <summary>
    ''' Perimeter Type A_ACrit 
    ''' </summary>
    Private m_perimeterType_Acrit As PerimeterType = Nothing

    ''' <summary>
    ''' CRd,c resistance factor for shear
    ''' </summary>
    Private m_CRdc_a As Double

    ''' <summary>
    ''' Shear stress at the outer perimeter, kept in N/mm2.
    ''' </summary>
    Private m_vRdc_a_m2 As Distributedload = Nothing

    ''' <summary>
    ''' Minimum design shear stress
    ''' </summary>
    Private m_vmin_a_m2 As Distributedload = Nothing
    ''' <summary>
    ''' shear resistance
    ''' </summary>
    Private m_VRdc_a As Pointload = Nothing

    ''' <summary>
    ''' Area, kept in mm2.
    ''' </summary>
    Private m_ACrit_lsw As Surface = Nothing

    ''' <summary>
    ''' Force, kept in N.
    ''' </summary>
    Private m_VRdc_aAddDeltaVEd As Pointload = Nothing

    ''' <summary>
    ''' Plain flag with no unit, taken over unchanged.
    ''' </summary>
    Private m_UseBottomPlateWithBETA_red As Boolean

    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IOuterPerimeterResultETA(Of PerimeterType))
        ' The base constructor runs first, so the unit service is available to the getters.
        MyBase.New(serviceContainer)

        ' A Nothing perimeter throws after the base constructor has run but before any field
        ' here is set.
        If perimeter Is Nothing Then
            Throw New ArgumentNullException("perimeter")
        End If
        ' Kernel stresses are in N/mm2. For example, 0.5 N/mm2 is read back as 500 when kN/m2
        ' is selected.
        m_vmin_a_m2 = Distributedload.Create(perimeter.vmin_a_m2, Distributedload.N_mm2)
        m_vRdc_a_m2 = Distributedload.Create(perimeter.vRdc_a_m2, Distributedload.N_mm2)
        ' Kernel lengths and perimeter courses are in mm.
        m_lsAvailable = Linear.Create(perimeter.LsAvailable, Linear.mm)
        m_lsReq = Linear.Create(perimeter.LsReq, Linear.mm)
        m_uAvailable = Linear.Create(perimeter.UAvailable, Linear.mm)
        m_uReq = Linear.Create(perimeter.UReq, Linear.mm)
        ' Line loads arrive in kN/m, unlike the forces, which are in N. For example, 120 kN/m
        ' equals 120 N/mm.
        m_vEdM = Lineload.Create(perimeter.VEdM, Lineload.kN_m)
        m_vRdCtM = Lineload.Create(perimeter.VRdCtM, Lineload.kN_m)
        ' Perimeter types and the resistance factor are taken over without conversion.
        m_perimeterType = perimeter.PerimeterType
        m_perimeterType_Acrit = perimeter.PerimeterType_Acrit
        m_CRdc_a = perimeter.CRdc_a
        ' Kernel forces are in N. For example, 180000 N is read back as 180 when kN is
        ' selected.
        m_VRdc_a = Pointload.Create(perimeter.VRdc_a, Pointload.N)
        m_VRdc_aAddDeltaVEd = Pointload.Create(perimeter.VRdc_aAddDeltaVEd, Pointload.N)
        ' The kernel area is in mm2.
        m_ACrit_lsw = Surface.Create(perimeter.Acrit_lsw, Surface.mm2)
        m_UseBottomPlateWithBETA_red = perimeter.UseBottomPlateWithBETA_red
    End Sub

    ''' <summary>
    ''' Maximale Länge des Aussenumfangs nutzbar
    ''' </summary>
    Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultETA(Of PerimeterType).LsAvailable
        Get
            ' All outer-perimeter lengths use MainLinearUnit, and the unit is looked up on
            ' every read.
            Return m_lsAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Erforderliche Länge des Aussenumfangs
    ''' </summary>
    Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultETA(Of PerimeterType).LsReq
        Get
            Return m_lsReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Course of outer perimeter - only required to be filled in if construction with local shear reinforcement is selected
    ''' </summary>
    Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultETA(Of PerimeterType).UAvailable
        Get
            Return m_uAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Course of outer perimeter
    ''' </summary>
    Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultETA(Of PerimeterType).UReq
        Get
            Return m_uReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Einwirkende Querkraftintensität Aussenumfang - nur auszufüllen, wenn Bauweise mit örtlicher Schubbewehrung gewählt wird
    ''' </summary>
    Public ReadOnly Property VEdM As Double Implements IOuterPerimeterResultETA(Of PerimeterType).VEdM
        Get
            ' Line loads are converted with LineloadUnit, not with PointloadUnit.
            Return m_vEdM.Value(MeasurementService.LineloadUnit)
        End Get
    End Property
    ''' <summary>
    ''' Widerstandsfähige Querkraftintensität Aussenumfang - nur auszufüllen, wenn Bauweise mit örtlicher Schubbewehrung gewählt wird
    ''' </summary>
    Public ReadOnly Property VRdCtM As Double Implements IOuterPerimeterResultETA(Of PerimeterType).VRdCtM
        Get
            Return m_vRdCtM.Value(MeasurementService.LineloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Perimeter Type
    ''' </summary>
    Public ReadOnly Property PerimeterType As PerimeterType Implements IOuterPerimeterResultETA(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' CRd,c resistance factor for shear
    ''' </summary>
    Public ReadOnly Property CRdc_a As Double Implements IOuterPerimeterResultETA(Of PerimeterType).CRdc_a
        Get
            Return m_CRdc_a
        End Get
    End Property

    ''' <summary>
    ''' The stress is converted with DistributedloadUnit on every read.
    ''' </summary>
    Public ReadOnly Property vmin_a_m2() As Double Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).vmin_a_m2

        Get
            Return m_vmin_a_m2.Value(MeasurementService.DistributedloadUnit)
        End Get
    End Property

    Public ReadOnly Property vRdc_a_m2() As Double Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).vRdc_a_m2

        Get
            Return m_vRdc_a_m2.Value(MeasurementService.DistributedloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Shear resistance
    ''' </summary>
    Public ReadOnly Property VRdc_a As Double Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).VRdc_a
        Get
            Return m_VRdc_a.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' A_ACritlsw
    ''' </summary>
    Public ReadOnly Property Acrit_lsw As Double Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).Acrit_lsw
        Get
            ' Read in SoilPressureSurfaceUnit, the same unit as the inner perimeter's ACrit.
            Return m_ACrit_lsw.Value(MeasurementService.SoilPressureSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' Shear resistance additive eccentricity
    ''' </summary>
    Public ReadOnly Property VRdc_aAddDeltaVEd As Double Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).VRdc_aAddDeltaVEd
        Get
            Return m_VRdc_aAddDeltaVEd.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Perimeter Type A_ACrit
    ''' </summary>
    Public ReadOnly Property PerimeterType_Acrit As PerimeterType Implements IOuterPerimeterResultETA(Of EnumDictionary.PerimeterType).PerimeterType_Acrit
        Get
            Return m_perimeterType_Acrit
        End Get
    End Property

    ''' <summary>
    ''' Returned as stored, with no unit involved.
    ''' </summary>
    Public ReadOnly Property UseBottomPlateWithBETA_red As Boolean Implements IOuterPerimeterResultETA(Of PerimeterType).UseBottomPlateWithBETA_red
        Get
            Return m_UseBottomPlateWithBETA_red
        End Get
    End Property
End Class
