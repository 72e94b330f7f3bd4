' Holds a snapshot of one side's result, copied value by value from a kernel IEC2ResultHDBSValues
' in the constructor. Forces, areas and lengths are wrapped as measurement objects tagged as
' newtons, square millimetres or millimetres, and most getters convert them to the unit
' MeasurementService currently prescribes. Coefficients, flags, counts and text are copied as
' plain values and returned unchanged. Nothing is recalculated or changed after construction.
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Public Class EC2CalculationResultHDBSValues
    Inherits CalculationResultBase
    Implements IEC2ResultHDBSValues

    Private m_kg As Double
    Private m_kv As Double
    Private m_kd As Double
    Private m_kc As Double
    ''' <summary>
    ''' fcd and TauCd are plain doubles without a unit, so the kernel's numbers are returned exactly
    ''' as given.
    ''' </summary>
    Private m_taucd As Double = 0.0R
    Private m_fcd As Double = 0.0R
    ''' <summary>
    ''' Force fields keep a Pointload rather than a number, so the getters can report them in the
    ''' configured force unit.
    ''' </summary>
    Private m_VEdc As Pointload = Nothing
    Private m_VEdmax As Pointload = Nothing
    Private m_Vda As Pointload = Nothing
    Private m_VRdc As Pointload = Nothing
    Private m_VRdc_max As Pointload = Nothing
    Private m_VRds As Pointload = Nothing
    ''' <summary>
    ''' The description text and its count both come straight from the kernel, and this class does
    ''' not check that the count matches the text.
    ''' </summary>
    Private m_SumElements As String
    Private m_SumElementsCount As Integer
    Private m_AsVd As Surface = Nothing
    Private m_sa As Linear = Nothing
    Private m_sb As Linear = Nothing
    Private m_IsReinforcementNessessary As Boolean
    Private m_IsShearReinforcementRequiredOutsideOfTheArea As Boolean
    Private m_a_sw_prov As Surface = Nothing
    Private m_z As Linear = Nothing
    Private m_cotTheta As Double
    Private m_cotThetaHDBS As Double
    Private m_c As Double
    Private m_CRdc As Double
    Private m_k As Double
    Private m_v1 As Double
    Private m_v2 As Double
    Private m_VRdcc As Pointload = Nothing
    Private m_a_sw_req As Surface = Nothing
    Private m_min_As_sw_m2 As Surface = Nothing
    Private m_req_As_sw_m2 As Surface = Nothing

    ''' <summary>
    ''' Sets up only the base, so every field keeps its declared default; values are filled in only
    ''' by the kernel overload below.
    ''' </summary>
    Protected Sub New(ByVal serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' Reads every kernel value once. Only numbers, flags and a string are taken, so later changes
    ''' to the kernel object are not seen here.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As IApplicationService,
                   ByVal kernel As IEC2ResultHDBSValues)
        MyBase.New(serviceContainer)

        ' Unlike the two-sided wrapper, a single side simply takes over the kernel's error ID.
        m_ErrorID = kernel.ErrorID

        m_taucd = kernel.TauCd
        m_fcd = kernel.fcd
        ' Kernel forces are taken as newtons. For example, a kernel VEdc of 250000 is stored as
        ' 250000 N and reads back as 250 if PointloadUnit is kilonewtons.
        m_VEdc = Pointload.Create(kernel.VEdc, Pointload.N)
        m_VEdmax = Pointload.Create(kernel.VEdmax, Pointload.N)
        m_Vda = Pointload.Create(kernel.Vda, Pointload.N)
        m_VRdc = Pointload.Create(kernel.VRdc, Pointload.N)
        m_VRdc_max = Pointload.Create(kernel.VRdc_max, Pointload.N)
        m_VRds = Pointload.Create(kernel.VRds, Pointload.N)
        m_SumElements = kernel.SumElements
        m_SumElementsCount = kernel.SumElementsCount
        ' Area values, including the two _m2 values, are taken as square millimetres.
        m_AsVd = Surface.Create(kernel.AsVd, Surface.mm2)
        m_min_As_sw_m2 = Surface.Create(kernel.min_As_sw_m2, Surface.mm2)
        m_req_As_sw_m2 = Surface.Create(kernel.req_As_sw_m2, Surface.mm2)
        ' Distances sa and sb, and z below, are taken as millimetres.
        m_sa = Linear.Create(kernel.sa, Linear.mm)
        m_sb = Linear.Create(kernel.sb, Linear.mm)
        ' Decision flags are copied as the kernel computed them; nothing here derives them from
        ' the forces.
        m_IsReinforcementNessessary = kernel.IsReinforcementNessessary
        m_IsShearReinforcementRequiredOutsideOfTheArea = kernel.IsShearReinforcementRequiredOutsideOfTheArea
        m_a_sw_prov = Surface.Create(kernel.a_sw_prov, Surface.mm2)
        m_a_sw_req = Surface.Create(kernel.a_sw_req, Surface.mm2)
        m_z = Linear.Create(kernel.z, Linear.mm)
        ' Cotangents and coefficients carry no unit and are stored as given.
        m_cotTheta = kernel.cotTheta
        m_cotThetaHDBS = kernel.cotThetaHDBS
        m_c = kernel.c
        m_CRdc = kernel.CRdc
        m_k = kernel.k
        m_v1 = kernel.V1
        m_v2 = kernel.V2
        m_VRdcc = Pointload.Create(kernel.VRdcc, Pointload.N)
    End Sub

    ''' <summary>
    ''' Bemessungswert der Betondruckfestigkeit.
    ''' </summary>
    ''' <value>Bemessungswert der Betondruckfestigkeit.</value>
    ''' <returns>Bemessungswert der Betondruckfestigkeit.</returns>
    Public ReadOnly Property fcd As Double Implements IEC2ResultHDBSValues.fcd
        Get
            Return m_fcd
        End Get
    End Property

    ''' <summary>
    ''' Returned without any unit conversion, like fcd.
    ''' </summary>
    Public ReadOnly Property TauCd As Double Implements IEC2ResultHDBSValues.TauCd
        Get
            Return m_taucd
        End Get
    End Property

    ''' <summary>
    ''' Bemessungswert der auf den Schubquerschnitt am Ort der Einzellast bezüglichen angreifenden Querkraft.
    ''' </summary>
    ''' <value>VEd</value>
    ''' <returns>VEd</returns>
    Public ReadOnly Property VEdc As Double Implements IEC2ResultHDBSValues.VEdc
        Get
            ' Converted at read time, so changing MeasurementService.PointloadUnit after
            ' construction changes the reported number but not the stored force.
            Return m_VEdc.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Maximaler Bemessungswert der auftretenden Querkraft.
    ''' </summary>
    ''' <value>VEmax</value>
    ''' <returns>VEmax</returns>
    Public ReadOnly Property VEdmax As Double Implements IEC2ResultHDBSValues.VEdmax
        Get
            Return m_VEdmax.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Bemessungswert der auf der Aufnahmebreite b des untersuchten Balkenquerschnittes wirkenden Bauwerksquerkraft.
    ''' </summary>
    ''' <value>VEda</value>
    ''' <returns>VEda</returns>
    Public ReadOnly Property Vda As Double Implements IEC2ResultHDBSValues.Vda
        Get
            Return m_Vda.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Bemessungswert des Schubwiderstandes eines bezogen auf die Achse der Einzellast maßgebenden Balkenelementes ohne Schubbewehrung.
    ''' </summary>
    ''' <value>VRd</value>
    ''' <returns>VRd</returns>
    Public ReadOnly Property VRdc As Double Implements IEC2ResultHDBSValues.VRdc
        Get
            Return m_VRdc.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Maximaler Bemessungswert des Schubwiderstands eines Querschnitts ohne Schubbewehrung.
    ''' </summary>
    ''' <value>VRdmax</value>
    ''' <returns>VRdmax</returns>
    Public ReadOnly Property VRdc_max As Double Implements IEC2ResultHDBSValues.VRdc_max
        Get
            Return m_VRdc_max.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Read in the configured force unit, the same way as VEdc.
    ''' </summary>
    Public ReadOnly Property VRds As Double Implements IEC2ResultHDBSValues.VRds
        Get
            Return m_VRds.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Zeichenkette, die beschreibt, welche Elemente welchen Anteil der Auflagerkraft beitragen.
    ''' </summary>
    ''' <value>String Elemente</value>
    ''' <returns>String Elemente</returns>
    Public ReadOnly Property SumElements As String Implements IEC2ResultHDBSValues.SumElements
        Get
            Return m_SumElements
        End Get
    End Property

    ''' <summary>
    ''' Number of contributing elements, kept separately from the SumElements text.
    ''' </summary>
    Public ReadOnly Property SumElementsCount As Integer Implements IEC2ResultHDBSValues.SumElementsCount
        Get
            Return m_SumElementsCount
        End Get
    End Property

    ''' <summary>
    ''' Erforderliche Bewehrung zur Übertragung der Kraft VEd.
    ''' </summary>
    ''' <value>AsVd</value>
    ''' <returns>AsVd</returns>
    Public ReadOnly Property AsVd As Double Implements IEC2ResultHDBSValues.AsVd
        Get
            ' Areas use AsSurfaceUnit; for example, a stored 314 mm² reads as 3.14 when that unit
            ' is cm².
            Return m_AsVd.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' Abstand zum vorderen Bemessungsabschnitt.
    ''' </summary>
    ''' <value>sa</value>
    ''' <returns>sa</returns>
    Public ReadOnly Property sa As Double Implements IResultHDBSValues.sa
        Get
            ' sa and sb implement the general IResultHDBSValues members and are reported in
            ' MainLinearUnit.
            Return m_sa.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Abstand zum hinteren Bemessungsabschnitt.
    ''' </summary>
    ''' <value>sb</value>
    ''' <returns>sb</returns>
    Public ReadOnly Property sb As Double Implements IResultHDBSValues.sb
        Get
            Return m_sb.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property IsReinforcementNessessary As Boolean Implements IEC2ResultHDBSValues.IsReinforcementNessessary
        Get
            Return m_IsReinforcementNessessary
        End Get
    End Property

    Public ReadOnly Property IsShearReinforcementRequiredOutsideOfTheArea As Boolean Implements IEC2ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea
        Get
            Return m_IsShearReinforcementRequiredOutsideOfTheArea
        End Get
    End Property

    ''' <summary>
    ''' Provided and required areas use the same AsSurfaceUnit conversion as AsVd.
    ''' </summary>
    Public ReadOnly Property a_sw_prov As Double Implements IEC2ResultHDBSValues.a_sw_prov
        Get
            Return m_a_sw_prov.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property a_sw_req As Double Implements IEC2ResultHDBSValues.a_sw_req
        Get
            Return m_a_sw_req.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property

    ''' <summary>
    ''' Innerer Hebelarm eines Stahlbeton- oder Spannbetonquerschnitts.
    ''' </summary>
    ''' <value>z</value>
    ''' <returns>z</returns>
    Public ReadOnly Property z As Double Implements IEC2ResultHDBSValues.z
        Get
            ' Converted from the stored millimetres to MainLinearUnit.
            Return m_z.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Two separate cotangent values are kept, cotTheta and cotThetaHDBS, and both are copied
    ''' unchanged from the kernel.
    ''' </summary>
    Public ReadOnly Property cotTheta As Double Implements IEC2ResultHDBSValues.cotTheta
        Get
            Return m_cotTheta
        End Get
    End Property

    Public ReadOnly Property cotThetaHDBS As Double Implements IEC2ResultHDBSValues.cotThetaHDBS
        Get
            Return m_cotThetaHDBS
        End Get
    End Property

    ''' <summary>
    ''' The coefficients c, CRdc, k, V1 and V2 are dimensionless copies, and no unit service is
    ''' involved.
    ''' </summary>
    Public ReadOnly Property c As Double Implements IEC2ResultHDBSValues.c
        Get
            Return m_c
        End Get
    End Property

    Public ReadOnly Property CRdc As Double Implements IEC2ResultHDBSValues.CRdc
        Get
            Return m_CRdc
        End Get
    End Property

    Public ReadOnly Property k As Double Implements IEC2ResultHDBSValues.k
        Get
            Return m_k
        End Get
    End Property

    Public ReadOnly Property V1 As Double Implements IEC2ResultHDBSValues.V1
        Get
            Return m_v1
        End Get
    End Property

    Public ReadOnly Property V2 As Double Implements IEC2ResultHDBSValues.V2
        Get
            Return m_v2
        End Get
    End Property

    ''' <summary>
    ''' VRdcc is read in PointloadUnit like the other forces.
    ''' </summary>
    Public ReadOnly Property VRdcc As Double Implements IEC2ResultHDBSValues.VRdcc
        Get
            Return m_VRdcc.Value(MeasurementService.PointloadUnit)
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other areas, this one is always returned in square millimetres, whatever
    ''' AsSurfaceUnit is set to, so callers must not convert it again as if it were in the display
    ''' unit.
    ''' </summary>
    Public ReadOnly Property min_As_sw_m2 As Double Implements IEC2ResultHDBSValues.min_As_sw_m2
        Get
            Return m_min_As_sw_m2.Value(Surface.mm2)
        End Get
    End Property

    ''' <summary>
    ''' Also fixed to square millimetres, independent of the display unit.
    ''' </summary>
    Public ReadOnly Property req_As_sw_m2 As Double Implements IEC2ResultHDBSValues.req_As_sw_m2
        Get
            Return m_req_As_sw_m2.Value(Surface.mm2)
        End Get
    End Property

End Class
