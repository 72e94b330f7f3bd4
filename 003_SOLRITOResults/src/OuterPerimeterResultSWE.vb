' Keeps a kernel's outer-perimeter results: available and required lengths and perimeters in
' millimetres, the perimeter type, and one value in newtons per square millimetre. The constructor
' rejects a Nothing argument with ArgumentNullException before copying anything. It then wraps
' each number once in a unit-tagged quantity. Each getter converts to the configured unit on read,
' so callers never see the kernel's base units directly.
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia.Measurement
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia

''' <summary>
''' NotInheritable, so every property behaves exactly as written here and no subclass can change the
''' conversions.
''' </summary>
<Serializable>
Public NotInheritable Class OuterPerimeterResultSWE
    Inherits CalculationResultBase
    Implements IOuterPerimeterResultSWE(Of PerimeterType)


    Private m_lsAvailable As Linear = Nothing
    Private m_lsReq As Linear = Nothing
    Private m_uAvailable As Linear = Nothing
    Private m_uReq As Linear = Nothing
    Private m_perimeterType As PerimeterType
    Private m_fV1A As Distributedload = Nothing

    ''' <summary>
    ''' The ByRef parameter is only read, never reassigned, so the caller's reference is left as it
    ''' was.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IOuterPerimeterResultSWE(Of PerimeterType))
        MyBase.New(serviceContainer)

        If (Object.ReferenceEquals(perimeter, Nothing)) Then
            Throw New ArgumentNullException("perimeter")
        End If

        m_lsAvailable = Linear.Create(perimeter.LsAvailable, Linear.mm)
        m_lsReq = Linear.Create(perimeter.LsReq, Linear.mm)
        m_uAvailable = Linear.Create(perimeter.UAvailable, Linear.mm)
        m_uReq = Linear.Create(perimeter.UReq, Linear.mm)
        m_perimeterType = perimeter.PerimeterType
        ' Stored in N/mm²; e.g. 1.5 N/mm² reads back as 0.15 if MaterialDistributedloadUnit is
        ' kN/cm².
        m_fV1A = Distributedload.Create(perimeter.FV1A, Distributedload.N_mm2)

    End Sub

    ''' <summary>
    ''' The four length getters convert millimetres to MainLinearUnit, e.g. 1200 mm reads back as
    ''' 1.2 in metres.
    ''' </summary>
    Public ReadOnly Property LsAvailable As Double Implements IOuterPerimeterResultSWE(Of PerimeterType).LsAvailable
        Get
            Return m_lsAvailable.Value(MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property LsReq As Double Implements IOuterPerimeterResultSWE(Of PerimeterType).LsReq
        Get
            Return m_lsReq.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property UAvailable As Double Implements IOuterPerimeterResultSWE(Of PerimeterType).UAvailable
        Get
            Return m_uAvailable.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property UReq As Double Implements IOuterPerimeterResultSWE(Of PerimeterType).UReq
        Get
            Return m_uReq.Value(MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property PerimeterType As PerimeterType Implements IOuterPerimeterResultSWE(Of PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Public ReadOnly Property FV1A As Double Implements IOuterPerimeterResultSWE(Of PerimeterType).FV1A
        Get
            Return m_fV1A.Value(MaterialDistributedloadUnit)
        End Get
    End Property
End Class
