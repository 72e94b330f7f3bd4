' Presents one or more SIA262Calculation objects as selectable variants and passes results,
' requests, property changes and services through from whichever variant is selected. Start
' rebuilds the variant list from the current selection. For the HDB2er3er and HDB2auf1
' arrangements, when steel shear heads are selected, it adds one serialized clone per allowable
' shear head. It then starts every variant and selects the cheapest error-free one, or, when
' writing data back, the one whose shear head name matches the stored marking. Only the selected
' variant's events are subscribed, so each change of selection moves the handlers, refreshes the
' variant, rebuilds studrail positions when alternatives exist and republishes validation
' messages.
Imports System.ComponentModel
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports SOLRITO.Calculation.Kernel.HDB974

Public Class SIA262VariantsCalculation
    Implements IDesignCodeVariantsCalculation
    Implements IPerimeterDimensions
    Implements IRequesting
    Implements INotifyPropertyChanged
    Implements IRefresh

#Region "Events"
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Re-raised with the original variant as sender for requests from the selected variant, and
    ''' with this object as sender for the request Start raises itself.
    ''' </summary>
    Public Event Requesting(sender As Object, e As RequestEventArgs) Implements IRequesting.Requesting
#End Region

#Region "Members"
    ''' <summary>
    ''' Cached from the view controller's model when ViewController is assigned; Start reads it, so
    ''' Start must assign ViewController first.
    ''' </summary>
    Private m_Position As Project.HDBPosition = Nothing
    Private m_viewController As IViewController = Nothing
    ''' <summary>
    ''' Starts with the constructor's calculation; Start clears it and rebuilds it, and Refresh
    ''' falls back to its first entry.
    ''' </summary>
    Private m_Variants As New List(Of IDesignCodeCalculation)
    ''' <summary>
    ''' The only variant whose Requesting and PropertyChanged events this object handles; every
    ''' replacement detaches the old handlers before attaching new ones.
    ''' </summary>
    Private m_SelectedVariant As IDesignCodeCalculation = Nothing
    Private m_SteelShearHeadService As ISteelShearHeadService = Nothing
    Private m_StudrailPositionService As IStudrailPositionService
    Private m_applicationService As IApplicationService
    ''' <summary>
    ''' Resolved once in the constructor; when it is missing or not enabled, the manual pre-factor
    ''' and the shared critical section are forced off on every variant.
    ''' </summary>
    Private m_PlusVersion As IPlusService = Nothing
    ''' <summary>
    ''' Messages this object has pushed into the validation service, kept so they can be withdrawn
    ''' before new ones are added.
    ''' </summary>
    Private m_ValidationMessages As List(Of IValidationMessage) = New List(Of IValidationMessage)
#End Region

    ''' <summary>
    ''' Creates a single initial variant and subscribes to it, so the forwarding members work before
    ''' Start has run.
    ''' </summary>
    Sub New(applicationService As IApplicationService, calculationKernelService As CalculationKernelServices)
        MyBase.New()
        m_SelectedVariant = New SIA262Calculation(applicationService, calculationKernelService)
        ' Set before anything else asks for services; the property setter is private, so this is
        ' the only assignment.
        ServiceContainer = applicationService

        AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
        AddHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        m_Variants.Add(m_SelectedVariant)
        m_PlusVersion = applicationService.GetService(Of IPlusService)
    End Sub

#Region "Properties"
    Public Property IsDataWritingBack As Boolean Implements IDesignCodeVariantsCalculation.IsDataWritingBack
        Get
            Return m_SelectedVariant.IsDataWritingBack
        End Get
        Set(value As Boolean)
            m_SelectedVariant.IsDataWritingBack = value
        End Set
    End Property 'IsDataWritingBack


    Public ReadOnly Property IsRepeated As Boolean Implements IDesignCodeVariantsCalculation.IsRepeated
        Get
            Return m_SelectedVariant.IsRepeated
        End Get
    End Property 'IsRepeated


    Public ReadOnly Property Status As IStatus Implements IDesignCodeVariantsCalculation.Status
        Get
            Return m_SelectedVariant.Status
        End Get
    End Property
