' Wraps a finished calculation kernel result in a serializable, unit-aware result object exposed
' through IHDBDIN10451Result. Data enters only through the constructor, which does three things:
' it copies flags and factors unchanged, turns lengths given in millimetres and forces given in
' newtons into measurement objects, and builds child result objects for the inner and outer
' perimeters and for each bond proof entry. Getters convert the stored measurements into the units
' MeasurementService currently selects, so the same stored value can read differently after that
' unit changes. The kernel must also implement IReinforcementRatioResult, IDefaultStudRailResults,
' IBondProofResults and IOpeningResult, because the constructor casts to each and a failed CType
' raises InvalidCastException.
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement

<Serializable> Public Class HDBDIN10451CalculationResult
	Inherits CalculationDefaultResultBase
	Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis)

#Region "private members"
	''' <summary>
	''' Set once in the constructor from kernel.InnerPerimeter; the child constructor throws
	''' ArgumentNullException when the kernel supplies Nothing, so construction of this object fails
	''' too.
	''' </summary>
	Private m_innerPerimeterResult As InnerPerimeterResultHDBDIN10451 = Nothing
	Private m_outerPerimeterResult As OuterPerimeterResultHDBDIN10451 = Nothing
	''' <summary>
	''' The constructor creates this from the service container alone; no kernel data is handed to
	''' it.
	''' </summary>
	Private m_loadIncreaseResult As LoadIncreaseResultHDBDIN10451 = Nothing
	Private m_perimeterType As PerimeterType = Nothing
	Private m_visibleLEF As Boolean = False
	Private m_isDIN10529 As Boolean = False
	Private m_isConstructiveDIN4149 As Boolean = False
	Private m_baseDyn As QdynBasis
	Private m_betaDynRed As Double = 0.0
	Private m_ka As Double = 0.0
	Private m_uA As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
	''' <summary>
	''' Backing store for UaSOLRITO: the setter writes it in millimetres and the getter reads it
	''' back in MeasurementService.MainLinearUnit.
	''' </summary>
	Private m_uAHDB As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
	Private m_uCrit As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
	Private m_dynUCritValue1 As Double = 0.0
	Private m_dynUCritValue2 As Double = 0.0
	Private m_dynUaValue1 As Double = 0.0
	Private m_dynUaValue2 As Double = 0.0

	Private m_preFactorVRdmax As Double = 0.0

	Private m_typeIn As String = String.Empty
	Private m_typeOut As String = String.Empty

	Private m_lwSOLRITO As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
       Private m_ls As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
       Private m_vRdCtM As PointMoment = MeasurementBase(Of PointMoment, MeasurementUnit(Of PointMoment)).Create(0.0, PointMoment.Nmm)
       Private m_vRdCtMCrit As Lineload = MeasurementBase(Of Lineload, MeasurementUnit(Of Lineload)).Create(0.0, Lineload.N_mm)

	Private m_minRohDIN4149 As Double
	Private m_vorhRohDIN4149 As Double

	''' <summary>
	''' Both start as Nothing but the constructor always replaces them with newton values from the
	''' kernel, so their getters have an object to convert.
	''' </summary>
	Private m_vRdSydyn As Pointload = Nothing
	Private m_maxVEddynBetaDynFactor As Pointload = Nothing

	Private m_IsDynConstructiveSOLRITO As Boolean

       Private m_BoundProofIsSuccess As Boolean

	''' <summary>
	''' Holds one HDBDIN10451BondProofCalculationResult per kernel bond proof entry, in the kernel's
	''' order.
	''' </summary>
	Private m_boundProofList As List(Of IBondProofValues)

	''' <summary>
	''' Backing stores for dui and dua, kept in millimetres like m_uAHDB.
	''' </summary>
	Private m_dui As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)
	Private m_dua As Linear = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(0.0, Linear.cm)

#End Region

