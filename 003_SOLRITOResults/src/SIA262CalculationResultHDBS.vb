' Turns the raw output of an SIA 262 calculation kernel into result objects that report forces,
' areas and lengths in the application's configured units. SIA262CalculationResultHDBSValues
' copies one side's coefficients, flags, element summary and measured quantities. It stores forces
' in newtons, areas in mm² and lengths in mm. SIA262CalculationResultHDBS builds one such object
' for each side, Left and Right, and combines their error codes. All copying happens once in the
' constructors; the getters then convert each stored measurement to the requested unit when read.
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project

Public Class SIA262CalculationResultHDBSValues
	Inherits CalculationResultBase
	Implements SOLRITO.Contracts.ISIA262ResultHDBSValues

#Region "constructor"
	''' <summary>
	''' Only initialises the base. Every field keeps its default of zero, False, Nothing or empty,
	''' because none is assigned here.
	''' </summary>
	Protected Sub New(ByVal serviceContainer As Contracts.IApplicationService)
		MyBase.New(serviceContainer)
	End Sub

	''' <summary>
	''' The kernel must not be Nothing, because its members are read directly. Each value is copied
	''' once, so the result no longer depends on the kernel object afterwards.
	''' </summary>
	Public Sub New(ByVal serviceContainer As Contracts.IApplicationService, ByVal kernel As Contracts.ISIA262ResultHDBSValues)
		MyBase.New(serviceContainer)
		' m_ErrorID is not declared in this class. The kernel's error code is passed through
		' unchanged.
		m_ErrorID = kernel.ErrorID
		' The k coefficients, TauCd and fcd are kept as plain Doubles without a unit wrapper.
		' Their getters return exactly what the kernel supplied.
		m_kg = kernel.kg
		m_kv = kernel.kv
		m_kd = kernel.kd
		m_kc = kernel.kc
		m_taucd = kernel.TauCd
		m_fcd = kernel.fcd
		' Forces arrive in newtons and are wrapped so the getters can convert them. For example, a
		' Vd of 450000 is stored as 450000 N and returned in MeasurementService.PointloadUnit.
		m_Vd = SellaVia.Measurement.Pointload.Create(kernel.Vd, SellaVia.Measurement.Pointload.N)
		m_Vda = SellaVia.Measurement.Pointload.Create(kernel.Vda, SellaVia.Measurement.Pointload.N)
		m_VRdc = SellaVia.Measurement.Pointload.Create(kernel.VRdc, SellaVia.Measurement.Pointload.N)
		m_VRdc_max = SellaVia.Measurement.Pointload.Create(kernel.VRdc_max, SellaVia.Measurement.Pointload.N)
		m_VRds = SellaVia.Measurement.Pointload.Create(kernel.VRds, SellaVia.Measurement.Pointload.N)
		' The element text and its count are copied as given. The class does not derive either one
		' from the other.
		m_SumElements = kernel.SumElements
		m_SumElementsCount = kernel.SumElementsCount
		' AsVd and a_sw_prov are taken as mm², and sa, sb and z as mm.
		m_AsVd = SellaVia.Measurement.Surface.Create(kernel.AsVd, SellaVia.Measurement.Surface.mm2)
		m_sa = SellaVia.Measurement.Linear.Create(kernel.sa, SellaVia.Measurement.Linear.mm)
		m_sb = SellaVia.Measurement.Linear.Create(kernel.sb, SellaVia.Measurement.Linear.mm)
		m_IsReinforcementNessessary = kernel.IsReinforcementNessessary
		m_IsShearReinforcementRequiredOutsideOfTheArea = kernel.IsShearReinforcementRequiredOutsideOfTheArea
		m_a_sw_prov = SellaVia.Measurement.Surface.Create(kernel.a_sw_prov, SellaVia.Measurement.Surface.mm2)
		m_z = SellaVia.Measurement.Linear.Create(kernel.z, SellaVia.Measurement.Linear.mm)
	End Sub
