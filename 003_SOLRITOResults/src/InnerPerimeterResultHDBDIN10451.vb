' Stores the inner perimeter values of an IInnerPerimeterResultHDBDIN10451 as measurements, in the
' same way InnerPerimeterResultEC2 does for its own interface: critical length in millimetres,
' critical area in square millimetres and line loads in kilonewtons per metre.
' HDBDIN10451CalculationResult builds one from its kernel's inner perimeter. Values are fixed at
' construction, and each getter converts into the unit MeasurementService selects at the time of
' the call.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement


<Serializable> Public NotInheritable Class InnerPerimeterResultHDBDIN10451
	Inherits CalculationResultBase
	Implements IInnerPerimeterResultHDBDIN10451(Of PerimeterType)

	Private m_uCrit As Linear = Nothing
	Private m_aCrit As Surface = Nothing
	Private m_vEdM As Lineload = Nothing
	Private m_vRdCtM As Lineload = Nothing
	Private m_vRdCtMaxM As Lineload = Nothing
	Private m_perimeterType As PerimeterType = Nothing

	''' <summary>
	''' A Nothing perimeter raises ArgumentNullException, which also aborts the
	''' HDBDIN10451CalculationResult constructor that creates this object.
	''' </summary>
	Public Sub New(ByVal serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultHDBDIN10451(Of PerimeterType))
		MyBase.New(serviceContainer)

		If perimeter Is Nothing Then
			Throw New ArgumentNullException("perimeter")
		End If

		' A UCrit of 1500 mm reads back as 150 when MainLinearUnit is centimetres.
		m_uCrit = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(perimeter, IInnerPerimeterResultBase).UCrit, Linear.mm)
		m_aCrit = MeasurementBase(Of Surface, MeasurementUnit(Of Surface)).Create(CType(perimeter, IInnerPerimeterResultBase).ACrit, Surface.mm2)

		m_vEdM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(CType(perimeter, IInnerPerimeterResultBase).VEdM, Lineload.kN_m)
		m_vRdCtM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(CType(perimeter, IInnerPerimeterResultBase).VRdCtM, Lineload.kN_m)
		m_vRdCtMaxM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(CType(perimeter, IInnerPerimeterResultBase).VRdMaxM, Lineload.kN_m)

		Me.m_perimeterType = perimeter.PerimeterType
	End Sub

	Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultBase.UCrit
		Get
			Return m_uCrit.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	Public ReadOnly Property VEdM As Double Implements IInnerPerimeterResultBase.VEdM
		Get
			Return m_vEdM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property VRdCtM As Double Implements IInnerPerimeterResultBase.VRdCtM
		Get
			Return m_vRdCtM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	''' <summary>
	''' Backed by m_vRdCtMaxM, which holds the source's VRdMaxM.
	''' </summary>
	Public ReadOnly Property VRdMaxM As Double Implements IInnerPerimeterResultBase.VRdMaxM
		Get
			Return m_vRdCtMaxM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property PerimeterType As PerimeterType Implements IInnerPerimeterResultHDBDIN10451(Of PerimeterType).PerimeterType
		Get
			Return m_perimeterType
		End Get
	End Property

	''' <summary>
	''' Uses AsSurfaceUnit rather than a linear unit, so the number scales by the square of the
	''' length factor: 1 cm2 is 100 mm2.
	''' </summary>
	Public ReadOnly Property ACrit As Double Implements IInnerPerimeterResultBase.ACrit
		Get
			Return Me.m_aCrit.Value(MeasurementService.AsSurfaceUnit)
		End Get
	End Property
End Class
