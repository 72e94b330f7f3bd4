' Keeps an outer perimeter check result as measurements copied from an IOuterPerimeterResultEC2
' source. The constructor reads the available and required values of ls and u through
' IOuterPerimeterResultBase as millimetres, reads two line loads as kilonewtons per metre, and
' keeps the source's PerimeterType. Getters convert into the units MeasurementService currently
' selects. An available value and its required counterpart go through the same conversion, so
' their order is the same in any chosen unit.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

<Serializable> Public NotInheritable Class OuterPerimeterResultEC2
	Inherits CalculationResultBase
	Implements IOuterPerimeterResultEC2(Of PerimeterType)
#Region "protected fields"
	Private m_lsAvailable As Linear = Nothing
	Private m_lsReq As Linear = Nothing
	Private m_uAvailable As Linear = Nothing
	Private m_uReq As Linear = Nothing
	Private m_vEdM As Lineload = Nothing
	Private m_vRdCtM As Lineload = Nothing
	Private m_perimeterType As PerimeterType = Nothing
#End Region

#Region "ctor"
	''' <summary>
	''' A Nothing perimeter throws ArgumentNullException; otherwise each base value is read once,
	''' and the perimeter object itself is not kept.
	''' </summary>
	Public Sub New(ByVal serviceContainer As IApplicationService, ByRef perimeter As IOuterPerimeterResultEC2(Of PerimeterType))
		MyBase.New(serviceContainer)

		If (perimeter Is Nothing) Then
			Throw New System.ArgumentNullException("perimeter")
		End If

		' Available and required values share millimetres, so LsAvailable 400 and LsReq 350 read
		' as 40 and 35 in centimetres and keep their order.
		m_lsAvailable = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(perimeter, IOuterPerimeterResultBase).LsAvailable, Linear.mm)
		m_lsReq = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(perimeter, IOuterPerimeterResultBase).LsReq, Linear.mm)

		m_uAvailable = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(perimeter, IOuterPerimeterResultBase).UAvailable, Linear.mm)
		m_uReq = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(perimeter, IOuterPerimeterResultBase).UReq, Linear.mm)

		' VEdM and VRdCtM are taken as kN/m; with LineloadUnit set to N/mm the numbers stay the
		' same, since 1 kN/m equals 1 N/mm.
		m_vEdM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(CType(perimeter, IOuterPerimeterResultBase).VEdM, Lineload.kN_m)
		m_vRdCtM = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(CType(perimeter, IOuterPerimeterResultBase).VRdCtM, Lineload.kN_m)

		m_perimeterType = perimeter.PerimeterType
	End Sub
#End Region

#Region "properties"
	''' <summary>
	''' Each getter converts on every call instead of caching, so a change of MainLinearUnit shows
	''' up on the next read.
	''' </summary>
	Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultBase.LsAvailable
		Get
			Return Me.m_lsAvailable.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultBase.LsReq
		Get
			Return Me.m_lsReq.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultBase.UAvailable
		Get
			Return Me.m_uAvailable.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultBase.UReq
		Get
			Return Me.m_uReq.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	Public ReadOnly Property VEdM As Double Implements IOuterPerimeterResultBase.VEdM
		Get
			Return Me.m_vEdM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property VRdCtM As Double Implements IOuterPerimeterResultBase.VRdCtM
		Get
			Return Me.m_vRdCtM.Value(MeasurementService.LineloadUnit)
		End Get
	End Property

	Public ReadOnly Property PerimeterType As PerimeterType Implements IOuterPerimeterResultEC2(Of PerimeterType).PerimeterType
		Get
			Return Me.m_perimeterType
		End Get
	End Property
#End Region
End Class
