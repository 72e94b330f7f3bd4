' Runs several SIA2622013Calculation variants of one punching calculation and exposes the chosen
' one through the design-code and result interfaces, most of whose members simply cast and
' delegate to m_SelectedVariant. The constructor creates one base variant. Start rebuilds
' m_Variants from the current selection and, for some arrangement types, adds one
' binary-serialized clone per allowable steel shear head. It then runs each variant, picks the
' cheapest error-free one or the one matching the position's marking, and re-targets event
' forwarding. Requesting and PropertyChanged of the variant wired as selected are re-raised from
' this object. External validation messages are rebuilt after each change of selection.
Imports ASFrame.Extensions
Imports Pririra.Contracts
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.TestWriter.Contracts
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Public Class SIA2622013VariantsCalculation
  Implements IDesignCodeVariantsCalculation
  Implements IAnchorDistanceZoneC
  Implements IRefresh

  ''' <summary>
  ''' Raised both for changes forwarded from the wired variant, which keep their original sender and
  ''' args, and for this object's own changes, whose property name is prefixed with the type name.
  ''' </summary>
  Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
  Public Event Requesting(sender As Object, e As RequestEventArgs) Implements IRequesting.Requesting


  ''' <summary>
  ''' Assigned from the view controller's Model when ViewController is set. Start reads the
  ''' arrangement and steel shear head settings from it, so Start needs the IViewController service
  ''' to return a controller whose Model is an HDBPosition.
  ''' </summary>
  Private m_Position As SOLRITO.Project.HDBPosition = Nothing
  Private m_viewController As IViewController = Nothing
  ''' <summary>
  ''' The constructor and Start both put the current selection in first. Refresh always falls back
  ''' to index 0, and SelectedVariantIndex is an index into this list.
  ''' </summary>
  Private m_Variants As New List(Of IDesignCodeCalculation)
  ''' <summary>
  ''' Almost every result and blade-column member casts this field, so with no selection they fail
  ''' on the member access. SelectedVariantIndex and AnchorDistanceZoneC handle Nothing explicitly.
  ''' </summary>
  Private m_SelectedVariant As IDesignCodeCalculation = Nothing
  Private m_SteelShearHeadService As ISteelShearHeadService = Nothing
  Private m_StudrailPositionService As IStudrailPositionService
  Private m_applicationService As IApplicationService
  ''' <summary>
  ''' Fetched once in the constructor. When present and Enabled, Start copies the manual pre-factor
  ''' and shared-critical-section settings from the position into the variants; otherwise these are
  ''' switched off.
  ''' </summary>
  Private m_PlusVersion As IPlusService = Nothing

