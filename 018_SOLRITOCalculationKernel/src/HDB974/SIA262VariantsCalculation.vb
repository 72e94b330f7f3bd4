' Compares design variants of one punching-shear calculation and exposes the selected one through
' the calculation, perimeter, blade-column and result interfaces by forwarding each member to it.
' Start resets the variant list to the current selection. For an HDB2er3er arrangement with
' shear-head selection enabled, it adds one binary-serialized clone per allowable steel shear
' head. It then runs every variant and selects the error-free one with the lowest cost, or the one
' whose shear-head name matches the position's marking when data is written back. Changing the
' selection moves the Requesting and PropertyChanged subscriptions so that events from the
' selected variant are re-raised by this object.
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports System.Threading.CancellationToken
Imports ASFrame.Extensions
Imports SellaVia.Common
Imports SOLRITO.Perimeter.Contracs
Imports SellaVia.Measurement
Imports SOLRITO.DependencyRules.Contracts

Namespace HDB974

''' <summary>
''' Klasse, die einen Variantenvergleich durchführt um die Basisplatte SOLRITO_974 zu berechnen.
''' </summary>
''' <remarks></remarks>
Public Class SIA262VariantsCalculation
    Implements IDesignCodeVariantsCalculation, Global.SOLRITO.Contracts.IPerimeterDimensions, IRefresh


    'Working Members
    Private m_Position As HDBPosition = Nothing
    ''' <summary>
    ''' Set through ViewController, which Start assigns from the service container; Start and its
    ''' cost search read m_Position from it and rely on it being set first.
    ''' </summary>
    Private m_viewController As IViewController = Nothing

    ''' <summary>
    ''' Holds the candidate calculations; every entry is cast to SIA262Calculation in Start, so only
    ''' that type may be stored. Index 0 is the variant that was selected when Start began (or the
    ''' constructor's calculation), and Refresh falls back to it.
    ''' </summary>
    Private m_Variants As New List(Of IDesignCodeCalculation)
    Private m_SelectedVariant As IDesignCodeCalculation = Nothing
    Private m_SteelShearHeadService As ISteelShearHeadService = Nothing
    Private m_StudrailPositionService As IStudrailPositionService


#Region "Interface Events from idesigncodeCalculationLib"

    ''' <summary>
    ''' Event darf ausgelöst werden wenn ein Property seinen Wert ändert
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Event darf ausgelöst werden, wenn eine Berechnung ein Objekt oder eine Eigenschaft abfragt
    ''' </summary>
    Public Event Requesting As IRequesting.RequestingEventHandler Implements IRequesting.Requesting