#Region "ctor"

	''' <summary>
	''' The kernel is passed ByRef but never reassigned here, so the caller's variable is unchanged.
	''' It is handed to the base constructor as all three of its kernel arguments, and its ErrorID
	''' is then copied into m_ErrorID.
	''' </summary>
	Public Sub New(ByVal serviceContainer As IApplicationService, ByRef kernel As IHDBDIN10451Result(Of PerimeterType, QdynBasis))
		MyBase.New(serviceContainer, kernel, kernel, kernel)
		MyBase.m_ErrorID = kernel.ErrorID

		'New Perimeter
		m_innerPerimeterResult = New InnerPerimeterResultHDBDIN10451(serviceContainer, kernel.InnerPerimeter)
		' Like the inner perimeter above, the outer perimeter is rebuilt as its own result object,
		' so its values are held as measurements instead of bare numbers.
		m_outerPerimeterResult = New OuterPerimeterResultHDBDIN10451(serviceContainer, kernel.OuterPerimeter)

		m_perimeterType = kernel.PerimeterType

		' The load increase result receives only the service container, so none of the kernel's
		' values reach it here.
		m_loadIncreaseResult = New LoadIncreaseResultHDBDIN10451(serviceContainer)

		Me.m_visibleLEF = kernel.IsLEFVisible
		Me.BetaDynRed = kernel.BetaDynRed
		Me.BaseDyn = kernel.BaseDyn
		Me.DynUCritValue1 = kernel.DynUCritValue1
		Me.DynUCritValue2 = kernel.DynUCritValue2
		Me.DynUaValue1 = kernel.DynUaValue1
		Me.DynUaValue2 = kernel.DynUaValue2
		Me.IsDIN10529 = kernel.IsDIN10529
		Me.IsLEFVisible = kernel.IsLEFVisible
		Me.Ka = kernel.Ka
		' The minimum moment reinforcement ratios, overall and per axis, are read through the
		' IReinforcementRatioResult view of the same kernel.
		Me.m_minRhoMoments = CType(kernel, IReinforcementRatioResult).MinRhoMoments
		Me.m_minRhoMomentsX = CType(kernel, IReinforcementRatioResult).MinRhoMomentsX
		Me.m_minRhoMomentsY = CType(kernel, IReinforcementRatioResult).MinRhoMomentsY
		Me.PreFactorVRdmax = kernel.PreFactorVRdmax
		' The UaSOLRITO setter treats the kernel value as millimetres; for example, 250 from the
		' kernel reads back as 25 when MainLinearUnit is centimetres.
		Me.UaSOLRITO = kernel.UaSOLRITO
		Me.IsConstructiveDIN4149 = kernel.IsConstructiveDIN4149

		m_minRohDIN4149 = kernel.minRohDIN4149
		m_vorhRohDIN4149 = kernel.vorhRohDIN4149

		' Forces arrive as plain numbers in newtons and are read back in
		' MeasurementService.PointloadUnit; 12000 here reads as 12 when that unit is kilonewtons.
		m_vRdSydyn = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.VRdsydyn, Pointload.N)
		m_maxVEddynBetaDynFactor = MeasurementBase(Of Pointload, MeasurementUnit(Of Pointload)).Create(kernel.maxVEddynBetaDynFactor, Pointload.N)

		m_IsDynConstructiveSOLRITO = kernel.IsDynConstructiveSOLRITO

		' ls comes from the IDefaultStudRailResults view of the kernel and is interpreted as
		' millimetres.
		m_ls = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(CType(kernel, IDefaultStudRailResults).ls, Linear.mm)

           m_BoundProofIsSuccess = CType(kernel, IBondProofResults).BoundProofIsSuccess

		' Each kernel entry gets wrapped in a new result object. An empty kernel list gives an
		' empty list here, while a Nothing list would raise an exception in the For Each.
		Me.m_boundProofList = New List(Of IBondProofValues)

		For Each list As IBondProofValues In CType(kernel, IBondProofResults).BoundProofList

			m_boundProofList.Add(CType(New HDBDIN10451BondProofCalculationResult(serviceContainer, list), IBondProofValues))

		Next

		' Goes through the private setters, which store both values as millimetres.
		Me.dui = CType(kernel, IOpeningResult).dui
		Me.dua = CType(kernel, IOpeningResult).dua
	End Sub

#End Region

#Region "properties"

	Public Property IsLEFVisible As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsLEFVisible
		Get
			Return Me.m_visibleLEF
		End Get
		Set(ByVal value As Boolean)
			Me.m_visibleLEF = value
		End Set
	End Property

	Public Property IsDIN10529 As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsDIN10529
		Get
			Return Me.m_isDIN10529
		End Get
		Set(ByVal value As Boolean)
			Me.m_isDIN10529 = value
		End Set
	End Property

	Public Property IsConstructiveDIN4149 As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsConstructiveDIN4149
		Get
			Return Me.m_isConstructiveDIN4149
		End Get
		Set(ByVal value As Boolean)
			Me.m_isConstructiveDIN4149 = value
		End Set
	End Property

	Public Property PreFactorVRdmax As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).PreFactorVRdmax
		Get
			Return Me.m_preFactorVRdmax
		End Get
		Set(ByVal value As Double)
			Me.m_preFactorVRdmax = value
		End Set
	End Property

	Public Property DynUCritValue1 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUCritValue1
		Get
			Return Me.m_dynUCritValue1
		End Get
		Set(ByVal value As Double)
			Me.m_dynUCritValue1 = value
		End Set
	End Property

	Public Property DynUCritValue2 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUCritValue2
		Get
			Return Me.m_dynUCritValue2
		End Get
		Set(ByVal value As Double)
			Me.m_dynUCritValue2 = value
		End Set
	End Property

	''' <summary>
	''' Getter and setter use different units: the setter always takes millimetres, while the getter
	''' returns MainLinearUnit. Writing a value and reading it back therefore gives the same number
	''' only when MainLinearUnit is millimetres.
	''' </summary>
	Public Property UaSOLRITO As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).UaSOLRITO
		Get
			Return Me.m_uAHDB.Value(MeasurementService.MainLinearUnit)
		End Get
		Set(ByVal value As Double)
			Me.m_uAHDB = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
		End Set
	End Property

	Public Property Ka As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).Ka
		Get
			Return Me.m_ka
		End Get
		Set(ByVal value As Double)
			Me.m_ka = value
		End Set
	End Property

	Public Property DynUaValue1 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUaValue1
		Get
			Return Me.m_dynUaValue1
		End Get
		Set(ByVal value As Double)
			Me.m_dynUaValue1 = value
		End Set
	End Property

	Public Property DynUaValue2 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).DynUaValue2
		Get
			Return Me.m_dynUaValue2
		End Get
		Set(ByVal value As Double)
			Me.m_dynUaValue2 = value
		End Set
	End Property

	Public Property BaseDyn As QdynBasis Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BaseDyn
		Get
			Return Me.m_baseDyn
		End Get
		Set(ByVal value As QdynBasis)
			Me.m_baseDyn = value
		End Set
	End Property

	Public Property BetaDynRed As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BetaDynRed
		Get
			Return Me.m_betaDynRed
		End Get
		Set(ByVal value As Double)
			Me.m_betaDynRed = value
		End Set
	End Property

	''' <summary>
	''' Converted on each read, so the number follows the current MeasurementService.PointloadUnit.
	''' </summary>
	Public ReadOnly Property VRdsydyn As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).VRdsydyn
		Get
			Return m_vRdSydyn.Value(MeasurementService.PointloadUnit)
		End Get
	End Property

	Public ReadOnly Property InnerPerimeter As IInnerPerimeterResultHDBDIN10451(Of PerimeterType) _
		Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).InnerPerimeter
		Get
			Return Me.m_innerPerimeterResult
		End Get
	End Property

	Public ReadOnly Property OuterPerimeter As IOuterPerimeterResultHDBDIN10451(Of PerimeterType) _
		Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).OuterPerimeter
		Get
			Return Me.m_outerPerimeterResult
		End Get
	End Property

	Public ReadOnly Property PerimeterType As PerimeterType Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).PerimeterType
		Get
			Return Me.m_perimeterType
		End Get
	End Property

	Public ReadOnly Property LoadIncreaseResults As IHDBDIN10451LoadIncreaseResults Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).LoadIncreaseResults
		Get
			Return Me.m_loadIncreaseResult
		End Get
	End Property

	''' <summary>
	''' Returns the internal list itself rather than a copy, so changes made through the returned
	''' IList change this result.
	''' </summary>
	Public ReadOnly Property BoundProofList As IList(Of IBondProofValues) _
		Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BoundProofList
		Get
			Return Me.m_boundProofList
		End Get
	End Property

	Public ReadOnly Property maxVEddynBetaDynFactor As Double _
		Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).maxVEddynBetaDynFactor
		Get
			Return m_maxVEddynBetaDynFactor.Value(MeasurementService.PointloadUnit)
		End Get
	End Property

	''' <summary>
	''' The setter is private and only the constructor uses it, so from outside the property can
	''' only be read; reads convert from millimetres to MainLinearUnit.
	''' </summary>
	Public Property dui As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).dui
		Get
			Return Me.m_dui.Value(MeasurementService.MainLinearUnit)
		End Get
		Private Set(value As Double)
			Me.m_dui = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
		End Set
	End Property

	Public Property dua As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).dua
		Get
			Return Me.m_dua.Value(MeasurementService.MainLinearUnit)
		End Get
		Private Set(value As Double)
			Me.m_dua = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(value, Linear.mm)
		End Set
	End Property

	Public ReadOnly Property minRohDIN4149 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).minRohDIN4149
		Get
			Return m_minRohDIN4149
		End Get
	End Property

	Public ReadOnly Property vorhRohDIN4149 As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).vorhRohDIN4149
		Get
			Return m_vorhRohDIN4149
		End Get
	End Property

	Public ReadOnly Property IsDynConstructiveSOLRITO As Boolean _
		Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).IsDynConstructiveSOLRITO
		Get
			Return Me.m_IsDynConstructiveSOLRITO
		End Get
	End Property

	''' <summary>
	''' Stored in millimetres by the constructor and converted on every read, like dui and dua.
	''' </summary>
	Public ReadOnly Property ls As Double Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).ls
		Get
			Return Me.m_ls.Value(MeasurementService.MainLinearUnit)
		End Get
	End Property

	''' <summary>
	''' Führt von IBondProofResults BondProofIsSuccess ein
	''' </summary>
	Public ReadOnly Property BoundProofIsSuccess As Boolean Implements IHDBDIN10451Result(Of PerimeterType, QdynBasis).BoundProofIsSuccess
		Get
			Return Me.m_BoundProofIsSuccess
		End Get
	End Property

#End Region

End Class