#Region "Properties"
  ''' <summary>
  ''' Holds no state of its own; reads and writes go straight to the selected variant.
  ''' </summary>
  Public Property IsDataWritingBack() As Boolean Implements IDesignCodeVariantsCalculation.IsDataWritingBack
    Get
      Return m_SelectedVariant.IsDataWritingBack
    End Get
    Set(value As Boolean)
      m_SelectedVariant.IsDataWritingBack = value
    End Set
  End Property

  Public ReadOnly Property IsRepeated As Boolean Implements IDesignCodeVariantsCalculation.IsRepeated
    Get
      Return m_SelectedVariant.IsRepeated
    End Get
  End Property

  Public ReadOnly Property Status As IStatus Implements IDesignCodeVariantsCalculation.Status
    Get
      Return m_SelectedVariant.Status
    End Get
  End Property
  Protected ReadOnly Property StudrailPosition() As IStudrailPositionService
    Get
      ' Fetched lazily on first use. If the container returns Nothing, the lookup is repeated on
      ' every access.
      If m_StudrailPositionService Is Nothing Then m_StudrailPositionService = ServiceContainer.GetService(Of IStudrailPositionService)()
      Return m_StudrailPositionService
    End Get
  End Property

  Public Property SelectedVariant As IDesignCodeCalculation Implements IDesignCodeVariantsCalculation.SelectedVariant
    Get
      Return m_SelectedVariant
    End Get
    Set(value As IDesignCodeCalculation)

      ' Reference comparison: assigning the instance already selected does nothing and raises no
      ' event.
      If (m_SelectedVariant Is value) = False Then
        If m_SelectedVariant IsNot Nothing Then
          ' Handlers are moved from the old variant to the new one, so only the newly selected
          ' variant's events are forwarded and none are forwarded twice.
          RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
          RemoveHandler DirectCast(m_SelectedVariant, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        End If
        m_SelectedVariant = value

        If m_SelectedVariant IsNot Nothing Then
          AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
          AddHandler DirectCast(m_SelectedVariant, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        End If
        ' The new selection is treated as a SIA2622013Calculation and its perimeters are
        ' recomputed before positions and messages are derived from it.
        CType(m_SelectedVariant, SIA2622013Calculation).RefreshPerimeters()
        ' Studrail positions are rebuilt only when there is a choice of variants. The second
        ' argument passes the variant's lsExisting increased by 50.0.
        If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
          StudrailPosition.Create(CType(m_SelectedVariant, SIA2622013Calculation).Combination, CType(m_SelectedVariant, SIA2622013Calculation).lsExisting + 50.0, CType(m_SelectedVariant, SIA2622013Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA2622013Calculation).SteelShearHead)
        End If
        CalculationMessagesRefresh()
        ' Through OnPropertyChanged(String) this goes out as
        ' "SIA2622013VariantsCalculation.SelectedVariant".
        OnPropertyChanged("SelectedVariant")
      End If
    End Set
  End Property

  Public Property SelectedVariantIndex() As Integer Implements IDesignCodeVariantsCalculation.SelectedVariantIndex
    Get
      ' Returns -1 with no selection. IndexOf also gives -1 if the selected variant is not in
      ' m_Variants.
      If m_SelectedVariant Is Nothing Then
        Return -1
      Else
        Return m_Variants.IndexOf(m_SelectedVariant)
      End If
    End Get
    Set(value As Integer)
      ' Out-of-range values are ignored silently. With three variants, setting 3 or -1 leaves the
      ' selection unchanged; setting 1 goes through the SelectedVariant setter with all its side
      ' effects.
      If (value > -1) And (value < m_Variants.Count) Then
        SelectedVariant = m_Variants(value)
      End If
    End Set
  End Property

  Public ReadOnly Property Variants As System.Collections.Generic.IList(Of IDesignCodeCalculation) Implements IDesignCodeVariantsCalculation.Variants
    Get
      ' Returns the live list, not a copy, so callers see Start's additions and removals.
      Return m_Variants
    End Get
  End Property

#Region "IBladeColumn"
  Public ReadOnly Property a1 As Double Implements IBladeColumn.a1
    Get
      Return CType(m_SelectedVariant, IBladeColumn).a1
    End Get
  End Property
  Public ReadOnly Property b1 As Double Implements IBladeColumn.b1
    Get
      Return CType(m_SelectedVariant, IBladeColumn).b1
    End Get
  End Property
  Public ReadOnly Property IsABladeColumn As Boolean Implements IBladeColumn.IsABladeColumn
    Get
      Return CType(m_SelectedVariant, IBladeColumn).IsABladeColumn
    End Get
  End Property
  Public ReadOnly Property IsBBladeColumn As Boolean Implements IBladeColumn.IsBBladeColumn
    Get
      Return CType(m_SelectedVariant, IBladeColumn).IsBBladeColumn
    End Get
  End Property
#End Region

#Region "CalculationResults"

  Public ReadOnly Property IsReinforcementNessessary As Boolean Implements ICalculationResults.IsReinforcementNessessary
    Get
      Return CType(m_SelectedVariant, ICalculationResults).IsReinforcementNessessary
    End Get
  End Property

#End Region


  ''' <summary>
  ''' Like the other result properties, answered by whichever variant is currently selected.
  ''' </summary>
  Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceInSide
    Get
      Return CType(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceInSide
    End Get
  End Property

  Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
    Get
      Return CType(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceOutSide
    End Get
  End Property


  Public ReadOnly Property StudrailPositions As IStudrailPositions Implements ICalculationResults.StudrailPositions
    Get
      Return CType(m_SelectedVariant, ICalculationResults).StudrailPositions
    End Get
  End Property

  Public ReadOnly Property StudrailType As String Implements ICalculationResults.StudrailType
    Get
      Return CType(m_SelectedVariant, ICalculationResults).StudrailType
    End Get
  End Property



  Public ReadOnly Property StudrailTypeBetween As String Implements ICalculationResultsHDB.StudrailTypeBetween
    Get
      Return CType(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeBetween
    End Get
  End Property

  Public ReadOnly Property StudrailTypeInside As String Implements ICalculationResultsHDB.StudrailTypeInside
    Get
      Return CType(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeInside
    End Get
  End Property

  Public ReadOnly Property StudrailTypeOutside As String Implements ICalculationResultsHDB.StudrailTypeOutside
    Get
      Return CType(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeOutside
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The base variant gets the service container directly from the parameter. ServiceContainer is
  ''' assigned afterwards, so the variant's constructor cannot depend on this object's property.
  ''' </summary>
  Public Sub New(serviceContainer As IApplicationService, calculationKernelService As CalculationKernelServices)
    m_SelectedVariant = New SIA2622013Calculation(serviceContainer, calculationKernelService)
    Me.ServiceContainer = serviceContainer

    AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
    AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

    ' m_Variants starts with exactly this base variant, already wired for event forwarding.
    m_Variants.Add(m_SelectedVariant)
    m_PlusVersion = serviceContainer.GetService(Of IPlusService)
  End Sub

  Public Property ServiceContainer As IApplicationService Implements IDesignCodeVariantsCalculation.ServiceContainer
    <DebuggerStepThrough()> Get
      Return m_applicationService
    End Get
    Private Set(value As IApplicationService)
      m_applicationService = value
    End Set
  End Property

  Public Property ViewController As IViewController
    <DebuggerStepThrough()> Get
      Return m_viewController
    End Get
    Private Set(value As IViewController)
      ' The setter is private; Start assigns it. The Model is cast to HDBPosition, so a model of
      ' another type throws InvalidCastException.
      m_viewController = value
      If Me.ViewController IsNot Nothing Then
        m_Position = CType(m_viewController.Model, SOLRITO.Project.HDBPosition)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Tracks the messages this object added to the validation service, so the next
  ''' CalculationMessagesRefresh can remove exactly those before adding new ones.
  ''' </summary>
  Private m_ValidationMessages As List(Of IValidationMessage) = New List(Of IValidationMessage)

  ''' <summary>
  ''' Deep-copies a variant by serializing it to memory and deserializing it again. Returns Nothing
  ''' for Nothing.
  ''' </summary>
  Private Function CloneData(base As SIA2622013Calculation) As SIA2622013Calculation
    Dim result As SIA2622013Calculation
    If base Is Nothing Then
      result = Nothing
    Else
      ' Handlers are detached during the copy so the base's event delegates pointing at this
      ' object are not in the serialized graph. They are attached again afterwards; the clone is
      ' returned unsubscribed.
      RemoveHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting
      RemoveHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
      Dim stream As New MemoryStream()
      Dim formatter As New BinaryFormatter()
      formatter.Serialize(stream, base)
      stream.Seek(0, SeekOrigin.Begin)
      Dim copy As SIA2622013Calculation = CType(formatter.Deserialize(stream), SIA2622013Calculation)
      ' The service references are copied from the base onto the clone, so the clone shares the
      ' base's service objects rather than relying on what came out of the stream.
      copy.ServiceContainer = base.ServiceContainer
      copy.CalculationKernelService = base.CalculationKernelService
      result = copy
      stream.Close()
      AddHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting
      AddHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
    End If
    Return result
  End Function

  Public Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
    CType(m_SelectedVariant, ISetStudAvailable).SetStudAvailable()

  End Sub

  ''' <summary>
  ''' Each call fetches services anew; assigning ViewController also refreshes m_Position.
  ''' </summary>
  Public Sub Start() Implements IDesignCodeVariantsCalculation.Start
    m_SteelShearHeadService = ServiceContainer.GetService(Of ISteelShearHeadService)
    ViewController = ServiceContainer.GetService(Of IViewController)
    ' The list is rebuilt from the current selection alone, dropping clones left over from an
    ' earlier Start.
    m_Variants.Clear()
    m_Variants.Add(m_SelectedVariant)

    ' The manual pre-factor is used only with Plus enabled and requested on the position.
    ' Otherwise it is switched off and set to -1. Clones made below inherit this setting.
    If (m_PlusVersion IsNot Nothing AndAlso m_PlusVersion.Enabled) AndAlso m_Position.StealShearHead.IsPreFactorManually Then
      CType(m_SelectedVariant, SIA2622013Calculation).IsPreFactorManually = True
      CType(m_SelectedVariant, SIA2622013Calculation).PreFactorManually = m_Position.StealShearHead.PreFactorManually
    Else
      CType(m_SelectedVariant, SIA2622013Calculation).IsPreFactorManually = False
      CType(m_SelectedVariant, SIA2622013Calculation).PreFactorManually = -1
    End If
    ' Clones are produced for HDBcomplete and for arrangement value 9.
    If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDBcomplete Or m_Position.Arrangement.Art = CType(9, SOLRITO.Contracts.EnumDictionary.HDBArt) Then
      ' EurOpilz
      CType(m_SelectedVariant, SIA2622013Calculation).HDBArt = Kernel.EnumDictionary.eHDBArt.HDBcomplete
      ' Each clone gets one allowable steel shear head. Both a and b are taken from the head's X
      ' dimension in mm, and cSSH from the position's c in mm.
      If m_SteelShearHeadService.Selection Then
        For ii = 0 To m_SteelShearHeadService.AllowableSteelShearHeads.Count - 1
          Dim [Variant] As SIA2622013Calculation = Me.CloneData(CType(m_SelectedVariant, SIA2622013Calculation))
          With [Variant]
            .SteelShearHead = m_SteelShearHeadService.AllowableSteelShearHeads(ii)
            .UnitCase = 1
            .cSSH = m_Position.StealShearHead.c(Linear.mm)
            .a = .SteelShearHead.X.Value(Linear.mm)
            .b = .SteelShearHead.X.Value(Linear.mm)

            .WithSteelShearHead = True
            .HDBArt = Kernel.EnumDictionary.eHDBArt.HDBcomplete
            If (m_PlusVersion IsNot Nothing AndAlso m_PlusVersion.Enabled) AndAlso m_Position.StealShearHead.IsSharedCriticalSectionAllowed Then
              .IsSharedCriticalSectionAllowed = True
            Else
              .IsSharedCriticalSectionAllowed = False
            End If
          End With
          m_Variants.Add([Variant])
        Next
      End If
    End If
    'Stud automatic
    Dim StudAutomatic As IDesignCodeCalculation = m_SelectedVariant

    ' Every variant is run in order. ShowMessage is on only when there is a single variant.
    ' m_SelectedVariant is pointed at each variant in turn without rewiring handlers, so the
    ' delegating members answer for the variant being run.
    For ii = 0 To m_Variants.Count - 1
      Dim v As SIA2622013Calculation = CType(m_Variants(ii), SIA2622013Calculation)
      v.ShowMessage = (m_Variants.Count = 1)
      v.IsFirstCalculationVariant = (ii = 0)
      m_SelectedVariant = m_Variants(ii)
      v.Refresh()

      m_Variants(ii).Start()

      ' A repeated run ends Start at once. The selection stays on that variant, the forwarding
      ' handlers move to it from the base, and cost selection and the message refresh are skipped.
      If m_Variants(ii).IsRepeated = True Then
        If (m_SelectedVariant Is StudAutomatic) = False Then
          RemoveHandler DirectCast(StudAutomatic, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
          RemoveHandler DirectCast(StudAutomatic, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
          AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
          AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        End If
        Exit Sub
      End If
    Next

    '? Send selected Variant to Refresh 
    m_SelectedVariant = StudAutomatic

    'Remove if no selection in Studauto
    If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDBcomplete Then
      ' With HDBcomplete and any opening flagged, the base variant is removed, so the cost search
      ' below considers only the steel shear head clones.
      If (m_Position.StealShearHead.IsOpeningTop = True Or m_Position.StealShearHead.IsOpeningBottom = True) Or (m_Position.StealShearHead.IsOpeningLeft = True Or m_Position.StealShearHead.IsOpeningRight = True) Then
        m_Variants.Remove(m_SelectedVariant)
      End If
    End If

    'Current Variant
    Dim fCosts As Double = Double.MaxValue
    ' Picks the lowest Costs among variants with ErrNr 0. Ties keep the earlier one because the
    ' comparison is strict: costs 120, 95, 95 select index 1. If none is error-free, nothing is
    ' picked and the selection stays the base variant.
    Dim ObjCurrent As SIA2622013Calculation = Nothing
    For ii = 0 To m_Variants.Count - 1
      Dim Obj As SIA2622013Calculation = CType(m_Variants(ii), SIA2622013Calculation)
      If (Obj.ErrNr = 0) And (Obj.Costs < fCosts) Then
        fCosts = Obj.Costs
        ObjCurrent = Obj
      End If
    Next

    ' When data is being written back, a variant whose steel shear head name equals the position's
    ' marking overrides the cost choice, even if it has errors. The first match wins.
    If m_viewController.IsDataWritingBack = True AndAlso m_Variants.Count > 1 Then
      For ii = 0 To m_Variants.Count - 1
        Dim Obj As SIA2622013Calculation = CType(m_Variants(ii), SIA2622013Calculation)
        If (
          (m_Position.StealShearHead IsNot Nothing AndAlso m_Position.StealShearHead.Marking.Length > 0) And
             Obj.SteelShearHead IsNot Nothing) AndAlso m_Position.StealShearHead.Marking = Obj.SteelShearHead.Name Then
          ObjCurrent = Obj
          Exit For
        End If
      Next
    End If

    'Set Best Variant
    If ObjCurrent IsNot Nothing Then
      ' m_SelectedVariant was reset to the base variant above, so handlers move from the base to
      ' the winner. If the winner is the base, they are removed and re-added unchanged.
      If m_SelectedVariant IsNot Nothing Then
        RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
        RemoveHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
      End If
      m_SelectedVariant = ObjCurrent

      AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
      AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
      CType(m_SelectedVariant, IRefresh).Refresh()
      If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
        StudrailPosition.Create(CType(m_SelectedVariant, SIA2622013Calculation).Combination, CType(m_SelectedVariant, SIA2622013Calculation).lsExisting + 50.0, CType(m_SelectedVariant, SIA2622013Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA2622013Calculation).SteelShearHead)
      End If
    End If

    ' If openings removed the base variant and the selection still has no steel shear head, the
    ' base is appended back to the end of the list and refreshed. Unless data is being written
    ' back, the user gets an OK request keyed "SelectionOfAnEuropilzIsNotPossible".
    If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDBcomplete Then
      If (m_Position.StealShearHead.IsOpeningTop = True Or m_Position.StealShearHead.IsOpeningBottom = True) Or (m_Position.StealShearHead.IsOpeningLeft = True Or m_Position.StealShearHead.IsOpeningRight = True) Then
        If CType(m_SelectedVariant, SIA2622013Calculation).SteelShearHead Is Nothing Then
          m_Variants.Add(m_SelectedVariant)
          CType(m_SelectedVariant, IRefresh).Refresh()
          If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
            StudrailPosition.Create(CType(m_SelectedVariant, SIA2622013Calculation).Combination, CType(m_SelectedVariant, SIA2622013Calculation).lsExisting + 50.0, CType(m_SelectedVariant, SIA2622013Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA2622013Calculation).SteelShearHead)
          End If
          If (CType(m_SelectedVariant, SIA2622013Calculation).IsDataWritingBack = False) Then
            OnRequesting(Me, New RequestEventArgs(New ParameterRequest(Of OkRequest)("SelectionOfAnEuropilzIsNotPossible", OkRequest.Ok)))
          End If
        End If
      End If
    End If
    ' The perimeter refresh runs on the final selection only when several variants exist.
    If m_Variants.Count > 1 Then
      'Problem by calculating between perimetre
      CType(m_SelectedVariant, SIA2622013Calculation).RefreshPerimeters()
    End If
    CalculationMessagesRefresh()
  End Sub

#Region "IBladeColumn"
  Public Function IsBladeColumn() As Boolean Implements IBladeColumn.IsBladeColumn
    Return CType(m_SelectedVariant, IBladeColumn).IsBladeColumn
  End Function
#End Region

  ''' <summary>
  ''' Resets the selection to the first list entry, rewiring handlers if it changes, and refreshes
  ''' it. Unlike the SelectedVariant setter, this raises no SelectedVariant change and does not
  ''' touch studrail positions or messages.
  ''' </summary>
  Public Sub Refresh() Implements Contracts.IRefresh.Refresh, IDesignCodeCalculation.Refresh
    If (m_SelectedVariant Is m_Variants(0)) = False Then
      If m_SelectedVariant IsNot Nothing Then
        RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
        RemoveHandler DirectCast(m_SelectedVariant, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
      End If
      m_SelectedVariant = m_Variants(0)

      AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
      AddHandler DirectCast(m_SelectedVariant, ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
    End If
    CType(m_SelectedVariant, IRefresh).Refresh()
  End Sub

  Private Sub SIA262_Calculation_AnordnungIsModified()

  End Sub
#Region "Requesting"
  ''' <summary>
  ''' Forwards with the variant as sender, so listeners can tell which calculation asked.
  ''' </summary>
  Private Sub DesignCodeCalculation_Requesting(sender As Object, e As RequestEventArgs)
    OnRequesting(sender, e)
  End Sub
  Protected Sub OnRequesting(sender As Object, e As RequestEventArgs)
    RaiseEvent Requesting(sender, e)
  End Sub

#End Region

#Region "IPropertyChanged"
  Public Sub DesignCodeCalculation_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    OnPropertyChanged(sender, e)
  End Sub
  Protected Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(sender, e)
  End Sub
  Protected Sub OnPropertyChanged(info As String)
    ' For info "SelectedVariant" the event name becomes
    ' "SIA2622013VariantsCalculation.SelectedVariant".
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
  End Sub
#End Region

  ''' <summary>
  ''' Returns -1 when no variant is selected. zcf and zdf below have no such guard.
  ''' </summary>
  Public ReadOnly Property AnchorDistanceZoneC As Double Implements IAnchorDistanceZoneC.AnchorDistanceZoneC
    Get
      If (Me.SelectedVariant IsNot Nothing) Then
        Return (DirectCast(Me.SelectedVariant, SOLRITO.Contracts.IAnchorDistanceZoneC)).AnchorDistanceZoneC
      End If
      Return -1
    End Get
  End Property

  Public ReadOnly Property zcf As Double Implements IAnchorDistanceZoneC.zcf
    Get
      Return DirectCast(Me.SelectedVariant, IAnchorDistanceZoneC).zcf
    End Get
  End Property

  Public ReadOnly Property zdf As Double Implements IAnchorDistanceZoneC.zdf
    Get
      Return DirectCast(Me.SelectedVariant, IAnchorDistanceZoneC).zdf
    End Get
  End Property

  ''' <summary>
  ''' Answered by the selected variant, like the results.
  ''' </summary>
  Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
    Return DirectCast(m_SelectedVariant, IServiceProvider).GetService(serviceType)
  End Function

  ''' <summary>
  ''' Removes the messages added last time, then adds at most one new message for the selected
  ''' variant. A message is added only when that variant uses a steel shear head and its ErrorID is
  ''' 1200, which maps to error 99999 about split perimeter sections. Any other ErrorID adds
  ''' nothing.
  ''' </summary>
  Private Sub CalculationMessagesRefresh()
    ' The validation service is used without a Nothing check, so the container must provide one.
    Dim validationService = ServiceContainer.GetService(Of IValidationService)()

    For Each item In m_ValidationMessages
      validationService.RemoveExternalMessage(item)
    Next
    m_ValidationMessages.Clear()

    If Me.m_SelectedVariant IsNot Nothing Then
      Dim result = DirectCast(Me.m_SelectedVariant, SIA2622013Calculation)
      If result IsNot Nothing Then
        If result.WithSteelShearHead Then
          If result.ErrorID > 0 Then
            Dim message As IValidationMessage = Nothing

            Select Case result.ErrorID
              Case 1200
                message = New SOLRITO.DependencyRules.ValidationMessage() With {
                                                                           .ID = 99999,
                                                                           .PropertyName = String.Empty,
                                                                           .Text = My.Resources.WhenUsingSteelshearheadSplitPerimeterSectionsAreNotAllowed,
                                                                           .Type = EValidationType.Error,
                                                                           .DepencyProperty = String.Empty
                                                                           }
            End Select

            If message IsNot Nothing Then
              m_ValidationMessages.Add(message)
              validationService.AddExternalMessage(message)
            End If
          End If
        End If
      End If
    End If
  End Sub
End Class
