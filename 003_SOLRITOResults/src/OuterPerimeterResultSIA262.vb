' Copies an outer perimeter result into a self-contained object. The constructor reads the
' perimeter type and four lengths from any implementation of the same interface: available and
' required perimeter, and available and required Ls. Each length is stored as a millimetre
' measurement. The Double getters convert to MeasurementService.MainLinearUnit when they are
' called, so callers get the current unit while the stored values stay unchanged. Nothing can be
' set after construction.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia

<Serializable()>
Public Class OuterPerimeterResultSIA262
    Inherits CalculationResultBase
    Implements SOLRITO.Contracts.Calculation.Perimeter.IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType)

    Public Sub New(ByVal serviceContainer As Contracts.IApplicationService, ByRef perimeter As IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType))
        MyBase.New(serviceContainer)
        ' The null check runs before any member of perimeter is read, so a missing argument fails
        ' with a named exception.
        If perimeter Is Nothing Then Throw New ArgumentNullException("perimeter")
        ' Every incoming Double is taken as millimetres, whatever its source. For example, an
        ' LsAvailable of 350 is stored as 350 mm and reported in the main linear unit.
        m_lsAvailable = SellaVia.Measurement.Linear.Create(perimeter.LsAvailable, SellaVia.Measurement.Linear.mm)
        m_lsReq = SellaVia.Measurement.Linear.Create(perimeter.LsReq, SellaVia.Measurement.Linear.mm)
        m_perimeterType = perimeter.PerimeterType
        m_ureq = SellaVia.Measurement.Linear.Create(perimeter.UReq, SellaVia.Measurement.Linear.mm)
        m_uavailable = SellaVia.Measurement.Linear.Create(perimeter.UAvailable, SellaVia.Measurement.Linear.mm)
    End Sub

    Private m_lsAvailable As SellaVia.Measurement.Linear = Nothing
    Private m_lsReq As SellaVia.Measurement.Linear = Nothing

    Private m_perimeterType As Contracts.EnumDictionary.PerimeterType = Nothing
    Public ReadOnly Property PerimeterType() As Contracts.EnumDictionary.PerimeterType Implements IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    ''' <summary>
    ''' The perimeter pair uses the same millimetre storage as the Ls pair. All four getters read
    ''' through MainLinearUnit, so the values can be compared with each other directly.
    ''' </summary>
    Private m_ureq As SellaVia.Measurement.Linear = Nothing
    Private m_uavailable As SellaVia.Measurement.Linear = Nothing
    Public ReadOnly Property UAvailable() As Double Implements IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).UAvailable
        Get
            Return m_uavailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property UReq() As Double Implements IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).UReq
        Get
            Return m_ureq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

    Public ReadOnly Property LsAvailable() As Double Implements IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).LsAvailable
        Get
            Return m_lsAvailable.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
    Public ReadOnly Property LsReq() As Double Implements IOuterPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).LsReq
        Get
            Return m_lsReq.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property
End Class
