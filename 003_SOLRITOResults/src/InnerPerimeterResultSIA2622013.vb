' Stores one inner-perimeter result for SIA 262:2013, namely its perimeter type, critical
' perimeter and perimeter length, taking the two lengths as millimetres at construction and
' returning them in the application's main linear unit on every read. The class is serializable,
' while the measurement service used for conversion is not serialized and is fetched again on
' demand.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation.Perimeter
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SellaVia.Measurement

<Serializable>
Public Class InnerPerimeterResultSIA2622013
  Implements IInnerPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType)

  ''' <summary>
  ''' Excluded from serialization; set in the constructor and resolved again on first use after
  ''' deserialization.
  ''' </summary>
  <NonSerialized>
  Dim m_measurementService As AppMeasureUnit = Nothing

  Dim m_perimeterType As EnumDictionary.PerimeterType = Nothing
  Dim m_uCrit As Linear = Nothing
  Dim m_perimeterLength As Linear

  Public Sub New(serviceContainer As IApplicationService, ByRef perimeter As IInnerPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType))
    MeasurementService = ApplicationServices.GetInstance.GetService(Of AppMeasureUnit)
    If perimeter Is Nothing Then Throw New ArgumentNullException("perimeter")
    ' The incoming doubles are taken to be millimetres; a value of 350 is stored as 350 mm
    ' whatever the main unit is.
    m_uCrit = Linear.Create(perimeter.UCrit, Linear.mm)

    m_perimeterType = perimeter.PerimeterType
    m_perimeterLength = Linear.Create(perimeter.PerimeterLength, Linear.mm)
  End Sub

  Protected Property MeasurementService As AppMeasureUnit
    Get
      ' Lazy resolution covers the case after deserialization, when the non-serialized field comes
      ' back Nothing.
      If m_measurementService Is Nothing Then m_measurementService = ApplicationServices.GetInstance.GetService(Of AppMeasureUnit)
      Return m_measurementService
    End Get
    Private Set(value As AppMeasureUnit)
      m_measurementService = value
    End Set
  End Property

  Public ReadOnly Property PerimeterType As EnumDictionary.PerimeterType Implements IInnerPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).PerimeterType
    Get
      Return m_perimeterType
    End Get
  End Property

  Public ReadOnly Property UCrit As Double Implements IInnerPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).UCrit
    Get
      ' Converted at each call, so a change of the main linear unit shows up on the next read.
      Return m_uCrit.Value(MeasurementService.MainLinearUnit)
    End Get
  End Property

  Public ReadOnly Property PerimeterLength As Double Implements IInnerPerimeterResultSIA2622013(Of EnumDictionary.PerimeterType).PerimeterLength
    Get
      Return m_perimeterLength.Value(MeasurementService.MainLinearUnit)
    End Get
  End Property

End Class
