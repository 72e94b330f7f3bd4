' Base class that feeds GUI input into the calculation kernel and gives subclasses lazily resolved
' handles to kernel objects: slab, column, support variant, availability, load increase factors,
' openings, design and dynamic data. Each handle is fetched from the kernel service on its first
' read and kept in a private field, so later reads return the same instance. The plus and options
' services are resolved once, in the constructor. SetPosition fills m_Position from the current
' view controller's model, so subclasses must call it before they read m_Position.
Imports ASFrame.Extensions
Imports SOLRITO.Calculation.Kernel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Common

''' <summary>
''' This Class is for Transferring informations from the GUI via vbInputAssignment into the Calculationkernel
''' </summary>
''' <remarks></remarks>
Public MustInherit Class InputAssignmentBase
#Region "Fields"

  'References to HDB.Calculation.Kernel
  Private _ST As clsSOLRITO_Stütze
  Private _ST0 As clsSOLRITO_St0
  Private _PL As clsSOLRITO_Platte
  Private _AV As clsHDB_Availability = Nothing
  Private _LEF As clsHDB_LEF
  Private _Öffnungen As clsHDB_DATA_Öffnungen = Nothing
  Private _Bemess As clsBemess
  Private _QdynData As clsHDB_QdynData

  Protected m_Position As HDBPosition
  Protected m_PlusVersion As IPlusService = Nothing
  Protected m_OptionsService As IOptionsService = Nothing

#End Region ' Fields

#Region "Constructor"

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New(ByVal serviceContainer As IApplicationService,
                 ByVal calculationKernelService As CalculationKernelServices)
    Me.ServiceContainer = serviceContainer
    Me.CalculationKernelService = calculationKernelService
    ' These two services are resolved once here from the constructor argument, so assigning
    ' ServiceContainer later does not refresh them.
    m_PlusVersion = serviceContainer.GetService(Of IPlusService)()
    m_OptionsService = serviceContainer.GetService(Of IOptionsService)()
  End Sub

#End Region

#Region "Properties"
  Protected Property ServiceContainer() As IApplicationService
    <DebuggerStepThrough>
    Get
      Return m_applicationService
    End Get
    Set(ByVal value As IApplicationService)
      m_applicationService = value
    End Set
  End Property

  Protected Property CalculationKernelService() As CalculationKernelServices
    <DebuggerStepThrough>
    Get
      Return m_calculationKernelService
    End Get
    Private Set(ByVal value As CalculationKernelServices)
      m_calculationKernelService = value
    End Set
  End Property

  Public ReadOnly Property QdynData() As clsHDB_QdynData
    Get
      ' Lazy cache: the kernel is asked only while the field is Nothing. If the kernel returns
      ' Nothing, the field stays Nothing and the next read asks again.
      If _QdynData Is Nothing Then
        _QdynData = CalculationKernelService.GetService(Of clsHDB_QdynData)(GetType(clsHDB_QdynData))
      End If
      Return _QdynData
    End Get
  End Property

  ''' <summary>
  ''' The module clsHDB_platte serves all platform ralated calculations in HDB.Calculations.Kernel
  ''' </summary>
  ''' <value>clsHDB_platte</value>
  ''' <returns>clsHDB_platte</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property SlabParameters() As clsSOLRITO_Platte
    Get
      ' The same first-read caching applies to every kernel handle below, so all reads after the
      ' first share one instance per object.
      If _PL Is Nothing Then
        _PL = CalculationKernelService.GetService(Of clsSOLRITO_Platte)(GetType(clsSOLRITO_Platte))
      End If
      Return _PL
    End Get
  End Property

  Protected ReadOnly Property ColumnParameters As clsSOLRITO_Stütze
    Get
      If _ST Is Nothing Then
        _ST = CalculationKernelService.GetService(Of clsSOLRITO_Stütze)(GetType(clsSOLRITO_Stütze))
      End If
      Return _ST
    End Get
  End Property

  Protected ReadOnly Property SupportVariant As clsSOLRITO_St0
    Get
      If _ST0 Is Nothing Then
        _ST0 = CalculationKernelService.GetService(Of clsSOLRITO_St0)(GetType(clsSOLRITO_St0))
      End If
      Return _ST0
    End Get
  End Property

  Public ReadOnly Property LoadIncreaseFactors() As clsHDB_LEF
    Get
      If _LEF Is Nothing Then
        ' This handle uses the non-generic GetService with DirectCast. A result of another type
        ' throws InvalidCastException, while Nothing passes through and is requested again on the
        ' next read.
        _LEF = DirectCast(CalculationKernelService.GetService(GetType(clsHDB_LEF)), clsHDB_LEF)
      End If
      Return _LEF
    End Get
  End Property

  ''' <summary>
  ''' The module clsHDB_Bemess serves all Bemess ralated calculations in HDB.Calculations.Kernel
  ''' </summary>
  ''' <value>clsHDB_Bemess</value>
  ''' <returns>clsHDB_Bemess</returns>
  ''' <remarks></remarks>
  Protected ReadOnly Property Bemess() As clsBemess
    Get
      If _Bemess Is Nothing Then
        _Bemess = CalculationKernelService.GetService(Of clsBemess)(GetType(clsBemess))
      End If
      Return _Bemess
    End Get
  End Property

  Protected ReadOnly Property Öffnungen() As clsHDB_DATA_Öffnungen
    Get
      If _Öffnungen Is Nothing Then
        _Öffnungen = CalculationKernelService.GetService(Of clsHDB_DATA_Öffnungen)(GetType(clsHDB_DATA_Öffnungen))
      End If
      Return _Öffnungen
    End Get
  End Property

  ''' <summary>
  ''' The module clsHDB_availability serves all Availabilities ralated calculations in HDB.Calculations.Kernel
  ''' </summary>
  ''' <value>clsHDB_availability</value>
  ''' <returns>clsHDB_availability</returns>
  ''' <remarks></remarks>
  Protected ReadOnly Property AnchorSettings() As clsHDB_Availability
    Get
      If _AV Is Nothing Then
        _AV = CalculationKernelService.GetService(Of clsHDB_Availability)(GetType(clsHDB_Availability))
      End If
      Return _AV
    End Get
  End Property

#End Region ' Properties

#Region "Methods"

  ''' <summary>
  ''' Must run before code that reads m_Position. It is not called from the constructor, so
  ''' m_Position stays Nothing until a subclass calls it.
  ''' </summary>
  Protected Sub SetPosition()
    Dim vc As IViewController
    vc = ServiceContainer.GetService(Of IViewController)()
    If vc IsNot Nothing Then
      ' Both casts are DirectCast. A controller that is not an IController, or a model that is not
      ' an HDBPosition, throws instead of yielding Nothing.
      Me.m_Position = DirectCast(DirectCast(vc, IController).Model, HDBPosition)
    Else
      ' This branch is taken when no view controller is registered in the container.
      Me.m_Position = Nothing ' Set position to nothing for initizialisation process
    End If
  End Sub
#End Region ' Methods

#Region "Variables"

  ''' <summary>
  ''' These are the backing fields for ServiceContainer and CalculationKernelService. Subclasses
  ''' reach them only through those properties.
  ''' </summary>
  Private m_applicationService As IApplicationService
  Private m_calculationKernelService As CalculationKernelServices

#End Region ' Variables
End Class
