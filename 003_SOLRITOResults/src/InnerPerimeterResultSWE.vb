' Captures one inner perimeter result of the SWE calculation from a kernel object and shows it in
' the application's current display units. The constructor copies each raw number once. Lengths
' are tagged as millimetres and the two distributed loads as N/mm2. Each getter reads the stored
' measurement back in the unit the MeasurementService names at that moment, so results follow unit
' setting changes without being rebuilt.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement

<Serializable>
Public NotInheritable Class InnerPerimeterResultSWE
    Inherits CalculationResultBase
    Implements IInnerPerimeterResultSWE(Of PerimeterType)

    Public Sub New(ByVal serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultSWE(Of PerimeterType))
        MyBase.New(serviceContainer)
        ' Throws before any field is set, so no half-filled instance is handed out; the base
        ' constructor has already run by this point.
        If perimeter Is Nothing Then Throw New ArgumentNullException(NameOf(perimeter))
        ' The kernel delivers plain numbers in millimetres. Wrapping them here is what lets the
        ' getters convert later.
        m_uCrit = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.UCrit, Linear.mm)
        m_dIdBHB = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.DIdBHB, Linear.mm)
        m_uBHB = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Create(perimeter.UBHB, Linear.mm)
        m_fV1 = MeasurementBase(Of Distributedload, MeasurementUnit(Of Distributedload)).Create(perimeter.FV1, Distributedload.N_mm2)
        m_fV1Id = MeasurementBase(Of Distributedload, MeasurementUnit(Of Distributedload)).Create(perimeter.FV1Id, Distributedload.N_mm2)
        m_perimeterType = perimeter.PerimeterType

    End Sub

    Private m_uCrit As Linear = Nothing
    Private m_dIdBHB As Linear = Nothing
    Private m_uBHB As Linear = Nothing
    Private m_fV1 As Distributedload = Nothing
    Private m_fV1Id As Distributedload = Nothing
    ''' <summary>
    ''' Copied as it arrives and returned unchanged, with no unit attached.
    ''' </summary>
    Private m_perimeterType As PerimeterType = Nothing

    Public ReadOnly Property UCrit As Double _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).UCrit
        Get
            ' Converted on every read. A kernel value of 250 reads back as 250 when MainLinearUnit
            ' is mm, or as 25 when it is cm.
            Return m_uCrit.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Public ReadOnly Property DIdBHB As Double _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).DIdBHB
        Get
            Return m_dIdBHB.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property FV1 As Double _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).FV1
        Get
            ' Distributed loads convert to MaterialDistributedloadUnit, not to the main linear
            ' unit the lengths use.
            Return m_fV1.Value(MeasurementService.MaterialDistributedloadUnit)
        End Get
    End Property

    Public ReadOnly Property FV1Id As Double _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).FV1Id
        Get
            Return m_fV1Id.Value(MeasurementService.MaterialDistributedloadUnit)
        End Get
    End Property

    Public ReadOnly Property UBHB As Double _
    Implements IInnerPerimeterResultSWE(Of PerimeterType).UBHB
        Get
            Return m_uBHB.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
End Class
