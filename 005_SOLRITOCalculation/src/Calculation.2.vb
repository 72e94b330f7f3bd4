' Chooses, rebuilds and runs a design-code-specific calculation strategy for the current position
' whenever model or plus-service properties that affect the choice change. The constructor wires
' the controller's property changes to both the provider and the input assignment, and also hooks
' the availability service's requests and the plus service's property changes. Each of these paths
' ends in SetDesignCodeCalculation, which unhooks the old strategy, builds a new one from the
' position's design-code string, hands it to the input assignment and refreshes both. Requests and
' property changes raised by the strategy surface as this provider's own events, except
' blade-column changes, which are written into the arrangement. StartCalculation and Clear push
' input through the input assignment before acting on the strategy.
Imports ASFrame.Extensions

Public Class CalculationStrategyProviderFactory

  ''' <summary>
  ''' Builds a new provider on every call; nothing is cached or shared between callers.
  ''' </summary>
  Public Shared Function GetCalculationStrategyProvider(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, notifyPropertyChangedController As ComponentModel.INotifyPropertyChanged) As SOLRITO.Contracts.ICalculationStrategyProvider
    Return New CalculationStrategyProvider(serviceContainer, notifyPropertyChangedController)
  End Function

End Class

Public Class CalculationStrategyProvider
  Implements SOLRITO.Contracts.ICalculationStrategyProvider
  Implements SellaVia.Common.IView

  Public Event Requesting(sender As Object, e As SOLRITO.Contracts.RequestEventArgs) Implements SOLRITO.Contracts.IRequesting.Requesting
  Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' The active strategy. It stays Nothing until a listed design code is seen, and it is replaced
  ''' as a whole rather than reused when the code or the arrangement changes.
  ''' </summary>
  Dim _DesignCodeCalculation As SOLRITO.Calculation.Kernel.IDesignCodeCalculation = Nothing
  Dim _Position As Project.HDBPosition = Nothing
  ''' <summary>
  ''' Design code the current strategy was built for, compared by the same-code shortcut in
  ''' SetDesignCodeCalculation(True).
  ''' </summary>
  Dim _CurrentDesignCode As String = String.Empty
  Dim _InputAssignment As SOLRITO.Calculation.IInputAssignment = Nothing
  ''' <summary>
  ''' Availability service from the kernel. Its Requesting event goes through the same forwarder as
  ''' the strategy's, so listeners tell the two apart only by sender.
  ''' </summary>
  Dim _AV As SOLRITO.Calculation.Kernel.clsHDB_Availability = Nothing

  Public Sub New(ByVal serviceContainer As SOLRITO.Contracts.IApplicationService, notifyPropertyChangedController As ComponentModel.INotifyPropertyChanged)
    ' Must come first because the input assignment below is constructed with this kernel service.
    CalculationKernelService = New SOLRITO.Calculation.Kernel.CalculationKernelServices(serviceContainer)

    m_notifyPropertyChangedController = notifyPropertyChangedController

    _InputAssignment = New SOLRITO.Calculation.InputAssignment(serviceContainer, CalculationKernelService)
    ' Assigning ServiceContainer also resolves ViewController, which ModelPropertyChanged reads,
    ' so this runs before the handlers below are attached.
    Me.ServiceContainer = serviceContainer

    m_CalculationService = serviceContainer.GetService(Of SOLRITO.Contracts.ICalculationService)
    AddHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf Me.ModelPropertyChanged
    AddHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf CType(_InputAssignment, SellaVia.Common.IView).ModelPropertyChanged

    If Not CalculationKernelService Is Nothing Then
      _AV = CalculationKernelService.GetService(Of SOLRITO.Calculation.Kernel.clsHDB_Availability)(GetType(SOLRITO.Calculation.Kernel.clsHDB_Availability))
      If Not _AV Is Nothing Then
        AddHandler _AV.Requesting, AddressOf Me.DesignCodeCalculation_Requesting
      End If
    End If

    m_plusService = serviceContainer.GetService(Of SOLRITO.Contracts.IPlusService)()
    If (Not m_plusService Is Nothing) Then
      ' The plus service must also implement INotifyPropertyChanged, otherwise this CType throws
      ' InvalidCastException.
      AddHandler CType(m_plusService, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.PlusService_PropertyChanged
    End If
  End Sub

  Public ReadOnly Property CalculationStrategy As SOLRITO.Contracts.ICalculationStrategy Implements SOLRITO.Contracts.ICalculationStrategyProvider.CalculationStrategy
    Get
      Return _DesignCodeCalculation
    End Get
  End Property

  Public ReadOnly Property Status As SOLRITO.Contracts.IStatus Implements SOLRITO.Contracts.ICalculationStrategyProvider.Status
    Get
      ' Without a strategy (a design code not listed in SetDesignCodeCalculation) the status is
      ' not OK.
      If _DesignCodeCalculation Is Nothing Then Return New Status
      Return _DesignCodeCalculation.Status
    End Get
  End Property

  ''' <summary>
  ''' Without a strategy the getter reports False and the setter drops the value. Every rebuild
  ''' copies ViewController.IsDataWritingBack instead, so a value set here does not outlive a
  ''' strategy change.
  ''' </summary>
  Public Property IsDataWritingBack As Boolean Implements SOLRITO.Contracts.ICalculationStrategyProvider.IsDataWritingBack
    Get
      If _DesignCodeCalculation Is Nothing Then
        Return False
      Else
        Return _DesignCodeCalculation.IsDataWritingBack
      End If

    End Get
    Set(value As Boolean)
      If Not _DesignCodeCalculation Is Nothing Then
        _DesignCodeCalculation.IsDataWritingBack = value
      End If
    End Set
  End Property

  Private m_serviceContainer As SOLRITO.Contracts.IApplicationService
  Private Property ServiceContainer As SOLRITO.Contracts.IApplicationService
    <DebuggerStepThrough()> Get
      Return m_serviceContainer
    End Get
    Set(value As SOLRITO.Contracts.IApplicationService)
      ' Setting Nothing leaves the previously resolved ViewController in place, because the lookup
      ' only runs for a non-null container.
      m_serviceContainer = value
      If Not ServiceContainer Is Nothing Then
        ViewController = ServiceContainer.GetService(Of SOLRITO.Contracts.IViewController)
      End If

    End Set
  End Property

  Dim m_viewController As SOLRITO.Contracts.IViewController = Nothing
  Private Property ViewController As SOLRITO.Contracts.IViewController
    <DebuggerStepThrough()> Get
      Return m_viewController
    End Get
    Set(value As SOLRITO.Contracts.IViewController)
      m_viewController = value
    End Set
  End Property

  Dim m_calculationKernelService As Kernel.CalculationKernelServices
  Private Property CalculationKernelService As Kernel.CalculationKernelServices
    <DebuggerStepThrough()> Get
      Return m_calculationKernelService
    End Get
    Set(value As Kernel.CalculationKernelServices)
      m_calculationKernelService = value
    End Set
  End Property

  Dim m_plusService As SOLRITO.Contracts.IPlusService
  Dim m_notifyPropertyChangedController As ComponentModel.INotifyPropertyChanged
  ''' <summary>
  ''' Only the listed property names matter. "IModel" reloads the position because the model object
  ''' itself was swapped, while the other names rebuild from the position already held.
  ''' "IsDataWritingBack" only copies the flag and never rebuilds.
  ''' </summary>
  Public Sub ModelPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements SellaVia.Common.IView.ModelPropertyChanged
    Select Case e.PropertyName
      Case "IModel" 'assignment has been changed
        _Position = ViewController.Model  'neu gesetzt
        SetDesignCodeCalculation()
      Case "Common.DesignCode", "Opening.xs", "Opening.ys", "Opening.dx", "Opening.dy", "OpeningList.Add", "OpeningList.Remove", "OpeningList.RemoveAt", "OpeningList.Clear", "OpeningList.Insert", "Arrangement.Art"
        SetDesignCodeCalculation()
      Case "IsDataWritingBack"
        If Not _DesignCodeCalculation Is Nothing Then
          _DesignCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack
        End If
    End Select

  End Sub

  Private m_CalculationService As SOLRITO.Contracts.ICalculationService
  ''' <summary>
  ''' The SIA 262 case reads the plus service, yet its options do not change the code string, so
  ''' these two names force a rebuild without the same-code shortcut. The overload called here does
  ''' not load _Position, so a position must already have been set. The calculation service is
  ''' cleared for every property name, not just these two.
  ''' </summary>
  Public Sub PlusService_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
    Select Case e.PropertyName
      Case "SIA262Option.CalculationOnHDB974", "IsActive"
        If Not m_plusService Is Nothing Then
          SetDesignCodeCalculation(False)
        End If
    End Select
    If Not Me.m_CalculationService Is Nothing Then
      Me.m_CalculationService.Clear()
    End If
  End Sub

  ''' <summary>
  ''' Does nothing without a strategy; otherwise it reassigns input, syncs the flag and refreshes
  ''' the strategy without starting it.
  ''' </summary>
  Public Sub Clear() Implements SOLRITO.Contracts.ICalculationStrategyProvider.Clear
    If Not _DesignCodeCalculation Is Nothing Then
      _InputAssignment.Assignment()
      _DesignCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack
      CType(_DesignCodeCalculation, SOLRITO.Contracts.IRefresh).Refresh()
    End If
  End Sub

  ''' <summary>
  ''' Each pass copies the view's flag, assigns input, starts, then resets the flag to False. If the
  ''' view flag is True and IsRepeated is True after the first pass and False after the second,
  ''' Start runs twice, both times with the flag True.
  ''' </summary>
  Public Sub StartCalculation() Implements SOLRITO.Contracts.ICalculationStrategyProvider.StartCalculation
    If Not _DesignCodeCalculation Is Nothing Then
      Dim calculation As Kernel.IDesignCodeCalculation
      Do
        calculation = _DesignCodeCalculation
        With calculation
          .IsDataWritingBack = ViewController.IsDataWritingBack
          _InputAssignment.Assignment()
          _DesignCodeCalculation.Start()
          .IsDataWritingBack = False
        End With
      Loop While calculation.IsRepeated
    End If
  End Sub

  Private Sub SetDesignCodeCalculation()

    ' Loads the position lazily for callers that arrive before IModel or Attach has set it.
    If _Position Is Nothing Then
      _Position = ViewController.Model  'neu gesetzt
    End If

    ' DURASteelShearHead arrangements, and any strategy currently wrapped in ETAVariantsCalculation, skip the
    ' same-code shortcut. The code string does not change when only Arrangement.Art changes, so
    ' without this the ETAD wrapper would survive a switch away from DURASteelShearHead.
    If _Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead Or TypeOf _DesignCodeCalculation Is Kernel.ETAVariantsCalculation Then
      'DURASteelShearHead has always ChangeDesignCode!!
      SetDesignCodeCalculation(False)
    Else
      SetDesignCodeCalculation(True)
    End If

  End Sub

  Private Sub SetDesignCodeCalculation(ByVal checkEqualsDesignCode As Boolean)
    ' For HDBS positions the current strategy and _CurrentDesignCode are left exactly as they
    ' were.
    If _Position.IsHDBS Then
      Exit Sub
    End If

    ' Same code and an existing strategy: keep the strategy and only run the same refresh sequence
    ' a rebuild ends with.
    If checkEqualsDesignCode AndAlso _CurrentDesignCode.Equals(_Position.Common.DesignCode) AndAlso Not _DesignCodeCalculation Is Nothing Then
      CType(_InputAssignment, SOLRITO.Contracts.IRefresh).Refresh()
      _DesignCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack
      CType(_DesignCodeCalculation, SOLRITO.Contracts.IRefresh).Refresh()
      Exit Sub
    End If

    ' The old strategy is unhooked before it is dropped, so its later events can no longer reach
    ' this provider or its listeners.
    If Not _DesignCodeCalculation Is Nothing Then
      RemoveHandler CType(_DesignCodeCalculation, SOLRITO.Contracts.IRequesting).Requesting, AddressOf Me.DesignCodeCalculation_Requesting
      RemoveHandler CType(_DesignCodeCalculation, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.DesignCodeCalculation_PropertyChanged
    End If
    _DesignCodeCalculation = Nothing

    ' A code not listed here (or none yet) leaves no strategy. Status is then not OK, while
    ' IsDataWritingBack, the refresh in Attach and StartCalculation simply do nothing.
    Select Case _Position.Common.DesignCode
      Case "HDB + DIN 1045-1", "DIN 1045-1"
        _DesignCodeCalculation = New Kernel.DIN1045_1Calculation(ServiceContainer, CalculationKernelService)
      Case "SWE"
        _DesignCodeCalculation = New Kernel.SWECalculation(ServiceContainer, CalculationKernelService)
      Case "BEL"
        _DesignCodeCalculation = New Kernel.BELCalculation(ServiceContainer, CalculationKernelService)
      Case "PL"
        _DesignCodeCalculation = New Kernel.PLCalculation(ServiceContainer, CalculationKernelService)
      Case "CZ"
        _DesignCodeCalculation = New Kernel.CZCalculation(ServiceContainer, CalculationKernelService)
      Case "HUN"
        _DesignCodeCalculation = New Kernel.HUNG2006Calculation(ServiceContainer, CalculationKernelService)
      Case "BS"
        _DesignCodeCalculation = New Kernel.BSCalculation(ServiceContainer, CalculationKernelService)
      Case "EC2FRA", "EC2A", "EC2D", "EC2ITA"
        _DesignCodeCalculation = New Kernel.Ec2FraCalculation(ServiceContainer, CalculationKernelService)
      Case "EC2SWE"
        _DesignCodeCalculation = New Kernel.Ec2SweCalculation(ServiceContainer, CalculationKernelService)
      Case "ETANOR"
        _DesignCodeCalculation = New Kernel.ETANORCalculation(ServiceContainer, CalculationKernelService)
      Case "ETAD"
        If _Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.DURASteelShearHead Then
          ' The DURASteelShearHead arrangement wraps the kernel ETAD calculation in variants, while other
          ' arrangements use the class from the ETA namespace.
          _DesignCodeCalculation = New Kernel.ETAVariantsCalculation(
          ServiceContainer,
          New Kernel.ETADCalculation(ServiceContainer, CalculationKernelService))
        Else
          _DesignCodeCalculation = New Kernel.ETA.ETADCalculation(ServiceContainer, CalculationKernelService)
        End If
      Case "ETAA"
        _DesignCodeCalculation = New Kernel.ETAACalculation(ServiceContainer, CalculationKernelService)
      Case "ETASWE"
        _DesignCodeCalculation = New Kernel.ETASWECalculation(ServiceContainer, CalculationKernelService)
      Case "ETA"
        _DesignCodeCalculation = New Kernel.ETACalculation(ServiceContainer, CalculationKernelService)
      Case "ETAFR"
        _DesignCodeCalculation = New Kernel.ETAFRCalculation(ServiceContainer, CalculationKernelService)
      Case "ETAIT"
        _DesignCodeCalculation = New Kernel.ETAITCalculation(ServiceContainer, CalculationKernelService)
      Case "ETANL"
        _DesignCodeCalculation = New Kernel.ETANLCalculation(ServiceContainer, CalculationKernelService)
      Case "ETAPL"
        _DesignCodeCalculation = New Kernel.ETAPLCalculation(ServiceContainer, CalculationKernelService)
      Case "ETAES"
        _DesignCodeCalculation = New Kernel.ETAESCalculation(ServiceContainer, CalculationKernelService)
      Case "ÖNorm97"
        _DesignCodeCalculation = New Kernel.OeNormCalculation(ServiceContainer, CalculationKernelService)
      Case "SIA 162"
        _DesignCodeCalculation = New Kernel.SIA162Calculation(ServiceContainer, CalculationKernelService)
      Case "SIA 262 03", "SIA 262"
        If Not Me.m_plusService Is Nothing AndAlso Me.m_plusService.Enabled AndAlso Me.m_plusService.SIA262Option.CalculationOnHDB974 Then
          _DesignCodeCalculation = New Kernel.HDB974.SIA262VariantsCalculation(ServiceContainer, CalculationKernelService)
        Else
          _DesignCodeCalculation = New Kernel.HDB974.SIA262VariantsCalculation(ServiceContainer, CalculationKernelService)
        End If
      Case "SIA 262:2013 03", "SIA 262:2013"
        _DesignCodeCalculation = New Kernel.SIA2622013VariantsCalculation(ServiceContainer, CalculationKernelService)
      Case "ESP"
        _DesignCodeCalculation = New Kernel.ESP_DAUCalculation(ServiceContainer, CalculationKernelService)
    End Select

    ' Passed on even when Nothing, so the input assignment also stops using the discarded
    ' strategy.
    _InputAssignment.DesignCodeCalculation = _DesignCodeCalculation

    ' Recorded even when no case matched. A later event with the same unknown code still skips the
    ' shortcut, because the strategy is Nothing, and yields Nothing again.
    _CurrentDesignCode = _Position.Common.DesignCode
    If Not _DesignCodeCalculation Is Nothing Then
      ' Hooked only for a freshly built strategy, which matches the unhooking above, so each
      ' strategy carries one subscription from this provider.
      AddHandler CType(_DesignCodeCalculation, SOLRITO.Contracts.IRequesting).Requesting, AddressOf Me.DesignCodeCalculation_Requesting
      AddHandler CType(_DesignCodeCalculation, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf Me.DesignCodeCalculation_PropertyChanged
      CType(_InputAssignment, SOLRITO.Contracts.IRefresh).Refresh()
      _DesignCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack
      CType(_DesignCodeCalculation, SOLRITO.Contracts.IRefresh).Refresh()
    End If
  End Sub

  Private Sub DesignCodeCalculation_Requesting(sender As Object, e As SOLRITO.Contracts.RequestEventArgs)
    OnRequesting(sender, e)
  End Sub

  Protected Sub OnRequesting(sender As Object, e As SOLRITO.Contracts.RequestEventArgs)
    RaiseEvent Requesting(sender, e)
  End Sub

  Protected Sub OnPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(sender, e)
  End Sub

  Public Sub DesignCodeCalculation_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
    Dim pn As String
    ' Strips every "word." prefix, so "Calc.Result.IsBladeColumn" becomes "IsBladeColumn" and a
    ' bare "IsBladeColumn" stays unchanged. Only the stripped name is matched; forwarded events
    ' keep the original name.
    pn = System.Text.RegularExpressions.Regex.Replace(e.PropertyName, "\w*\.", "")
    Select Case pn
      Case "IsBladeColumn"
        ' A strategy that raises IsBladeColumn must implement Contracts.IBladeColumn, or this
        ' CType throws InvalidCastException.
        With CType(_DesignCodeCalculation, Contracts.IBladeColumn)
          _Position.Arrangement.SetIsBladeColumn(.IsABladeColumn, .IsBBladeColumn)
        End With
      Case Else
        ' Re-raised with the strategy as sender, so listeners see the strategy rather than the
        ' provider as the source.
        OnPropertyChanged(sender, e)
    End Select

  End Sub

  ''' <summary>
  ''' Without a ViewController nothing happens. Otherwise the position is reloaded unconditionally,
  ''' replacing any earlier one, before the strategy is chosen and the controller handlers are
  ''' attached.
  ''' </summary>
  Public Sub Attach() Implements SOLRITO.Contracts.ICalculationStrategyProvider.Attach

    If Not ViewController Is Nothing Then

      _Position = ViewController.Model  'neu gesetzt
      SetDesignCodeCalculation()

      AddHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf Me.ModelPropertyChanged
      AddHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf CType(_InputAssignment, SellaVia.Common.IView).ModelPropertyChanged
      If Not _DesignCodeCalculation Is Nothing Then
        CType(_InputAssignment, SOLRITO.Contracts.IRefresh).Refresh()
        _DesignCodeCalculation.IsDataWritingBack = ViewController.IsDataWritingBack
        CType(_DesignCodeCalculation, SOLRITO.Contracts.IRefresh).Refresh()
      End If
    End If

  End Sub


  ''' <summary>
  ''' Removes only the two controller subscriptions. Handlers on the availability service, the plus
  ''' service and the current strategy stay attached.
  ''' </summary>
  Public Sub Detach() Implements SOLRITO.Contracts.ICalculationStrategyProvider.Detach

    If Not ViewController Is Nothing Then
      RemoveHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf Me.ModelPropertyChanged
      RemoveHandler m_notifyPropertyChangedController.PropertyChanged, AddressOf CType(_InputAssignment, SellaVia.Common.IView).ModelPropertyChanged
    End If

  End Sub

End Class


'Defines the DesignCodeStatus of the Calculation
Public Class Status
  Implements SOLRITO.Contracts.IStatus

  Public Sub New()

  End Sub
  ''' <summary>
  ''' Starts False, which is what the provider returns as its status when it has no strategy; only
  ''' setOK can change it.
  ''' </summary>
  Private _OK As Boolean = False
  Public ReadOnly Property OK() As Boolean Implements SOLRITO.Contracts.IStatus.OK
    Get
      Return _OK
    End Get
  End Property

  ''' <summary>
  ''' Write-only, so consumers of the IStatus contract read OK while the flag is changed through
  ''' this setter.
  ''' </summary>
  Public WriteOnly Property setOK As Boolean
    Set(ByVal value As Boolean)
      _OK = value
    End Set
  End Property


End Class

Public Class CalculationFactory
  Implements SellaVia.Common.IServiceFactory

  ''' <summary>
  ''' Returns a new Calculation instance on each call.
  ''' </summary>
  Public Function CreateService() As SellaVia.Common.IService Implements SellaVia.Common.IServiceFactory.CreateService
    Return New Calculation
  End Function

End Class
