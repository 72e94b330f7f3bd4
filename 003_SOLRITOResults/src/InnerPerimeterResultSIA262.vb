' Holds a fixed copy of an inner perimeter result. The constructor reads the perimeter type and
' critical perimeter from another implementation of the same interface and stores the length in
' millimetres. UCrit converts that length to MeasurementService.MainLinearUnit on every read.
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SellaVia

<Serializable()>
Public Class InnerPerimeterResultSIA262
    Inherits CalculationResultBase
    Implements SOLRITO.Contracts.Calculation.Perimeter.IInnerPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType)

    Public Sub New(ByVal serviceContainer As Contracts.IApplicationService, ByRef perimeter As IInnerPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType))
        MyBase.New(serviceContainer)
        ' The base constructor must run first in VB, so it runs even when perimeter is Nothing.
        ' The ArgumentNullException comes after it, but before any member of perimeter is read.
        If perimeter Is Nothing Then Throw New ArgumentNullException("perimeter")
        m_perimeterType = perimeter.PerimeterType
        ' The incoming UCrit is taken as millimetres. For example, 1200 would read back as 1.2 if
        ' the main linear unit were metres.
        m_ucrit = SellaVia.Measurement.Linear.Create(perimeter.UCrit, SellaVia.Measurement.Linear.mm)
    End Sub

    Private m_perimeterType As Contracts.EnumDictionary.PerimeterType = Nothing
    Public ReadOnly Property PerimeterType() As Contracts.EnumDictionary.PerimeterType Implements IInnerPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).PerimeterType
        Get
            Return m_perimeterType
        End Get
    End Property

    Private m_ucrit As SellaVia.Measurement.Linear = Nothing
    Public ReadOnly Property UCrit() As Double Implements IInnerPerimeterResultSIA262(Of Contracts.EnumDictionary.PerimeterType).UCrit
        Get
            Return m_ucrit.Value(MeasurementService.MainLinearUnit)
        End Get
    End Property

End Class