#End Region


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="serviceContainer"></param>
    ''' <remarks></remarks>
    Sub New(ByVal serviceContainer As IApplicationService, ByVal calculationKernelService As CalculationKernelServices)

        ' The constructor creates the single starting variant, subscribes to its events and puts
        ' it in the list, so the list holds one entry before Start runs.
        m_SelectedVariant = New SIA262Calculation(serviceContainer, calculationKernelService)
        Me.ServiceContainer = serviceContainer
        AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
        AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

        Me.m_Variants.Add(m_SelectedVariant)

    End Sub


#Region "IDesignCodeVariantsCalculation"

    ''' <summary>
    ''' Liefert oder Legt fest, ob die Berechnung ihrer eignenen Daten 
    ''' die Positionsdaten überschreiben darf.
    ''' </summary>
    ''' <value>Default = False</value>
    ''' <returns>Bollean, default false</returns>
    ''' <remarks></remarks>
    Public Property IsDataWritingBack() As Boolean Implements IDesignCodeCalculation.IsDataWritingBack
        Get
            ' Like the other delegating members, this reads and writes the selected variant only,
            ' so the value follows the selection rather than being stored here.
            Return m_SelectedVariant.IsDataWritingBack
        End Get
        Set(ByVal value As Boolean)
            m_SelectedVariant.IsDataWritingBack = value
        End Set
    End Property

    ''' <summary>
    ''' Liefert True wenn die Berechnung endlos oft dieselbe Eigeneschaft auswertet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsRepeated() As Boolean Implements IDesignCodeCalculation.IsRepeated
        Get
            Return m_SelectedVariant.IsRepeated
        End Get
    End Property

    Public ReadOnly Property Status As IStatus Implements IDesignCodeCalculation.Status
        Get
            Return m_SelectedVariant.Status
        End Get
    End Property

    Protected ReadOnly Property StudrailPosition As IStudrailPositionService
        Get
            ' The service is looked up lazily and cached only once found; while the container
            ' returns Nothing, each access queries it again.
            If m_StudrailPositionService Is Nothing Then
                m_StudrailPositionService = ServiceContainer.GetService(Of IStudrailPositionService)()
            End If
            Return m_StudrailPositionService
        End Get
    End Property

    Public Property SelectedVariant As IDesignCodeCalculation Implements IDesignCodeVariantsCalculation.SelectedVariant
        Get
            Return m_SelectedVariant
        End Get
        Set(ByVal value As IDesignCodeCalculation)

            ' Reference comparison: assigning the variant that is already selected does nothing,
            ' with no refresh, no studrail recreation and no PropertyChanged event.
            If Not m_SelectedVariant Is value Then
                'Register Property Changed
                If Not m_SelectedVariant Is Nothing Then
                    ' Handlers are detached from the previous variant so that only the newly
                    ' selected variant's requests and property changes are forwarded.
                    RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
                    RemoveHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If
                m_SelectedVariant = value
                If Not m_SelectedVariant Is Nothing Then
                    AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
                    AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
                End If
                ' The newly selected variant is refreshed before its studrail data is read below.
                DirectCast(m_SelectedVariant, IRefresh).Refresh()

                #Region "KopfbolzenPositions"
                ' Studrail positions are rebuilt only when more than one variant exists, which
                ' happens after Start added shear-head clones. The selected variant must be a
                ' SIA262Calculation, and 50 is added to its lsExisting value before passing it on.
                If Me.m_Variants.Count > 1 Then
                    If Not StudrailPosition Is Nothing Then
                        StudrailPosition.Create(DirectCast(m_SelectedVariant, SIA262Calculation).Combination, DirectCast(m_SelectedVariant, SIA262Calculation).lsExisting + 50, DirectCast(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                    End If

                End If
                #End Region

                ' Raised with a type-qualified name, for example
                ' "SIA262VariantsCalculation.SelectedVariant", through the string overload of
                ' OnPropertyChanged.
                OnPropertyChanged("SelectedVariant")
            End If
        End Set
    End Property

    Public Property SelectedVariantIndex As Integer Implements IDesignCodeVariantsCalculation.SelectedVariantIndex
        Get
            If m_SelectedVariant Is Nothing Then
                Return -1
            Else
                ' Also yields -1 when the selected variant is no longer in the list, which Start
                ' can cause when it removes the restored selection.
                Return m_Variants.IndexOf(m_SelectedVariant)
            End If

        End Get
        Set(ByVal value As Integer)

            ' Out-of-range values are ignored silently. With three variants, 2 selects the third
            ' one, while 3 or -1 leaves the selection unchanged.
            If value > -1 And value < m_Variants.Count Then
                ' Going through the property setter gives the same handler swap, refresh and
                ' change notification as a direct assignment.
                Me.SelectedVariant = m_Variants(value)
            End If
        End Set
    End Property

    Public ReadOnly Property Variants As IList(Of IDesignCodeCalculation) Implements IDesignCodeVariantsCalculation.Variants
        Get
            ' Returns the live list, not a copy, so callers see Start's rebuilds and any change
            ' they make affects the cost search.
            Return m_Variants
        End Get

    End Property

    ''' <summary>
    ''' The blade-column members only need the variant to implement IBladeColumn, but a0, b0 and
    ''' roundAngle below cast to SIA262Calculation and fail for any other type.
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
    Public ReadOnly Property a0 As Double Implements Global.SOLRITO.Contracts.IPerimeterDimensions.a0
        Get
            Return DirectCast(m_SelectedVariant, SIA262Calculation).a0
        End Get
    End Property
    Public ReadOnly Property b0 As Double Implements Global.SOLRITO.Contracts.IPerimeterDimensions.b0
        Get
            Return DirectCast(m_SelectedVariant, SIA262Calculation).b0
        End Get
    End Property
    Public ReadOnly Property roundAngle As Double Implements Global.SOLRITO.Contracts.IPerimeterDimensions.roundAngle
        Get
            ' roundAngle is served from the variant's delta value.
            Return DirectCast(m_SelectedVariant, SIA262Calculation).delta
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
    Public ReadOnly Property IsReinforcementNessessary() As Boolean Implements ICalculationResults.IsReinforcementNessessary
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).IsReinforcementNessessary
        End Get
    End Property
    Public ReadOnly Property PermissibleAnchorDistanceInSide() As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceInSide
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceInSide
        End Get

    End Property
    Public ReadOnly Property PermissibleAnchorDistanceOutSide() As Double Implements ICalculationResultsHDB.PermissibleAnchorDistanceOutSide
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).PermissibleAnchorDistanceOutSide
        End Get

    End Property
    Public ReadOnly Property StudrailPositions() As IStudrailPositions Implements ICalculationResults.StudrailPositions
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).StudrailPositions
        End Get

    End Property
    Public ReadOnly Property StudrailType() As String Implements ICalculationResults.StudrailType
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResults).StudrailType
        End Get

    End Property
    Public ReadOnly Property StudrailTypeBetween() As String Implements ICalculationResultsHDB.StudrailTypeBetween
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeBetween
        End Get
    End Property
    Public ReadOnly Property StudrailTypeInside() As String Implements ICalculationResultsHDB.StudrailTypeInside
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeInside
        End Get
    End Property
    Public ReadOnly Property StudrailTypeOutside() As String Implements ICalculationResultsHDB.StudrailTypeOutside
        Get
            Return DirectCast(m_SelectedVariant, ICalculationResultsHDB).StudrailTypeOutside
        End Get
    End Property

#End Region


#Region "Implementation of SOLRITO.Contracts.IViewkontroller or others"

    Private m_applicationService As IApplicationService
    ''' <summary>
    ''' Assigned only in the constructor; the setter is private, so the container cannot be swapped
    ''' later.
    ''' </summary>
    Public Property ServiceContainer() As IApplicationService Implements IDesignCodeVariantsCalculation.ServiceContainer
        <DebuggerStepThrough()>
        Get
            Return m_applicationService
        End Get
        Private Set(ByVal value As IApplicationService)
            m_applicationService = value
        End Set
    End Property


    ''' <summary>
    ''' Assigned at the start of each Start call from the service container.
    ''' </summary>
    Public Property ViewController() As IViewController
        <DebuggerStepThrough()>
        Get
            Return m_viewController
        End Get
        Private Set(ByVal value As IViewController)
            m_viewController = value
            If Not ViewController Is Nothing Then
                ' m_Position is set only here, so Start depends on a view controller whose model
                ' is a HDBPosition.
                m_Position = DirectCast(m_viewController.Model, HDBPosition)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Klont alle Datenzustände der angegebenen Berechnung der Kopfbolzen Position
    ''' </summary>
    ''' <param name="base"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CloneData(ByVal base As SIA262Calculation) As SIA262Calculation

        ' A Nothing base gives a Nothing clone, which the shear-head loop in Start would then
        ' dereference.
        If base Is Nothing Then Return Nothing

        ' Handlers pointing at this object are removed before serializing. Otherwise their
        ' delegates could draw this object into the serialized graph and leave the clone
        ' subscribed to it.
        RemoveHandler base.Requesting, AddressOf Me.DesignCodeCalculation_Requesting
        RemoveHandler base.PropertyChanged, AddressOf Me.DesignCodeCalculation_PropertyChanged

        Dim stream As New System.IO.MemoryStream
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Serialize(stream, base)
        ' The stream is rewound to position 0 so that deserialization reads from the start of what
        ' was just written.
        stream.Seek(0, System.IO.SeekOrigin.Begin)
        Dim cloneModel = DirectCast(formatter.Deserialize(stream), SIA262Calculation)
        ' The clone is given the same service container and kernel services as the base, so it
        ' uses the shared services rather than whatever deserialization left in those properties.
        cloneModel.ServiceContainer = base.ServiceContainer
        cloneModel.CalculationKernelService = base.CalculationKernelService
        ' Assigning the function name sets the return value; the stream is closed afterwards and
        ' the base's handlers are restored.
        CloneData = cloneModel
        stream.Close()

        AddHandler base.Requesting, AddressOf Me.DesignCodeCalculation_Requesting
        AddHandler base.PropertyChanged, AddressOf Me.DesignCodeCalculation_PropertyChanged

    End Function

#End Region


#Region "INTERFACE ISetStudAvailable"
    Public Sub SetStudAvailable() Implements ISetStudAvailable.SetStudAvailable
        ' Forwarded only to the selected variant; other variants in the list are not updated.
        DirectCast(m_SelectedVariant, ISetStudAvailable).SetStudAvailable()
    End Sub
#End Region


    ''' <summary>
    ''' Methode, die die Berechnung startet
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Start() Implements IDesignCodeCalculation.Start

        ' Both services are fetched again on each Start call. Setting ViewController also sets
        ' m_Position, which every later step reads.
        Me.m_SteelShearHeadService = ServiceContainer.GetService(Of ISteelShearHeadService)()
        Me.ViewController = ServiceContainer.GetService(Of IViewController)()

        ' Clones from an earlier run are dropped, and the current selection becomes the only
        ' variant and index 0.
        Me.m_Variants.Clear()
        Me.m_Variants.Add(m_SelectedVariant)

        ' Only HDB2er3er arrangements create clones; for any other arrangement, exactly one
        ' variant is calculated.
        If m_Position.Arrangement.Art = Global.SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er Then


            ' The base is marked HDB2er3er, while each clone below is switched to HDBcomplete with
            ' a steel shear head.
            DirectCast(m_SelectedVariant, SIA262Calculation).HDBArt = EnumDictionary.eHDBArt.HDB2er3er

            If m_SteelShearHeadService.Selection Then

                For i = 0 To m_SteelShearHeadService.AllowableSteelShearHeads.Count - 1


                    ' Each clone is copied from the base, which is still the selection during this
                    ' loop, and then given one allowable shear head.
                    Dim cloneModel = CloneData(DirectCast(m_SelectedVariant, SIA262Calculation))
                    cloneModel.SteelShearHead = m_SteelShearHeadService.AllowableSteelShearHeads(i)

                    ' Each clone gets UnitCase 1 and the position's c in millimetres. It also
                    ' takes both a and b from the shear head's X in millimetres, so a equals b.
                    cloneModel.UnitCase = 1
                    cloneModel.cSSH = m_Position.StealShearHead.c(Linear.mm)
                    cloneModel.a = cloneModel.SteelShearHead.X.Value(Linear.mm)
                    cloneModel.b = cloneModel.SteelShearHead.X.Value(Linear.mm)
                    cloneModel.WithSteelShearHead = True
                    cloneModel.HDBArt = EnumDictionary.eHDBArt.HDBcomplete

                    Me.m_Variants.Add(cloneModel)

                Next
            End If


        End If

        'Speichere zunächst die momentan selektierte Variante ab.
        Dim selectedVariantTemp As IDesignCodeCalculation = m_SelectedVariant

        'Führen für alle Varianten die Berechnung in der Berechnungsklasse durch.
        For i As Integer = 0 To Me.m_Variants.Count - 1
            ' CType fails for any variant that is not a SIA262Calculation.
            Dim Temp = CType(m_Variants(i), SIA262Calculation)
            ' Messages are shown only when a single variant is calculated. With the base plus two
            ' clones the count is 3, so all three run with ShowMessage = False.
            Temp.ShowMessage = (m_Variants.Count = 1)
            ' The selection points at the running variant so that forwarded members answer for it,
            ' but handlers are not moved. Clones carry no subscription to this object, so their
            ' events are not forwarded during the run.
            m_SelectedVariant = m_Variants(i)
            ' Each variant is refreshed before it is started.
            Temp.Refresh()
            m_Variants(i).Start()
        Next

        'Stelle zum Schluss die ursprüngliche Variante wieder her, um sie als selektierte Variante zu markieren
        m_SelectedVariant = selectedVariantTemp

        'Lösche die Kopie aus den Varianten
        If m_Position.Arrangement.Art = Global.SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er Then
            ' If the position's shear head has an opening on any side, the restored base is taken
            ' out of the list, so the cost search below only compares shear-head clones.
            If m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom _
                Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight Then
                m_Variants.Remove(m_SelectedVariant)
            End If
        End If


        'Suche die Variante mit den geringsten Kosten
        Dim tmpCosts = Double.MaxValue
        ' Stays Nothing when no variant is error-free, in which case the restored selection is
        ' kept.
        Dim tmpCalculation As SIA262Calculation = Nothing


        For i As Integer = 0 To Me.m_Variants.Count - 1
            Dim temp = CType(m_Variants(i), SIA262Calculation)    'Convert from IDesignCodeCalculation to SIA262_Calculation

            ' A variant qualifies only with ErrNr 0 and a strictly lower cost, so the first of
            ' equal costs wins. With costs 120 (ErrNr 0), 95 (ErrNr 3) and 100 (ErrNr 0), the
            ' variant costing 100 is chosen.
            If temp.ErrNr = 0 And temp.Costs < tmpCosts Then
                'Neuer Kostenminimum gefunden
                tmpCosts = temp.Costs
                tmpCalculation = temp
            End If
        Next


        #Region "Spezialabfrage für SSH"
        ' When the view controller writes data back, a variant whose shear-head name equals the
        ' position's shear-head marking replaces the cost choice. The first match in list order
        ' wins, and a position without a marking keeps the cheapest variant.
        If m_viewController.IsDataWritingBack Then
            If Me.m_Variants.Count > 1 Then
                For i As Integer = 0 To Me.m_Variants.Count - 1
                    Dim temp = CType(m_Variants(i), SIA262Calculation)    'Convert from IDesignCodeCalculation to SIA262_Calculation
                    If m_Position.StealShearHead IsNot Nothing AndAlso m_Position.StealShearHead.Marking.Length > 0 And _
                        temp.SteelShearHead IsNot Nothing AndAlso m_Position.StealShearHead.Marking = temp.SteelShearHead.Name Then
                        'Variante mit dem selben Namen gefunden vom Typ SSH wurde gefunden
                        tmpCalculation = temp
                        Exit For
                    End If
                Next
            End If
        End If
        #End Region

        'Update SelectedVariant
        If tmpCalculation IsNot Nothing Then

            ' The handlers are swapped as in the SelectedVariant setter, but
            ' PropertyChanged("SelectedVariant") is not raised here.
            If Not m_SelectedVariant Is Nothing Then
                'Register Property Changed
                RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = tmpCalculation
            AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            DirectCast(m_SelectedVariant, IRefresh).Refresh()

            #Region "KopfbolzenPositions"

            ' Studrail positions are rebuilt for the chosen variant under the same
            ' more-than-one-variant rule as the setter.
            If Me.m_Variants.Count > 1 Then
                If Not StudrailPosition Is Nothing Then
                    StudrailPosition.Create(DirectCast(m_SelectedVariant, SIA262Calculation).Combination, DirectCast(m_SelectedVariant, SIA262Calculation).lsExisting + 50, DirectCast(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                End If

            End If

            #End Region

        End If

        'Fügt die Teil-Berechnung 2 zur Variantenliste hinzu
        If m_Position.Arrangement.Art = Global.SOLRITO.Contracts.EnumDictionary.HDBArt.HDB2er3er Then

            ' If the shear head has an opening and the chosen variant has no steel shear head,
            ' that variant is put back at the end of the list, since it may have been removed
            ' above. It is then refreshed and its studrail positions are rebuilt.
            If (m_Position.StealShearHead.IsOpeningTop Or m_Position.StealShearHead.IsOpeningBottom _
                Or m_Position.StealShearHead.IsOpeningLeft Or m_Position.StealShearHead.IsOpeningRight) _
                AndAlso DirectCast(m_SelectedVariant, SIA262Calculation).SteelShearHead Is Nothing Then

                m_Variants.Add(m_SelectedVariant)
                DirectCast(m_SelectedVariant, IRefresh).Refresh()

                If Me.m_Variants.Count > 1 Then
                    If Not StudrailPosition Is Nothing Then
                        StudrailPosition.Create(DirectCast(m_SelectedVariant, SIA262Calculation).Combination, DirectCast(m_SelectedVariant, SIA262Calculation).lsExisting + 50, DirectCast(m_SelectedVariant, SIA262Calculation).PermissibleAnchorDistanceInSide, DirectCast(m_SelectedVariant, SIA262Calculation).SteelShearHead)
                    End If
                End If

                ' The user is asked to confirm the SelectionOfAnEuropilzIsNotPossible request only
                ' when the selected variant is not writing data back. The request is raised with
                ' this object as sender.
                If DirectCast(m_SelectedVariant, SIA262Calculation).IsDataWritingBack = False Then
                    OnRequesting(Me, New RequestEventArgs(New ParameterRequest(Of OkRequest)("SelectionOfAnEuropilzIsNotPossible", OkRequest.Ok)))
                End If
            End If


        End If

    End Sub


    Public Function IsBladeColumn() As Boolean Implements IBladeColumn.IsBladeColumn
        ' Forwarded to the selected variant, which must implement IBladeColumn.
        Return DirectCast(m_SelectedVariant, IBladeColumn).IsBladeColumn
    End Function


    ''' <summary>
    ''' Returns the selection to the first variant, moving the handlers, and then refreshes it.
    ''' Unlike the SelectedVariant setter, it raises no PropertyChanged and does not rebuild
    ''' studrail positions.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh, IDesignCodeCalculation.Refresh

        ' Throws if the list is empty, since index 0 is read unconditionally.
        If m_SelectedVariant IsNot m_Variants(0) Then

            If Not m_SelectedVariant Is Nothing Then
                RemoveHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
                RemoveHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged
            End If
            m_SelectedVariant = m_Variants(0)
            AddHandler DirectCast(m_SelectedVariant, IRequesting).Requesting, AddressOf DesignCodeCalculation_Requesting
            AddHandler DirectCast(m_SelectedVariant, INotifyPropertyChanged).PropertyChanged, AddressOf DesignCodeCalculation_PropertyChanged

        End If

        DirectCast(m_SelectedVariant, IRefresh).Refresh()
    End Sub

    Private Sub SIA262_Calculation_AnordnungIsModified()

    End Sub

    Private Sub DesignCodeCalculation_Requesting(sender As Object, e As RequestEventArgs)
        ' The event is re-raised with the variant as sender, not this object, so listeners can
        ' tell which calculation asked.
        Me.OnRequesting(sender, e)
    End Sub

    Protected Sub OnRequesting(sender As Object, e As RequestEventArgs)
        RaiseEvent Requesting(sender, e)
    End Sub

    Public Sub DesignCodeCalculation_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' The variant's own event args are passed on unchanged, without the type-name prefix that
        ' the string overload adds.
        OnPropertyChanged(sender, e)
    End Sub

    Protected Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

    Protected Sub OnPropertyChanged(ByVal info As String)
        ' The property name is prefixed with the runtime type name: for "SelectedVariant" on this
        ' class, it becomes "SIA262VariantsCalculation.SelectedVariant".
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Format("{0}.{1}", Me.GetType().Name, info)))
    End Sub

    ''' <summary>
    ''' Answered by the selected variant, like the results.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        ' The selected variant must implement IServiceProvider, or the cast throws.
        Return DirectCast(m_SelectedVariant, IServiceProvider).GetService(serviceType)
    End Function


End Class
End Namespace
