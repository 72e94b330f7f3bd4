' Holds an SIA 262:2013 result for the HDBS left and right sides, built from a computing kernel
' that offers the same interfaces. SIA262_2013CalculationResultHDBS splits the kernel into two
' SIA262_2013CalculationResultHDBSValues objects, one per side, and reports the larger error code
' of the two. Each values object copies the kernel's numbers once in its constructor: forces are
' stored as Pointload in newtons, areas as Surface in mm², lengths as Linear in mm, and factors
' and flags as plain values. Getters then convert most quantities into the units chosen in the
' measurement service.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Public Class SIA262_2013CalculationResultHDBS
    Inherits CalculationResultBase
    Implements ISIA262_2013ResultHDBS

    Dim m_left As SIA262_2013CalculationResultHDBSValues
    Dim m_right As SIA262_2013CalculationResultHDBSValues

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal kernel As ISIA262_2013ResultHDBS)
        MyBase.New(serviceContainer)

        ' The combined error is the larger of the two side IDs, so with Left 0 and Right 2 the
        ' whole result reports 2; a Nothing kernel or side throws NullReferenceException here.
        m_ErrorID = Math.Max(kernel.Left.ErrorID, kernel.Right.ErrorID)
        ' Both sides get the same service container, so they convert with the same unit settings.
        m_left = New SIA262_2013CalculationResultHDBSValues(serviceContainer, kernel.Left)
        m_right = New SIA262_2013CalculationResultHDBSValues(serviceContainer, kernel.Right)
    End Sub

    Public ReadOnly Property Left As ISIA262_2013ResultHDBSValues Implements ISIA262_2013ResultHDBS.Left
        Get
            Return m_left
        End Get
    End Property
    Public ReadOnly Property Right As ISIA262_2013ResultHDBSValues Implements ISIA262_2013ResultHDBS.Right
        Get
            Return m_right
        End Get
    End Property

    ''' <summary>
    ''' Implements IResultHDBS.Left privately, returning the same object as Left, so callers that
    ''' see only the base interface read the same side values.
    ''' </summary>
    Private ReadOnly Property IResultHDBS_Left As IResultHDBSValues Implements IResultHDBS.Left
        Get
            Return m_left
        End Get
    End Property

    Private ReadOnly Property IResultHDBS_Right As IResultHDBSValues Implements IResultHDBS.Right
        Get
            Return m_right
        End Get
    End Property

End Class

