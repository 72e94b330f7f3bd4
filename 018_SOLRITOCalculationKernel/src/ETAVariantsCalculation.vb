' Wraps one design-code calculation and, for a position of arrangement kind 10, adds cloned
' variants, one per allowed steel shear head, runs them all and selects the cheapest error-free
' one. Nearly every interface member casts the selected variant and forwards to it, so callers can
' use the wrapper as a single calculation. The selected variant's Requesting and PropertyChanged
' events are re-raised through this object, and each place that changes the selection moves both
' handlers from the old variant to the new one. Start must run before anything that reads the
' position, because Start is where the view controller, and with it the position, is fetched.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project

Public Class ETAVariantsCalculation
    Implements INotifyPropertyChanged, IRequesting, IDesignCodeVariantsCalculation, IAnchorDistanceZoneC, IRefresh


    ''' <summary>
    ''' Set only by the ViewController setter, which Start calls; before Start it is Nothing, and
    ''' Start dereferences it without a check.
    ''' </summary>
    Private m_Position As HDBPosition = Nothing


#Region "Construction"

    Private m_viewController As IViewController = Nothing

    ''' <summary>
    ''' Index 0 holds the variant passed to the constructor; Start appends the cloned
    ''' steel-shear-head variants after it. Refresh relies on index 0 being that base variant.
    ''' </summary>
    Private m_Variants As New List(Of IDesignCodeCalculation)

    ''' <summary>
    ''' The variant all forwarding members read. Its Requesting and PropertyChanged events are the
    ''' only ones wired to this wrapper.
    ''' </summary>
    Private m_SelectedVariant As IDesignCodeCalculation = Nothing

    Private m_SteelShearHeadService As ISteelShearHeadService = Nothing
    Private m_StudrailPositionService As IStudrailPositionService
    Private m_applicationService As IApplicationService
    Private m_PlusVersion As IPlusService = Nothing

    ''' <summary>
    ''' Wires the given variant's events, seeds the list with it and fetches the Plus service once,
    ''' so later checks on m_PlusVersion need no lookup.
    ''' </summary>
    Public Sub New(serviceContainer As IApplicationService, selectedVariant As IDesignCodeCalculation)

        m_SelectedVariant = selectedVariant
        Me.ServiceContainer = serviceContainer

        AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
        AddHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

        m_Variants.Add(m_SelectedVariant)
        m_PlusVersion = serviceContainer.GetService(Of IPlusService)()

    End Sub