#End Region

	Private m_kg As Double
	Public ReadOnly Property kg() As Double Implements Contracts.ISIA262ResultHDBSValues.kg
		Get
			Return m_kg
		End Get
	End Property
	Private m_kv As Double
	Public ReadOnly Property kv() As Double Implements Contracts.ISIA262ResultHDBSValues.kv
		Get
			Return m_kv
		End Get
	End Property
	Private m_kd As Double
	Public ReadOnly Property kd() As Double Implements Contracts.ISIA262ResultHDBSValues.kd
		Get
			Return m_kd
		End Get
	End Property
	Private m_kc As Double
	Public ReadOnly Property kc() As Double Implements Contracts.ISIA262ResultHDBSValues.kc
		Get
			Return m_kc
		End Get
	End Property

	Private m_taucd As Double = 0
	Private m_fcd As Double = 0
	Public ReadOnly Property fcd() As Double Implements Contracts.ISIA262ResultHDBSValues.fcd
		Get
			Return m_fcd
		End Get
	End Property
	Public ReadOnly Property TauCd() As Double Implements Contracts.ISIA262ResultHDBSValues.TauCd
		Get
			Return m_taucd
		End Get
	End Property

	Private m_Vd As SellaVia.Measurement.Pointload = Nothing
	Public ReadOnly Property Vd() As Double Implements Contracts.ISIA262ResultHDBSValues.Vd
		Get
			Return m_Vd.Value(MeasurementService.PointloadUnit)
		End Get
	End Property
	Private m_Vda As SellaVia.Measurement.Pointload = Nothing
	Public ReadOnly Property Vda() As Double Implements Contracts.ISIA262ResultHDBSValues.Vda
		Get
			Return m_Vda.Value(MeasurementService.PointloadUnit)
		End Get
	End Property
	Private m_VRdc As SellaVia.Measurement.Pointload = Nothing
	Public ReadOnly Property VRdc() As Double Implements Contracts.ISIA262ResultHDBSValues.VRdc
		Get
			Return m_VRdc.Value(MeasurementService.PointloadUnit)
		End Get
	End Property

	Private m_VRdc_max As SellaVia.Measurement.Pointload = Nothing
	Public ReadOnly Property VRdc_max() As Double Implements Contracts.ISIA262ResultHDBSValues.VRdc_max
		Get
			Return m_VRdc_max.Value(MeasurementService.PointloadUnit)
		End Get
	End Property
	Private m_VRds As SellaVia.Measurement.Pointload = Nothing
	Public ReadOnly Property VRds() As Double Implements Contracts.ISIA262ResultHDBSValues.VRds
		Get
			Return m_VRds.Value(MeasurementService.PointloadUnit)
		End Get
	End Property

	Private m_SumElements As String
	Public ReadOnly Property SumElements() As String Implements Contracts.ISIA262ResultHDBSValues.SumElements
		Get
			Return m_SumElements
		End Get
	End Property

	Private m_SumElementsCount As Integer
	Public ReadOnly Property SumElementsCount() As Integer Implements Contracts.ISIA262ResultHDBSValues.SumElementsCount
		Get
			Return m_SumElementsCount
		End Get
	End Property

	Private m_AsVd As SellaVia.Measurement.Surface = Nothing
	''' <summary>
	''' AsVd is always returned in mm², whatever the configured unit. a_sw_prov instead follows
	''' MeasurementService.AsSurfaceUnit.
	''' </summary>
	Public ReadOnly Property AsVd() As Double Implements Contracts.ISIA262ResultHDBSValues.AsVd
		Get
			Return m_AsVd.Value(SellaVia.Measurement.Surface.mm2)
		End Get
	End Property

	Private m_sa As SellaVia.Measurement.Linear = Nothing
	Public ReadOnly Property sa() As Double Implements Contracts.ISIA262ResultHDBSValues.sa
		Get
			Return m_sa.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property
	Private m_sb As SellaVia.Measurement.Linear = Nothing
	Public ReadOnly Property sb() As Double Implements Contracts.ISIA262ResultHDBSValues.sb
		Get
			Return m_sb.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property
	Private m_IsReinforcementNessessary As Boolean
	Public ReadOnly Property IsReinforcementNessessary() As Boolean Implements Contracts.ISIA262ResultHDBSValues.IsReinforcementNessessary
		Get
			Return m_IsReinforcementNessessary
		End Get
	End Property
	Private m_IsShearReinforcementRequiredOutsideOfTheArea As Boolean
	Public ReadOnly Property IsShearReinforcementRequiredOutsideOfTheArea() As Boolean Implements Contracts.ISIA262ResultHDBSValues.IsShearReinforcementRequiredOutsideOfTheArea
		Get
			Return m_IsShearReinforcementRequiredOutsideOfTheArea
		End Get
	End Property

	Private m_a_sw_prov As SellaVia.Measurement.Surface = Nothing
	''' <summary>
	''' Converts the provided area to MeasurementService.AsSurfaceUnit at read time, so it can
	''' differ in unit from AsVd.
	''' </summary>
	Public ReadOnly Property a_sw_prov() As Double Implements Contracts.ISIA262ResultHDBSValues.a_sw_prov
		Get
			Return m_a_sw_prov.Value(MeasurementService.AsSurfaceUnit)
		End Get
	End Property

	Private m_z As SellaVia.Measurement.Linear = Nothing
	Public ReadOnly Property z() As Double Implements Contracts.ISIA262ResultHDBSValues.z
		Get
			Return m_z.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