''' <summary>
''' Values for one side of the HDBS result; the wrapper above creates one for Left and one for
''' Right.
''' </summary>
Public Class SIA262_2013CalculationResultHDBSValues
    Inherits CalculationResultBase
    Implements ISIA262_2013ResultHDBSValues


    Dim m_kg As Double
    Dim m_Epsilon_v As Double
    Dim m_kd As Double
    Dim m_kc As Double
    Dim m_taucd As Double = 0.0#
    Dim m_fcd As Double = 0.0#
    Dim m_Vd As Pointload = Nothing
    Dim m_Vda As Pointload = Nothing
    Dim m_VRdc As Pointload = Nothing
    Dim m_VRdc_max As Pointload = Nothing
    Dim m_VRds As Pointload = Nothing
    Dim m_SumElements As String
    Dim m_SumElementsCount As Integer
    Dim m_AsVd As Surface = Nothing
    Dim m_sa As Linear = Nothing
    Dim m_sb As Linear = Nothing
    Dim m_IsReinforcementNessessary As Boolean
    Dim m_IsShearReinforcementRequiredOutsideOfTheArea As Boolean
    Dim m_a_sw_prov As Surface = Nothing
    Dim m_z As Linear = Nothing
    Dim m_min_As_sw_m2 As Surface = Nothing
    Dim m_req_As_sw_m2 As Surface = Nothing


    ''' <summary>
    ''' Leaves every field at its default: the factors read 0, the flags False, SumElements and the
    ''' measurement fields Nothing, and m_ErrorID is not set here.
    ''' </summary>
    Protected Sub New(ByVal serviceContainer As IApplicationService)
        MyBase.New(serviceContainer)
    End Sub

    Public Sub New(ByVal serviceContainer As IApplicationService, ByVal kernel As ISIA262_2013ResultHDBSValues)
        MyBase.New(serviceContainer)

        ' The side's own error ID; the wrapper compares the Left and Right IDs to pick the overall
        ' one.
        m_ErrorID = kernel.ErrorID
        m_kg = kernel.kg
        m_Epsilon_v = kernel.Epsilon_v
        m_kd = kernel.kd
        m_kc = kernel.kc
        m_taucd = kernel.TauCd
        m_fcd = kernel.fcd
        ' Kernel forces are taken as newtons; a Vd of 120000 is stored as 120000 N and reads back
        ' as 120 if the point-load unit is kN.
        m_Vd = Pointload.Create(kernel.Vd, Pointload.N)
        m_Vda = Pointload.Create(kernel.Vda, Pointload.N)
        m_VRdc = Pointload.Create(kernel.VRdc, Pointload.N)
        m_VRdc_max = Pointload.Create(kernel.VRdc_max, Pointload.N)
        m_VRds = Pointload.Create(kernel.VRds, Pointload.N)
        ' The string and its count are passed through as given by the kernel; nothing here checks
        ' that they agree.
        m_SumElements = kernel.SumElements
        m_SumElementsCount = kernel.SumElementsCount
        ' Reinforcement areas are taken as mm², and the lengths sa, sb and z as mm.
        m_AsVd = Surface.Create(kernel.AsVd, Surface.mm2)
        m_min_As_sw_m2 = Surface.Create(kernel.min_As_sw_m2, Surface.mm2)
        m_req_As_sw_m2 = Surface.Create(kernel.req_As_sw_m2, Surface.mm2)
        m_sa = Linear.Create(kernel.sa, Linear.mm)
        m_sb = Linear.Create(kernel.sb, Linear.mm)
        m_IsReinforcementNessessary = kernel.IsReinforcementNessessary
        m_IsShearReinforcementRequiredOutsideOfTheArea = kernel.IsShearReinforcementRequiredOutsideOfTheArea
        m_a_sw_prov = Surface.Create(kernel.a_sw_prov, Surface.mm2)
        m_z = Linear.Create(kernel.z, Linear.mm)
    End Sub


    ''' <summary>
    ''' The factors kc, kd, kg, Epsilon_v, fcd and TauCd are returned exactly as copied, with no
    ''' unit conversion.
    ''' </summary>
    Public ReadOnly Property kc As Double Implements ISIA262_2013ResultHDBSValues.kc
        Get
            Return m_kc
        End Get
    End Property

    Public ReadOnly Property kd As Double Implements ISIA262_2013ResultHDBSValues.kd
        Get
            Return m_kd
        End Get
    End Property

    Public ReadOnly Property kg As Double Implements ISIA262_2013ResultHDBSValues.kg
        Get
            Return m_kg
        End Get
    End Property

    Public ReadOnly Property Epsilon_v As Double Implements ISIA262_2013ResultHDBSValues.Epsilon_v
        Get
            Return m_Epsilon_v
        End Get
    End Property
    Public ReadOnly Property fcd As Double Implements ISIA262_2013ResultHDBSValues.fcd
        Get
            Return m_fcd
        End Get
    End Property
    Public ReadOnly Property TauCd As Double Implements ISIA262_2013ResultHDBSValues.TauCd
        Get
            Return m_taucd
        End Get
    End Property
    ''' <summary>
    ''' Converted into the user's point-load unit at each read.
    ''' </summary>
    Public ReadOnly Property Vd As Double Implements ISIA262_2013ResultHDBSValues.Vd
        Get
            Return m_Vd.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Public ReadOnly Property Vda As Double Implements ISIA262_2013ResultHDBSValues.Vda
        Get
            Return m_Vda.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Public ReadOnly Property VRdc As Double Implements ISIA262_2013ResultHDBSValues.VRdc
        Get
            Return m_VRdc.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Public ReadOnly Property VRdc_max As Double Implements ISIA262_2013ResultHDBSValues.VRdc_max
        Get
            Return m_VRdc_max.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Public ReadOnly Property VRds As Double Implements ISIA262_2013ResultHDBSValues.VRds
        Get
            Return m_VRds.Value(MeasurementService.PointloadUnit)
        End Get
    End Property
    Public ReadOnly Property SumElements As String Implements ISIA262_2013ResultHDBSValues.SumElements
        Get
            Return m_SumElements
        End Get
    End Property
    Public ReadOnly Property SumElementsCount As Integer Implements ISIA262_2013ResultHDBSValues.SumElementsCount
        Get
            Return m_SumElementsCount
        End Get
    End Property
    ''' <summary>
    ''' Always reported in mm², not in the user's area unit as a_sw_prov is; a stored 1500 mm² reads
    ''' back as 1500 whatever the setting.
    ''' </summary>
    Public ReadOnly Property AsVd As Double Implements ISIA262_2013ResultHDBSValues.AsVd
        Get
            Return m_AsVd.Value(Surface.mm2)
        End Get
    End Property
    Public ReadOnly Property sa As Double Implements ISIA262_2013ResultHDBSValues.sa
        Get
            Return m_sa.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property sb As Double Implements ISIA262_2013ResultHDBSValues.sb
        Get
            Return m_sb.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property IsReinforcementNessessary As Boolean Implements ISIA262_2013ResultHDBSValues.IsReinforcementNessessary
        Get
            Return m_IsReinforcementNessessary
        End Get
    End Property
    Public ReadOnly Property IsShearReinforcementRequiredOutsideOfTheArea As Boolean Implements ISIA262_2013ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea
        Get
            Return m_IsShearReinforcementRequiredOutsideOfTheArea
        End Get
    End Property
    ''' <summary>
    ''' Converted into the user's reinforcement area unit, AsSurfaceUnit, at each read.
    ''' </summary>
    Public ReadOnly Property a_sw_prov As Double Implements ISIA262_2013ResultHDBSValues.a_sw_prov
        Get
            Return m_a_sw_prov.Value(MeasurementService.AsSurfaceUnit)
        End Get
    End Property

    Public ReadOnly Property z As Double Implements ISIA262_2013ResultHDBSValues.z
        Get
            Return m_z.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    ''' <summary>
    ''' Fixed to mm² like AsVd, for both the minimum and the required area values.
    ''' </summary>
    Public ReadOnly Property min_As_sw_m2 As Double Implements ISIA262_2013ResultHDBSValues.min_As_sw_m2
        Get
            Return m_min_As_sw_m2.Value(Surface.mm2)
        End Get
    End Property

    Public ReadOnly Property req_As_sw_m2 As Double Implements ISIA262_2013ResultHDBSValues.req_As_sw_m2
        Get
            Return m_req_As_sw_m2.Value(Surface.mm2)
        End Get
    End Property


End Class