#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Requesting As IRequesting.RequestingEventHandler Implements IRequesting.Requesting


    ''' <summary>
    ''' The Get and Set both go straight to the selected variant.
    ''' </summary>
    Public Property IsDataWritingBack As Boolean Implements IDesignCodeCalculation.IsDataWritingBack
        Get
            Return m_SelectedVariant.IsDataWritingBack
        End Get
        Set(value As Boolean)
            m_SelectedVariant.IsDataWritingBack = value
        End Set
    End Property

    ' <summary>
    ' Gets the is repeated.
    ' </summary>
    ' <value>
    ' The is repeated.
    ' </value>
    Public ReadOnly Property IsRepeated As Boolean Implements IDesignCodeCalculation.IsRepeated
        Get
            Return m_SelectedVariant.IsRepeated
        End Get
    End Property


    Public ReadOnly Property Status As IStatus Implements IDesignCodeCalculation.Status
        Get
            Return m_SelectedVariant.Status
        End Get
    End Property

#Region "Methods"

    ''' <summary>
    ''' Fetched from the service container on first access and cached. If the service is missing,
    ''' the lookup runs again on the next access.
    ''' </summary>
    Protected ReadOnly Property StudrailPosition As IStudrailPositionService
        Get
            If m_StudrailPositionService Is Nothing Then
                m_StudrailPositionService = Me.ServiceContainer.GetService(Of IStudrailPositionService)()
            End If
            Return m_StudrailPositionService
        End Get
    End Property

    ''' <summary>
    ''' A new value must be a non-null ETACalculation, because RefreshPerimeters is called on it
    ''' through DirectCast. Handlers are moved before the refresh, so events raised during the
    ''' refresh already reach this wrapper.
    ''' </summary>
    Public Property SelectedVariant As IDesignCodeCalculation Implements IDesignCodeVariantsCalculation.SelectedVariant
        Get
            Return m_SelectedVariant
        End Get
        Set(value As IDesignCodeCalculation)
            If Not ReferenceEquals(m_SelectedVariant, value) Then
                If m_SelectedVariant IsNot Nothing Then
                    RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                    RemoveHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If
                m_SelectedVariant = value
                If m_SelectedVariant IsNot Nothing Then
                    AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                    AddHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If

                DirectCast(m_SelectedVariant, ETACalculation).RefreshPerimeters()

                '1
                If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
                    ' Studrail positions are rebuilt only when cloned variants exist. The call
                    ' uses the new selection's combination, its lsExisting plus 50, its inside
                    ' anchor distance and its steel shear head.
                    StudrailPosition.Create(DirectCast(m_SelectedVariant, ETACalculation).Combination, DirectCast(m_SelectedVariant, ETACalculation).lsExisting + 50, DirectCast(m_SelectedVariant, ETACalculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, ETACalculation).SteelShearHead)
                End If
                '/1
                CalculationMessagesRefresh()
                ' The property name sent is prefixed with the type name, for example
                ' "ETAVariantsCalculation.SelectedVariant".
                OnPropertyChanged("SelectedVariant")
            End If
        End Set
    End Property

    Public Property SelectedVariantIndex As Integer Implements IDesignCodeVariantsCalculation.SelectedVariantIndex

        Get
            ' Returns -1 when nothing is selected. IndexOf also gives -1 if the selection is not
            ' in the list.
            If m_SelectedVariant Is Nothing Then
                Return -1
            Else
                Return m_Variants.IndexOf(m_SelectedVariant)
            End If

        End Get
        Set(value As Integer)
            ' Values outside 0 to Count-1 are ignored, so the selection stays unchanged instead of
            ' throwing.
            If (value > -1 And value < m_Variants.Count) Then SelectedVariant = m_Variants(value)

        End Set
    End Property


    Public ReadOnly Property Variants As IList(Of IDesignCodeCalculation) Implements IDesignCodeVariantsCalculation.Variants
        Get
            Return m_Variants
        End Get
    End Property


#Region "IcolumnBlade"
    ''' <summary>
    ''' The members in this region forward to the selected variant by DirectCast. They throw if
    ''' nothing is selected or the variant lacks the interface.
    ''' </summary>
    Public ReadOnly Property a1 As Double Implements IBladeColumn.a1
        Get
            Return DirectCast(m_SelectedVariant, IBladeColumn).a1
        End Get
    End Property

    Public ReadOnly Property b1 As Double Implements IBladeColumn.b1
        Get
            Return DirectCast(m_SelectedVariant, IBladeColumn).b1
        End Get
    End Property

    Public ReadOnly Property IsABladeColumn As Boolean Implements IBladeColumn.IsABladeColumn
        Get
            Return DirectCast(m_SelectedVariant, IBladeColumn).IsABladeColumn
        End Get
    End Property

    Public ReadOnly Property IsBBladeColumn As Boolean Implements IBladeColumn.IsBBladeColumn
        Get
            Return DirectCast(m_SelectedVariant, IBladeColumn).IsBBladeColumn
        End Get
    End Property
#End Region

#Region "ICalculationResults"
    Public ReadOnly Property IsReinforcementNessessary As Boolean Implements ICalculationResults.IsReinforcementNessessary
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).IsReinforcementNessessary
        End Get
    End Property
#End Region