#Region "SelectedVariant"
    ''' <summary>
    ''' Resolved lazily; if the container returns Nothing, it is asked again on the next access.
    ''' </summary>
    Protected ReadOnly Property StudrailPosition As IStudrailPositionService
        Get
            If m_StudrailPositionService Is Nothing Then
                m_StudrailPositionService = ServiceContainer.GetService(Of IStudrailPositionService)
            End If
            Return m_StudrailPositionService
        End Get
    End Property
    Public Property SelectedVariant As IDesignCodeCalculation Implements IDesignCodeVariantsCalculation.SelectedVariant
        Get
            Return m_SelectedVariant
        End Get
        Set(value As IDesignCodeCalculation)
            ' Assigning the instance already selected does nothing, so no refresh and no
            ' PropertyChanged follow.
            If Not m_SelectedVariant Is value Then
                If Not m_SelectedVariant Is Nothing Then
                    RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                    RemoveHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If
                m_SelectedVariant = value

                If Not m_SelectedVariant Is Nothing Then
                    AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                    AddHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If

                ' The new selection is refreshed before studrail positions and messages are
                ' derived from it.
                CType(m_SelectedVariant, IRefresh).Refresh()
                ' With only one variant the studrail position service is not called here; the
                ' variant must be a SIA262Calculation for the casts to succeed.
                If m_Variants.Count > 1 Then
                    If Not StudrailPosition Is Nothing Then
                        StudrailPosition.Create(CType(m_SelectedVariant, SIA262Calculation).Combination, CType(m_SelectedVariant, SIA262Calculation).lsExisting + 50, CType(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                    End If
                End If

                CalculationMessagesRefresh()
                ' Listeners receive the name prefixed with the type name, e.g.
                ' "SIA262VariantsCalculation.SelectedVariant".
                OnPropertyChanged("SelectedVariant")
            End If
        End Set
    End Property 'SelectedVariant

    ''' <summary>
    ''' Gives -1 when nothing is selected, and also when the selection is not in the list, which
    ''' Start can cause by removing the base variant.
    ''' </summary>
    Public Property SelectedVariantIndex As Integer Implements IDesignCodeVariantsCalculation.SelectedVariantIndex
        Get
            If m_SelectedVariant Is Nothing Then
                Return -1
            Else
                Return m_Variants.IndexOf(m_SelectedVariant)
            End If
        End Get
        Set(value As Integer)
            ' Out-of-range values are ignored; with three variants, setting 3 or -1 leaves the
            ' selection unchanged.
            If value > -1 And value < m_Variants.Count Then
                SelectedVariant = m_Variants(value)
            End If

        End Set
    End Property 'SelectedVariantIndex

    ''' <summary>
    ''' Returns the live list, so changes made by callers affect SelectedVariantIndex and what
    ''' Refresh selects.
    ''' </summary>
    Public ReadOnly Property Variants As IList(Of IDesignCodeCalculation) Implements IDesignCodeVariantsCalculation.Variants
        Get
            Return m_Variants
        End Get
    End Property
#End Region

#Region "ISteelReinforcement"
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

    ''' <summary>
    ''' a0, b0 and roundAngle need the selected variant to be a SIA262Calculation; roundAngle is
    ''' read from its delta.
    ''' </summary>
    Public ReadOnly Property a0 As Double Implements IPerimeterDimensions.a0
        Get
            Return CType(m_SelectedVariant, SIA262Calculation).a0
        End Get
    End Property

    Public ReadOnly Property b0 As Double Implements IPerimeterDimensions.b0
        Get
            Return CType(m_SelectedVariant, SIA262Calculation).b0
        End Get
    End Property

    Public ReadOnly Property roundAngle As Double Implements IPerimeterDimensions.roundAngle
        Get
            Return CType(m_SelectedVariant, SIA262Calculation).delta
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
    Public ReadOnly Property IsReinforcementNessessary As Boolean Implements ICalculationResults.IsReinforcementNessessary
        Get
            Return CType(m_SelectedVariant, ICalculationResults).IsReinforcementNessessary
        End Get
    End Property

#End Region

#Region "ICalculationResultsHDB"
    Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements SOLRITO.Contracts.ICalculationResultsHDB.PermissibleAnchorDistanceInSide
        Get
            Return CType(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceInSide
        End Get
    End Property
    Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements SOLRITO.Contracts.ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
        Get
            Return CType(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceOutSide
        End Get
    End Property

#End Region


#Region "ICalculationResults"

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

    Public Property ServiceContainer As IApplicationService Implements IDesignCodeVariantsCalculation.ServiceContainer
        <DebuggerStepThrough()>
        Get
            Return m_applicationService
        End Get
        Private Set(value As IApplicationService)
            m_applicationService = value
        End Set
    End Property
    Public Property ViewController As IViewController
        <DebuggerStepThrough()>
        Get
            Return m_viewController
        End Get
        Private Set(value As IViewController)
            ' Setting a non-null controller also casts its Model to Project.HDBPosition, which
            ' throws if the model is of another type.
            m_viewController = value
            If Not ViewController Is Nothing Then
                m_Position = CType(m_viewController.Model, Project.HDBPosition)
            End If
        End Set
    End Property
#End Region


#Region "Methods"
    ''' <summary>
    ''' Deep-copies a calculation through binary serialization so each shear head variant computes
    ''' independently of the source.
    ''' </summary>
    Private Function CloneData(base As SIA262Calculation) As SIA262Calculation
        If base Is Nothing Then
            Return Nothing
        End If

        ' This object's handlers are detached during serialization so that the event delegates
        ' pointing back to this wrapper are not part of the copied graph.
        RemoveHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting
        RemoveHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        Dim stream As New IO.MemoryStream()
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        formatter.Serialize(stream, base)
        stream.Seek(0, IO.SeekOrigin.Begin)
        Dim result As SIA262Calculation = CType(formatter.Deserialize(stream), SIA262Calculation)
        ' The service references are reassigned from the source after deserialization, so the copy
        ' uses the same services as the original.
        result.ServiceContainer = base.ServiceContainer
        result.CalculationKernelService = base.CalculationKernelService
        CloneData = result
        stream.Close()

        ' Only the source gets its handlers back; the clone stays unsubscribed until it becomes
        ' the selected variant.
        AddHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting
        AddHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
    End Function

    Public Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
        CType(m_SelectedVariant, ISetStudAvailable).SetStudAvailable()
    End Sub

#End Region

#Region "Public Methods"
    Public Sub Start() Implements IDesignCodeCalculation.Start
        ' Services and the view controller are resolved again on every Start, which also refreshes
        ' m_Position.
        m_SteelShearHeadService = ServiceContainer.GetService(Of ISteelShearHeadService)()
        ViewController = ServiceContainer.GetService(Of IViewController)()
        ' Drops the clones from any earlier Start, leaving only the current selection as the base
        ' variant.
        m_Variants.Clear()
        m_Variants.Add(m_SelectedVariant)
        ' The manual pre-factor is copied from the position only when the plus service is enabled;
        ' otherwise it is off, with -1 as the factor.
        If Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled Then
            If m_Position.StealShearHead.IsPreFactorManually Then
                CType(m_SelectedVariant, SIA262Calculation).IsPreFactorManually = True
                CType(m_SelectedVariant, SIA262Calculation).PreFactorManually = m_Position.StealShearHead.PreFactorManually
            Else
                CType(m_SelectedVariant, SIA262Calculation).IsPreFactorManually = False
                CType(m_SelectedVariant, SIA262Calculation).PreFactorManually = -1
            End If
        Else
            CType(m_SelectedVariant, SIA262Calculation).IsPreFactorManually = False
            CType(m_SelectedVariant, SIA262Calculation).PreFactorManually = -1

        End If

        ' Both arrangements are mapped onto eHDBArt.HDB2er3er for the base variant; no other
        ' arrangement gets shear head variants.
        If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er Or m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2auf1 Then
            CType(m_SelectedVariant, SIA262Calculation).HDBArt = EnumDictionary.eHDBArt.HDB2er3er
            '---ist die Kopfbolzenleiste(traverse) oder eine Untergruembeiner- oder uebergruembeinerplatte angegeben, so ergeben diese Eckpunkte 
            '   eine Kopfbolzenleiste nach SIA262
            If m_SteelShearHeadService.Selection Then
                ' One clone per allowable shear head, e.g. three allowable heads give four
                ' variants including the base.
                For indexV1 = 0 To m_SteelShearHeadService.AllowableSteelShearHeads.Count - 1
                    Dim variantCalculation = CloneData(CType(m_SelectedVariant, SIA262Calculation))
                    With variantCalculation
                        .SteelShearHead = m_SteelShearHeadService.AllowableSteelShearHeads(indexV1)
                        .UnitCase = 1
                        .cSSH = m_Position.StealShearHead.c(Linear.mm)
                        ' Both a and b are taken from the head's X dimension in millimetres, and
                        ' the clone is calculated as HDBcomplete with the shear head enabled.
                        .a = .SteelShearHead.X.Value(Linear.mm)
                        .b = .SteelShearHead.X.Value(Linear.mm)
                        .WithSteelShearHead = True

                        .HDBArt = EnumDictionary.eHDBArt.HDBcomplete
                        ' The clones repeat the base's pre-factor rule because their values come
                        ' from the position, not from the copied source.
                        If Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled Then
                            If m_Position.StealShearHead.IsPreFactorManually Then
                                .IsPreFactorManually = True
                                .PreFactorManually = m_Position.StealShearHead.PreFactorManually
                            Else
                                .IsPreFactorManually = False
                                .PreFactorManually = -1
                            End If
                        Else
                            .IsPreFactorManually = False
                            .PreFactorManually = -1
                        End If

                        ' Split critical sections are allowed only when the plus service is
                        ' enabled and the position allows them.
                        If Not m_PlusVersion Is Nothing AndAlso m_PlusVersion.Enabled Then
                            If m_Position.StealShearHead.IsSharedCriticalSectionAllowed Then
                                .IsSharedCriticalSectionAllowed = True
                            Else
                                .IsSharedCriticalSectionAllowed = False
                            End If
                        Else
                            .IsSharedCriticalSectionAllowed = False
                        End If

                    End With
                    m_Variants.Add(variantCalculation)

                Next

            End If
        End If

        ' The field is pointed at each variant while that variant starts, so this wrapper's
        ' forwarding members reflect it; the event handlers stay on the original selection.
        Dim [variant] = m_SelectedVariant
        For indexV1 = 0 To m_Variants.Count() - 1
            ' Messages are shown only when there is a single variant, and only the first variant
            ' is flagged as the first calculation.
            DirectCast(m_Variants(indexV1), SIA262Calculation).ShowMessage = m_Variants.Count() = 1
            DirectCast(m_Variants(indexV1), SIA262Calculation).IsFirstCalculationVariant = indexV1 = 0
            m_SelectedVariant = m_Variants(indexV1)

            DirectCast(m_Variants(indexV1), SIA262Calculation).Refresh()
            m_Variants(indexV1).Start()
        Next


        ' Restores the base variant before the best result is chosen.
        m_SelectedVariant = [variant]


        ' For HDB2er3er with any opening side, the base variant without a shear head is removed so
        ' it cannot win on cost.
        If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er AndAlso (m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight) Then
            m_Variants.Remove(m_SelectedVariant)
        End If

        ' Picks the lowest Costs among variants with ErrNr 0, and ties keep the earlier variant;
        ' costs 120 (error 0), 95 (error 3) and 100 (error 0) select the one costing 100. If none
        ' is error-free, the selection is not changed.
        Dim tempCosts As Double = Double.MaxValue
        Dim sIA262CalculationBestResult As SIA262Calculation = Nothing
        For i = 0 To m_Variants.Count - 1
            Dim SIA262CalculationResult As SIA262Calculation = CType(m_Variants(i), SIA262Calculation)
            If SIA262CalculationResult.ErrNr = 0 And SIA262CalculationResult.Costs < tempCosts Then
                tempCosts = SIA262CalculationResult.Costs
                sIA262CalculationBestResult = SIA262CalculationResult
            End If
        Next i

        ' When writing back with several variants, the first variant whose shear head name equals
        ' the stored marking overrides the cost choice; with no match the cheapest stays.
        If m_viewController.IsDataWritingBack AndAlso m_Variants.Count > 1 Then
            For i = 0 To m_Variants.Count - 1
                Dim SIA262CalculationResult As SIA262Calculation = CType(m_Variants(i), SIA262Calculation)
                If Not m_Position.StealShearHead Is Nothing AndAlso m_Position.StealShearHead.Marking.Length() > 0 And Not SIA262CalculationResult.SteelShearHead Is Nothing Then
                    If m_Position.StealShearHead.Marking = SIA262CalculationResult.SteelShearHead.Name Then
                        sIA262CalculationBestResult = SIA262CalculationResult
                        Exit For
                    End If
                End If
            Next

        End If

        ' Swaps the subscriptions as the SelectedVariant setter does, but raises no
        ' PropertyChanged; messages are refreshed only at the end of Start.
        If Not sIA262CalculationBestResult Is Nothing Then
            If m_SelectedVariant IsNot Nothing Then

                RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = sIA262CalculationBestResult

            AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

            CType(m_SelectedVariant, IRefresh).Refresh()
            If m_Variants.Count > 1 Then
                If Not StudrailPosition Is Nothing Then
                    StudrailPosition.Create(CType(m_SelectedVariant, SIA262Calculation).Combination, CType(m_SelectedVariant, SIA262Calculation).lsExisting + 50, CType(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                End If
            End If
        End If

        ' Reached when the base was removed but is still selected, e.g. because no shear head
        ' variant was error-free; the base is put back into the list and refreshed.
        If m_Position.Arrangement.Art = SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er AndAlso (m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight) AndAlso CType(m_SelectedVariant, SIA262Calculation).SteelShearHead Is Nothing Then
            m_Variants.Add(m_SelectedVariant)
            CType(m_SelectedVariant, IRefresh).Refresh()
            If m_Variants.Count > 1 Then
                If Not StudrailPosition Is Nothing Then
                    StudrailPosition.Create(CType(m_SelectedVariant, SIA262Calculation).Combination, CType(m_SelectedVariant, SIA262Calculation).lsExisting + 50, CType(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, CType(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                End If
            End If

            ' The user is asked to acknowledge that a shear head selection is not possible, except
            ' while data is being written back.
            If Not CType(m_SelectedVariant, SIA262Calculation).IsDataWritingBack Then
                OnRequesting(Me, New RequestEventArgs(New ParameterRequest(Of OkRequest)("SelectionOfAnEuropilzIsNotPossible", OkRequest.Ok)))
            End If

        End If

        ' Validation messages always end up matching the final selection.
        CalculationMessagesRefresh()
    End Sub


    Public Function IsBladeColumn() As Boolean Implements IBladeColumn.IsBladeColumn
        Return CType(m_SelectedVariant, IBladeColumn).IsBladeColumn()
    End Function

    ''' <summary>
    ''' Reselects the first list entry, which after Start is either the base or, if it was removed,
    ''' the first clone; it throws if the list is empty. Unlike the setter, it raises no
    ''' PropertyChanged and leaves messages unchanged.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh, IDesignCodeCalculation.Refresh
        If Not m_SelectedVariant Is m_Variants(0) Then
            If m_SelectedVariant IsNot Nothing Then

                RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = m_Variants(0)

            AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler CType(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        End If


        CType(m_SelectedVariant, IRefresh).Refresh()

    End Sub
#End Region


#Region "Event Handlers"
    Private Sub SIA262_Calculation_AnordnungIsModified()
    End Sub

    ''' <summary>
    ''' Only the selected variant is subscribed, so requests from other variants are not passed on.
    ''' </summary>
    Private Sub DesignCodeCalculation_Requesting(sender As Object, e As RequestEventArgs)
        OnRequesting(sender, e)
    End Sub

    Protected Sub OnRequesting(sender As Object, e As RequestEventArgs)
        RaiseEvent Requesting(sender, e)
    End Sub

    Sub DesignCodeCalculation_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        OnPropertyChanged(sender, e)
    End Sub

    Protected Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    Protected Sub OnPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs($"{Me.GetType().Name}.{info}"))
    End Sub

    ''' <summary>
    ''' Answered by the selected variant, like the results.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        ' DirectCast requires the selected variant to implement IServiceProvider.
        Return DirectCast(m_SelectedVariant, IServiceProvider).GetService(serviceType)
    End Function