End Class

''' <summary>
''' Pairs the left and right side results of one kernel run. It exposes each side under both the SIA
''' 262 interface and the general IResultHDBS interface.
''' </summary>
Public Class SIA262CalculationResultHDBS
	Inherits CalculationResultBase
	Implements SOLRITO.Contracts.ISIA262ResultHDBS

#Region "Constructor"
	Public Sub New(ByVal serviceContainer As Contracts.IApplicationService, ByVal kernel As Contracts.ISIA262ResultHDBS)
		MyBase.New(serviceContainer)
		' Uses the larger of the two sides' error codes. For example, Left 0 and Right 2 gives 2.
		m_ErrorID = Math.Max(kernel.Left.ErrorID, kernel.Right.ErrorID)
		' Each side is copied into its own values object, so the kernel's side objects are not
		' held by this result.
		m_left = New SIA262CalculationResultHDBSValues(serviceContainer, kernel.Left)
		m_right = New SIA262CalculationResultHDBSValues(serviceContainer, kernel.Right)
	End Sub
#End Region

	Private m_left As SIA262CalculationResultHDBSValues = Nothing
	Public ReadOnly Property Left() As Contracts.ISIA262ResultHDBSValues Implements Contracts.ISIA262ResultHDBS.Left
		Get
			Return m_left
		End Get
	End Property
	''' <summary>
	''' Explicitly implements the general interface's Left. It returns the same instance as the
	''' public Left, typed as IResultHDBSValues, so both interfaces see one object.
	''' </summary>
	Private ReadOnly Property Contracts_IResultHDBS_Left() As Contracts.IResultHDBSValues Implements Contracts.IResultHDBS.Left
		Get
			Return m_left
		End Get
	End Property

	Private m_right As SIA262CalculationResultHDBSValues = Nothing
	Public ReadOnly Property Right() As Contracts.ISIA262ResultHDBSValues Implements Contracts.ISIA262ResultHDBS.Right
		Get
			Return m_right
		End Get
	End Property
	''' <summary>
	''' Does for Right what the explicit Left implementation above does for Left.
	''' </summary>
	Private ReadOnly Property Contracts_IResultHDBS_Right() As Contracts.IResultHDBSValues Implements Contracts.IResultHDBS.Right
		Get
			Return m_right
		End Get
	End Property

End Class