#Region "ICalculationResultsHDB"
    Public ReadOnly Property PermissibleAnchorDistanceInSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceInSide
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceInSide
        End Get
    End Property

    Public ReadOnly Property PermissibleAnchorDistanceOutSide As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceOutSide
        End Get
    End Property


    Public ReadOnly Property StudrailPositions As IStudrailPositions Implements ICalculationResults.StudrailPositions
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).StudrailPositions
        End Get
    End Property



    Public ReadOnly Property StudrailType As String Implements ICalculationResults.StudrailType
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).StudrailType
        End Get
    End Property

    Public ReadOnly Property StudrailTypeBetween As String Implements ICalculationResultsHDB.StudrailTypeBetween
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeBetween
        End Get
    End Property

    Public ReadOnly Property StudrailTypeInside As String Implements ICalculationResultsHDB.StudrailTypeInside
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeInside
        End Get
    End Property

    Public ReadOnly Property StudrailTypeOutside As String Implements ICalculationResultsHDB.StudrailTypeOutside
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeOutside
        End Get
    End Property

#End Region


    ''' <summary>
    ''' The setter is private and is used only by the constructor, which is what makes the
    ''' Start-time service lookups possible.
    ''' </summary>
    Public Property ServiceContainer As IApplicationService Implements IDesignCodeVariantsCalculation.ServiceContainer
        <System.Diagnostics.DebuggerStepThrough> Get
            Return m_applicationService
        End Get
        Private Set(value As IApplicationService)
            m_applicationService = value
        End Set
    End Property

    Public Property ViewController As IViewController
        <System.Diagnostics.DebuggerStepThrough> Get
            Return m_viewController
        End Get
        Private Set(value As IViewController)
            m_viewController = value
            If ViewController IsNot Nothing Then
                m_Position = DirectCast(m_viewController.Model, HDBPosition)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Makes a deep copy of a variant by round-tripping it through BinaryFormatter and a
    ''' MemoryStream. The wrapper's handlers are removed first so the serialized event delegates do
    ''' not include this object, then added back afterwards. The copy gets the same service
    ''' container and kernel service objects as the source by assignment, not through serialization.
    ''' A Nothing input returns Nothing.
    ''' </summary>
    Private Function CloneData(ByVal base As ETACalculation) As ETACalculation

        If base Is Nothing Then Return Nothing


        ' vorübergehend den Handler wegnehmen
        RemoveHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting

        ' vorübergehend den Handler wegnehmen
        RemoveHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged


        Dim mstream = New MemoryStream()
        Dim formatter = New BinaryFormatter()
        formatter.Serialize(mstream, base)
        mstream.Seek(0, SeekOrigin.Begin)
        Dim neu As ETACalculation = DirectCast(formatter.Deserialize(mstream), ETACalculation)
        neu.ServiceContainer = base.ServiceContainer
        neu.CalculationKernelService = base.CalculationKernelService
        CloneData = neu
        mstream.Close()

        ' wieder registrieren
        AddHandler base.Requesting, AddressOf DesignCodeCalculation_Requesting
        ' wieder registrieren
        AddHandler base.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

    End Function


    Public Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
        DirectCast(m_SelectedVariant, ISetStudAvailable).SetStudAvailable()
    End Sub

    ''' <summary>
    ''' Rebuilds the variant list from the current selection alone, so repeated runs do not pile up
    ''' clones.
    ''' </summary>
    Public Sub Start() Implements IDesignCodeCalculation.Start
        m_SteelShearHeadService = ServiceContainer.GetService(Of ISteelShearHeadService)()
        ViewController = ServiceContainer.GetService(Of IViewController)()

        m_Variants.Clear()
        m_Variants.Add(m_SelectedVariant)


        ' Clones are made only for arrangement kind 10 when SlimSingleFoundationOrOtherSlab allows
        ' it and the shear head service's Selection() returns True. Kind 10 without that condition
        ' only marks the base variant HDBcomplete.
        If m_Position.Arrangement.Art = 10 AndAlso SlimSingleFoundationOrOtherSlab() Then
            DirectCast(m_SelectedVariant, ETACalculation).HDBArt = EnumDictionary.eHDBArt.HDBcomplete
            If m_SteelShearHeadService.Selection() Then
                For i As Integer = 0 To m_SteelShearHeadService.AllowableSteelShearHeads.Count - 1
                    ' For slab type 3, a head is skipped when it plus twice the edge distance c is
                    ' wider than the smaller footprint side. Example: LX 1500 and LY 1200 give
                    ' 1200; a head X of 1000 with c 150 needs 1300, so that head is skipped.
                    If m_Position.Geometry.Slab.SlabType = 3 Then
                        Dim slabDim = Math.Min(m_Position.Geometry.Slab.SingleFoundationLX(SellaVia.Measurement.Linear.mm), m_Position.Geometry.Slab.SingleFoundationLY(SellaVia.Measurement.Linear.mm))
                        Dim shdBreite = DirectCast(m_SteelShearHeadService.AllowableSteelShearHeads(i), ISSHProperties_DURA).X.Value(SellaVia.Measurement.Linear.mm)
                        If slabDim < (shdBreite + 2 * m_Position.StealShearHead.c(SellaVia.Measurement.Linear.mm)) Then Continue For
                    End If
                    ' Each candidate starts as a clone of the base variant and overrides only the
                    ' head-specific inputs below.
                    Dim puffer = CloneData(DirectCast(m_SelectedVariant, ETACalculation))
                    With puffer
                        .SteelShearHead = DirectCast(m_SteelShearHeadService.AllowableSteelShearHeads(i), ISSHProperties_DURA)
                        .UnitCase = 1
                        .cSSH = m_Position.StealShearHead.c(SellaVia.Measurement.Linear.mm)
                        .a = .SteelShearHead.A.Value(SellaVia.Measurement.Linear.mm)
                        .b = .SteelShearHead.B.Value(SellaVia.Measurement.Linear.mm)
                        .WithSteelShearHead = True
                        .HDBArt = EnumDictionary.eHDBArt.HDBcomplete
                        .IsSoilPressureIterative = False
                        If m_PlusVersion IsNot Nothing AndAlso m_PlusVersion.Enabled Then
                            Dim puffer2 = m_Position.StealShearHead.IsPreFactorManually
                        End If

                        ' Shared critical sections are allowed only when the Plus service is
                        ' enabled and the position permits them.
                        If m_PlusVersion IsNot Nothing AndAlso m_PlusVersion.Enabled AndAlso m_Position.StealShearHead.IsSharedCriticalSectionAllowed Then
                            .IsSharedCriticalSectionAllowed = True
                        Else
                            .IsSharedCriticalSectionAllowed = False
                        End If
                        ' Slab types 2 and 3 never count collapse reinforcement for VRds. Other
                        ' slab types follow the position's failure-reinforcement flag.
                        If m_Position.Geometry.Slab.SlabType = 2 Or m_Position.Geometry.Slab.SlabType = 3 Then
                            .ConsiderCollapseReinforcementForVRds = False
                        Else
                            .ConsiderCollapseReinforcementForVRds = m_Position.StealShearHead.IsWithFailureReinforcement
                        End If

                        ' This value is set by SlimSingleFoundationOrOtherSlab during the
                        ' condition check above, so it is current here.
                        If m_Position.Geometry.Slab.SlabType = 3 Then .ShearSlendernessSteelShearHead = m_ShearSlendernessSteelShearHead
                    End With
                    m_Variants.Add(puffer)
                Next
            End If
        ElseIf m_Position.Arrangement.Art = 10 Then
            DirectCast(m_SelectedVariant, ETACalculation).HDBArt = EnumDictionary.eHDBArt.HDBcomplete
        End If
        Dim oldVariant = m_SelectedVariant
        ' Messages are shown only when there is one variant. Each variant becomes
        ' m_SelectedVariant while it refreshes and starts, so any wrapper member read meanwhile
        ' forwards to it; event handlers stay on the original.
        For i As Integer = 0 To m_Variants.Count - 1
            With DirectCast(m_Variants(i), ETACalculation)
                .ShowMessage = m_Variants.Count = 1
                .IsFirstCalculationVariant = i = 0
                m_SelectedVariant = m_Variants(i)
                .Refresh()
                m_Variants(i).Start()
                ' A repeated calculation makes Start return at once. The selection is left on that
                ' variant, and no cost choice or message refresh happens.
                If m_Variants(i).IsRepeated Then Exit Sub
            End With
        Next

        m_SelectedVariant = oldVariant

        ' #3106 Zulässige Lochblechvariante wird als erstes "Ungültig" markiert.
        ' Abhängig von der Branch löschen wir die Variante
        If m_Position.Arrangement.Art = 7 AndAlso (m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight) Then
            m_Variants.Remove(m_SelectedVariant)
        End If


        ' Picks the variant with ErrNr 0 and the lowest Costs. Because the comparison is strict,
        ' the earlier variant wins a tie. Example: costs 120 and 95 with no error and 80 with
        ' ErrNr 3 select the 95 variant.
        Dim minCost As Double = Double.MaxValue
        Dim best As ETACalculation = Nothing
        For i As Integer = 0 To m_Variants.Count - 1
            Dim x = DirectCast(m_Variants(i), ETACalculation)
            If x.ErrNr = 0 And x.Costs < minCost Then
                minCost = x.Costs
                best = x
            End If
        Next
        ' When data is being written back, the variant whose head name matches the position's
        ' stored marking replaces the cost choice. The first match wins, and an empty marking
        ' never matches.
        If m_viewController.IsDataWritingBack AndAlso m_Variants.Count > 1 Then
            For i As Integer = 0 To m_Variants.Count - 1
                With DirectCast(m_Variants(i), ETACalculation)
                    If m_Position.StealShearHead IsNot Nothing AndAlso m_Position.StealShearHead.Marking.Length > 0 And .SteelShearHead IsNot Nothing AndAlso m_Position.StealShearHead.Marking = .SteelShearHead.Name Then
                        best = DirectCast(m_Variants(i), ETACalculation)
                        Exit For
                    End If
                End With
            Next
        End If
        ' If no variant qualifies, the selection stays on the base variant and its handlers are
        ' left as they are.
        If best IsNot Nothing Then

            If m_SelectedVariant IsNot Nothing Then
                RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = best
            AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            DirectCast(m_SelectedVariant, IRefresh).Refresh()

            '1
            If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
                StudrailPosition.Create(DirectCast(m_SelectedVariant, ETACalculation).Combination, DirectCast(m_SelectedVariant, ETACalculation).lsExisting + 50, DirectCast(m_SelectedVariant, ETACalculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, ETACalculation).SteelShearHead)
            End If
            '/1

        End If

        ' If the selection still has no steel shear head here, no head variant was usable. The
        ' base variant is put back at the end of the list, refreshed, and, unless data is being
        ' written back, the user is sent an OK request.
        If m_Position.Arrangement.Art = 7 AndAlso (m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight) Then
            If DirectCast(m_SelectedVariant, ETACalculation).SteelShearHead Is Nothing Then
                m_Variants.Add(m_SelectedVariant)
                DirectCast(m_SelectedVariant, IRefresh).Refresh()
                '1
                If m_Variants.Count > 1 AndAlso StudrailPosition IsNot Nothing Then
                    StudrailPosition.Create(DirectCast(m_SelectedVariant, ETACalculation).Combination, DirectCast(m_SelectedVariant, ETACalculation).lsExisting + 50, DirectCast(m_SelectedVariant, ETACalculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, ETACalculation).SteelShearHead)
                End If
                '/1
                If Not DirectCast(m_SelectedVariant, ETACalculation).IsDataWritingBack Then OnRequesting(Me, New Contracts.RequestEventArgs(New ParameterRequest(Of OkRequest)("SelectionOfAnEuropilzIsNotPossible", OkRequest.Ok)))
            End If
        End If

        ' Perimeters are refreshed only when clones exist, so a single-variant run keeps what its
        ' own Start produced.
        If m_Variants.Count > 1 Then
            DirectCast(m_SelectedVariant, ETACalculation).RefreshPerimeters()
        End If

        CalculationMessagesRefresh()

    End Sub

    ''' <summary>
    ''' Holds -1, or the slenderness ratio lSlimX / d from the last check, and is copied into each
    ''' slab type 3 variant.
    ''' </summary>
    Private m_ShearSlendernessSteelShearHead As Double

    ''' <summary>
    ''' Returns False only for arrangement kind 10 with slab type 3 when the overhang-to-depth ratio
    ''' is at most 2; every other case returns True. Example: LX 2000 and column a 400 give 800; for
    ''' unit case 1, LY 1800 and b 400 give 700; the smaller value, 700, divided by d 300 gives
    ''' 2.33, so the result is True.
    ''' </summary>
    Private Function SlimSingleFoundationOrOtherSlab() As Boolean
        ' II. of the issues and categorys in figma
        m_ShearSlendernessSteelShearHead = -1
        If m_Position.Arrangement.Art = 10 AndAlso m_Position.Geometry.Slab.SlabType = 3 Then
            Dim d As Double = m_Position.Geometry.Slab.Dm.Value(SellaVia.Measurement.Linear.mm)
            Dim lSlimX As Double
            lSlimX = CDbl((m_Position.Geometry.Slab.SingleFoundationLX(SellaVia.Measurement.Linear.mm) - m_Position.Geometry.Column.a(SellaVia.Measurement.Linear.mm)) / 2)
            Select Case m_Position.Common.UnitCase
                Case 1, 10
                    lSlimX = Math.Min(lSlimX, CDbl((m_Position.Geometry.Slab.SingleFoundationLY(SellaVia.Measurement.Linear.mm) - m_Position.Geometry.Column.b(SellaVia.Measurement.Linear.mm)) / 2))
                Case 5
                    lSlimX = Math.Min(lSlimX, CDbl((m_Position.Geometry.Slab.SingleFoundationLY(SellaVia.Measurement.Linear.mm) - m_Position.Geometry.Column.a(SellaVia.Measurement.Linear.mm)) / 2))
                Case Else
                    ' Any unit case other than 1, 10 or 5 throws, which stops Start for slab type
                    ' 3 positions.
                    Throw New NotImplementedException
            End Select
            'comparison value 
            '➢ If lSlimX / d ≤ 2: slab thickness is not slim 
            '   ➢ If lSlimX / d > 2: slab thickness is slim Note. In this case selection of steel shear heads with a length → 2.0 d. 
            m_ShearSlendernessSteelShearHead = lSlimX / d
            If lSlimX / d <= 2 Then Return False
        End If
        Return True
    End Function

    Public Function IsBladeColumn() As Boolean Implements IDesignCodeCalculation.IsBladeColumn

        Return DirectCast(m_SelectedVariant, IBladeColumn).IsBladeColumn()

    End Function

    ''' <summary>
    ''' Always returns the selection to the base variant at index 0, moving the handlers, and then
    ''' refreshes that variant. The list must not be empty.
    ''' </summary>
    Public Sub Refresh() Implements IDesignCodeCalculation.Refresh, IRefresh.Refresh
        If Not ReferenceEquals(m_SelectedVariant, m_Variants(0)) Then
            If m_SelectedVariant IsNot Nothing Then
                RemoveHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = m_Variants(0)
            AddHandler m_SelectedVariant.Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler m_SelectedVariant.PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
        End If
        DirectCast(m_SelectedVariant, IRefresh).Refresh()
    End Sub

    Private Sub SIA262_Calculation_AnordnungIsModified()

    End Sub

#End Region

    ''' <summary>
    ''' The original sender is passed through, so subscribers see the variant, not the wrapper, as
    ''' the source.
    ''' </summary>
    Private Sub DesignCodeCalculation_Requesting(sender As Object, e As Contracts.RequestEventArgs)
        OnRequesting(sender, e)
    End Sub


    Protected Sub OnRequesting(sender As Object, e As Contracts.RequestEventArgs)
        RaiseEvent Requesting(sender, e)
    End Sub


    ''' <summary>
    ''' Also re-raised with the variant as sender and the variant's own property name, unlike the
    ''' string overload, which prefixes the type name.
    ''' </summary>
    Public Sub DesignCodeCalculation_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        OnPropertyChanged(sender, e)
    End Sub


    Protected Sub OnPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    ' NOTIFY PROPERTY CHANGED ====================================================================================================

    Protected Sub OnPropertyChanged(info As String)

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))

    End Sub

    ''' <summary>
    ''' </summary>
    ''' <param name="serviceType"></param>
    ''' <returns></returns>
    ''' <remarks>Implementierung des Kontract Interfaces: IServiceProvider</remarks>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService

        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Gets the anchor distance zone c.
    ''' </summary>
    ''' <value>
    ''' The anchor distance zone c.
    ''' </value>
    ''' <remarks>
    ''' Implementierung des Kontract Interfaces: IAnchorDistanceZoneC
    ''' </remarks>
    Public ReadOnly Property AnchorDistanceZoneC As Double Implements IAnchorDistanceZoneC.AnchorDistanceZoneC
        Get
            ' Returns -1 when nothing is selected. zcf and zdf below have no such guard.
            If SelectedVariant IsNot Nothing Then
                Return DirectCast(SelectedVariant, IAnchorDistanceZoneC).AnchorDistanceZoneC
            End If
            Return -1
        End Get
    End Property

    Public ReadOnly Property zcf As Double Implements IAnchorDistanceZoneC.zcf
        Get
            Return DirectCast(SelectedVariant, IAnchorDistanceZoneC).zcf
        End Get
    End Property

    Public ReadOnly Property zdf As Double Implements IAnchorDistanceZoneC.zdf
        Get
            Return DirectCast(SelectedVariant, IAnchorDistanceZoneC).zdf
        End Get
    End Property

    ''' <summary>
    ''' Tracks the messages this object posted so the next refresh can withdraw them from the
    ''' validation service.
    ''' </summary>
    Private m_ValidationMessages As New List(Of IValidationMessage)

    ''' <summary>
    ''' First removes every message this object posted before, then posts a new one only when the
    ''' selection uses a steel shear head and reports ErrorID 1200. Other positive IDs post nothing.
    ''' </summary>
    Private Sub CalculationMessagesRefresh()
        Dim vs = ServiceContainer.GetService(Of IValidationService)()
        For Each m In m_ValidationMessages
            vs.RemoveExternalMessage(m)
        Next

        If m_SelectedVariant IsNot Nothing Then
            ' DirectCast throws for a non-ETACalculation selection instead of yielding Nothing, so
            ' the check on the next line only guards the cast result.
            Dim eta = DirectCast(m_SelectedVariant, SOLRITO.Calculation.Kernel.ETACalculation)
            If eta IsNot Nothing AndAlso eta.WithSteelShearHead Then
                If eta.ErrorID > 0 Then
                    Dim message As IValidationMessage = Nothing
                    Select Case eta.ErrorID
                        Case 1200
                            message = New DependencyRules.ValidationMessage With {.ID = 99999, .PropertyName = String.Empty, .Text = My.Resources.Resources.WhenUsingSteelshearheadSplitPerimeterSectionsAreNotAllowed, .Type = SOLRITO.Contracts.EValidationType.Error, .DepencyProperty = String.Empty}
                        Case Else
                    End Select
                    If message IsNot Nothing Then
                        m_ValidationMessages.Add(message)
                        vs.AddExternalMessage(message)
                    End If
                End If
            End If
        End If

    End Sub
End Class
