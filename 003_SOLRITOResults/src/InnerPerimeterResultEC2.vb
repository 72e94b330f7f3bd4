' Holds one inner perimeter check result as unit-aware measurements, copied once from another
' object that implements the same interface. The constructor reads the values through
' IInnerPerimeterResultBase and stores lengths in millimetres, the area in square millimetres and
' line loads in kilonewtons per metre. Each getter converts into the unit MeasurementService
' currently selects.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

<Serializable> Public NotInheritable Class InnerPerimeterResultEC2
	Inherits CalculationResultBase
	Implements IInnerPerimeterResultEC2(Of PerimeterType)
#Region "protected fields"
	Private m_uCrit As Linear = Nothing
	Private m_aCrit As Surface = Nothing
	Private m_vEdM As Lineload = Nothing
	Private m_vRdCtM As Lineload = Nothing
	Private m_vRdCtMaxM As Lineload = Nothing
#End Region

#Region "ctor"
	''' <summary>
	''' Throws ArgumentNullException on a Nothing perimeter before any value is read; perimeter is
	''' passed ByRef but only read.
	''' </summary>
	Public Sub New(ByVal serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultEC2(Of PerimeterType))
		MyBase.New(serviceContainer)

		If perimeter Is Nothing Then
			Throw New ArgumentNullException("perimeter")
		End If

		m_uCrit = Linear.mm.Create(CType(perimeter, IInnerPerimeterResultBase).UCrit)
		m_aCrit = Surface.mm2.Create(CType(perimeter, IInnerPerimeterResultBase).ACrit)

		' A line load of 150 kN/m reads back as 150 when LineloadUnit is N/mm, since 1 kN/m equals
		' 1 N/mm.
		m_vEdM = Lineload.kN_m.Create(CType(perimeter, IInnerPerimeterResultBase).VEdM)
		m_vRdCtM = Lineload.kN_m.Create(CType(perimeter, IInnerPerimeterResultBase).VRdCtM)
		m_vRdCtMaxM = Lineload.kN_m.Create(CType(perimeter, IInnerPerimeterResultBase).VRdMaxM)

		Me.PerimeterType = perimeter.PerimeterType
	End Sub
#End Region
#Region "properties"
	Public ReadOnly Property uCrit As Double Implements IInnerPerimeterResultBase.UCrit
		Get
			Return m_uCrit.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property


	Public ReadOnly Property vEdM As Double Implements IInnerPerimeterResultBase.vEdM
		Get
			Return m_vEdM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property VRdCtM As Double Implements IInnerPerimeterResultBase.VRdCtM
		Get
			Return m_vRdCtM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property VRdMaxM As Double Implements IInnerPerimeterResultBase.VRdMaxM
		Get
			Return m_vRdCtMaxM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	''' <summary>
	''' Auto-implemented and read-only, so only the constructor can assign it.
	''' </summary>
	Public ReadOnly Property PerimeterType As PerimeterType Implements IInnerPerimeterResultEC2(Of PerimeterType).PerimeterType

	''' <summary>
	''' The area is read in AsSurfaceUnit, not the main linear unit; 50000 mm2 reads as 500 if that
	''' unit is cm2.
	''' </summary>
	Public ReadOnly Property aCrit As Double Implements IInnerPerimeterResultBase.ACrit
		Get
			Return Me.m_aCrit.Value(MeasurementService.AsSurfaceUnit)
		End Get
	End Property
#End Region
End Class