#End Region

    ''' <summary>
    ''' Withdraws the messages added last time, then adds at most one message for the current
    ''' selection.
    ''' </summary>
    Private Sub CalculationMessagesRefresh()
        Dim validationService = ServiceContainer.GetService(Of IValidationService)()


        For Each validationMessage In m_ValidationMessages
            validationService.RemoveExternalMessage(validationMessage)
        Next
        m_ValidationMessages.Clear()

        If Not m_SelectedVariant Is Nothing Then
            Dim sia = CType(m_SelectedVariant, SIA262Calculation)
            ' Only variants calculated with a steel shear head and a positive ErrorID are
            ' considered; CType yields Nothing only if the selection is Nothing, which is checked
            ' above.
            If Not sia Is Nothing AndAlso sia.WithSteelShearHead AndAlso sia.ErrorID > 0 Then

                Dim validationMessage As IValidationMessage = Nothing
                ' 1200 is the only mapped ID, and it produces the resource message about split
                ' perimeter sections with a steel shear head; any other ID leaves no message.
                Select Case sia.ErrorID
                    Case 1200
                        validationMessage = New DependencyRules.ValidationMessage() With {
                            .ID = 99999,
                             .PropertyName = String.Empty,
                             .Text = My.Resources.WhenUsingSteelshearheadSplitPerimeterSectionsAreNotAllowed,
                             .Type = EValidationType.Error,
                             .DepencyProperty = String.Empty
                           }
                End Select
                ' After the early return the list has already been cleared, so no stale messages
                ' remain.
                If validationMessage Is Nothing Then
                    Return
                End If
                m_ValidationMessages.Add(validationMessage)
                validationService.AddExternalMessage(validationMessage)
            End If
        End If
    End Sub
End Class
