' Draws the plan view of a punching shear arrangement. It rebuilds every graphic from the current
' position's results or from the arrangement service's stud rail list, and a StudRailDimensionPlan
' child adds dimension lines. Calculation events clear the plan or rebuild it, and arrangement
' service events rebuild it or refresh it in place. A motion corridor visibility flag is bound
' from the graphic controller and passed on to each corridor graphic it creates. Init must supply
' the position before any build. The shared offset is applied to both this item and its dimension
' child after each build.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports Pririra.Contracts
Imports Pririra.Graphic2D.Factories
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions
Imports HdbZ.Contracts
Imports HdbZ.Graphic2D
Imports HdbZ.Results

Public Class ArrangementPlan
    Inherits AGraphicItem

#Region "Fields"
    ' --- Arrangement Plan ---

    Private calculationService As ICalculationService = Nothing
    ''' <summary>
    ''' Stays Nothing when the service container has no IArrangementService, and every use below
    ''' checks for that.
    ''' </summary>
    Private arragementService As IArrangementService = Nothing
    ''' <summary>
    ''' Translation applied to the finished plan; the OffSet setter also forwards it to the
    ''' dimension child, so both move by the same amount.
    ''' </summary>
    Private _OffSet As New PointF(0, 0)

    Private _studRailDimensioning As StudRailDimensionPlan = Nothing
    ''' <summary>
    ''' Set only through Init; every build path and StudRailDimensionBounds read it, so Init must
    ''' run first.
    ''' </summary>
    Private _position As HDBPosition

    Public Event Changed(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Decides whether service events are subscribed; Dispose checks the same flag so it only
    ''' unsubscribes what the constructor added.
    ''' </summary>
    Private m_withEventHandling As Boolean

    Private m_motionCorridorsVisible As Boolean
    Private Shared ReadOnly m_motionCorridorsVisibleArgs As PropertyChangedEventArgs = _
        EventExtensions.CreatePropertyChangedArgs(Of ArrangementPlan)(Function(o) o.MotionCorridorsVisible)

    ''' <summary>
    ''' Filled only by CreateArrangementDetail from the detail dimension line, and exposed through
    ''' DimensionLineDetailBounds.
    ''' </summary>
    Private _dimensionPlanDetailBounds As RectangleF

    ''' <summary>
    ''' True only while InitPrinting runs CreateArrangement, so vibration channels appear in print
    ''' and preview output but not in the interactive plan.
    ''' </summary>
    Private _vibrationChannelsVisible As Boolean = False
#End Region

#Region "Constructors"
    Public Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceProvider As IServiceProvider, ByVal withEventHandling As Boolean)
        MyBase.New(_Viewport, serviceProvider)

        m_withEventHandling = withEventHandling

        ' May be Nothing; CreateArrangement still dereferences it, so building needs a calculation
        ' service.
        calculationService = ServiceContainer.GetService(Of ICalculationService)()

        If m_withEventHandling AndAlso Not calculationService Is Nothing Then
            AddHandler calculationService.Cleared, AddressOf calculationService_Cleared
            AddHandler calculationService.Calculated, AddressOf calculationService_Calculated
        End If

        Dim hdb2dGraphicController As IHDB2DGraphicController = m_serviceProvider.GetService(Of IHDB2DGraphicController)()
        If Not hdb2dGraphicController Is Nothing Then
            ' One-way binding from the controller's visibility setting into
            ' MotionCorridorsVisible; ForceTargetUpdate copies the current value at once instead
            ' of waiting for the first change.
            m_bindings.AddOneWay( _
                Function() hdb2dGraphicController.PlanMotionCorridorsVisibility, _
                Function() MotionCorridorsVisible _
                ).ForceTargetUpdate()
        End If

        arragementService = ServiceContainer.GetService(Of IArrangementService)()

        If m_withEventHandling AndAlso Not arragementService Is Nothing Then
            AddHandler arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
        End If

        ' Created with the same event flag, so the child also reacts to arrangement service events
        ' when this item does.
        _studRailDimensioning = New StudRailDimensionPlan(_Viewport, Me.ServiceContainer, withEventHandling)
    End Sub

    ''' <summary>
    ''' Undoes the subscriptions made in the constructor, so the services stop calling a disposed
    ''' plan, and then disposes the dimension child.
    ''' </summary>
    Public Overloads Sub Dispose()
        If m_withEventHandling AndAlso Not calculationService Is Nothing Then
            RemoveHandler calculationService.Calculated, AddressOf calculationService_Calculated
            RemoveHandler calculationService.Cleared, AddressOf calculationService_Cleared
        End If

        If m_withEventHandling AndAlso Not arragementService Is Nothing Then
            RemoveHandler arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
        End If

        If Not _studRailDimensioning Is Nothing Then
            _studRailDimensioning.Dispose()
        End If

    End Sub
#End Region

#Region "Properties"
    Public Property OffSet() As PointF
        Get
            Return _OffSet
        End Get
        Set(ByVal value As PointF)

            _OffSet = value
            ' Keeps the child's offset equal to this one, because the child applies its own offset
            ' in CreateDimensionLines.
            _studRailDimensioning.OffSet = _OffSet
        End Set
    End Property

    ''' <summary>
    ''' Area to fit for stud rail dimensioning. For FZ positions it is always this item's own
    ''' bounds. Otherwise it uses the child's bounds only when the child holds graphics and its
    ''' bounds are more than 0.1 wide and high. A 0.05 wide result, for example, falls back to
    ''' MyBase.Bounds().
    ''' </summary>
    Public ReadOnly Property StudRailDimensionBounds() As RectangleF
        Get
            If _position.Common.Product = EProduct.FZ Then
                Return MyBase.Bounds()
            Else
                If _studRailDimensioning.Collection.Count > 0 Then
                    If _studRailDimensioning.Bounds.Width > 0.1 Then
                        If _studRailDimensioning.Bounds.Height > 0.1 Then
                            Return _studRailDimensioning.Bounds
                        End If
                    End If
                End If

                Return MyBase.Bounds()
            End If
        End Get
    End Property

    Public Property MotionCorridorsVisible() As Boolean
        Get
            Return m_motionCorridorsVisible
        End Get
        Set(ByVal value As Boolean)
            ' Skips equal values, so the property changed event and the viewport refresh happen
            ' only on a real change.
            If m_motionCorridorsVisible <> value Then
                m_motionCorridorsVisible = value
                ' Raising this lets the per-corridor bindings made in CreateArrangement update
                ' each corridor's Visible flag.
                Me.firePropertyChangedEvent(m_motionCorridorsVisibleArgs)

                Me.Viewport.Refresh()
            End If
        End Set
    End Property

    Public Property DimensionLineDetailBounds As RectangleF
        Get
            Return _dimensionPlanDetailBounds
        End Get
        Set(value As RectangleF)
            _dimensionPlanDetailBounds = value
        End Set
    End Property

#End Region

#Region "Init Interface"

    Public Overrides Sub Init(ByRef position As HDBPosition)
        _position = position
    End Sub
#End Region

#Region "Init new Position Print & Preview"
    ''' <summary>
    ''' With "Detail", only the detail view is drawn, and the plan is not cleared first. Any other
    ''' specification builds the full plan with vibration channels switched on. The flag is reset
    ''' afterwards so later interactive rebuilds leave the channels out.
    ''' </summary>
    Public Overrides Sub InitPrinting(ByVal specification As String)
        If specification.Equals("Detail") Then
            CreateArrangementDetail(specification)
            Return
        End If

        _vibrationChannelsVisible = True
        CreateArrangement()
        _vibrationChannelsVisible = False
    End Sub
#End Region

#Region "Modify Object"

    ''' <summary>
    ''' Left empty on purpose: changes reach this plan through the service event handlers, not
    ''' through Modify.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
    End Sub
#End Region

#Region "Clear Object"
    Public Overrides Sub Clear()
        MyBase.Clear()
    End Sub
#End Region

#Region "Events"
    Private Sub calculationService_Cleared(ByVal sender As Object, ByVal e As EventArgs)
        Me.Clear()
    End Sub

    Private Sub calculationService_Calculated(ByVal sender As Object, ByVal e As EventArgs)
        ' A finished calculation always triggers a full rebuild, because the results that
        ' CreateArrangement reads have changed.
        CreateArrangement()
    End Sub
#End Region

#Region "Create Arrangement"

    ''' <summary>
    ''' Rebuilds the whole plan from scratch. HDB positions, and any position without a Pririra
    ''' strategy, are drawn from HDBZ results (HDB-Z element type) or from the arrangement service's
    ''' rail list. All others go through PlanFactory. An early return leaves the plan empty,
    ''' does not re-add the dimension child and does not raise Changed.
    ''' </summary>
    Public Sub CreateArrangement()
        Me.Clear()

        ' Or evaluates both sides, so the Pririra strategy is read even for HDB positions.
        If _position.Common.Product = EProduct.HDB Or calculationService.PririraCalculationStrategy Is Nothing Then

            If _position.Arrangement.Art = EnumDictionary.HDBArt.HDBZ Then

                ' Without results or with a failed status, nothing is drawn and the plan stays
                ' cleared.
                If _position.Results Is Nothing Or Not calculationService.Status.OK Then
                    Return
                End If

                Dim arrangement As IHDBZArrangement = Nothing
                ' For ETAD results the arrangement comes from the static results; for ETA results
                ' it is read directly. Any other result type leaves it Nothing and ends the build.
                If TypeOf _position.Results Is ETADResults Then
                    arrangement = DirectCast(_position.Results, ETADResults).StaticResults.Arrangement
                ElseIf TypeOf _position.Results Is ETAResults Then
                    arrangement = DirectCast(_position.Results, ETAResults).Arrangement
                End If

                If arrangement Is Nothing Then
                    Return
                End If

                If _vibrationChannelsVisible Then
                    Dim vp_vibrationChannel As vp_PartPicture = GraphicFactory.CreateVibrationChannels(_position, Viewport, arrangement)
                    Me.Add(vp_vibrationChannel)
                End If

                Dim motionCorridors = GraphicFactory.CreateMotionCorridors(Viewport, arrangement)
                ' Each rebuild binds the new corridor graphic to MotionCorridorsVisible, and
                ' ForceTargetUpdate applies the current setting to it right away.
                m_bindings.AddOneWay(
                    Function() MotionCorridorsVisible,
                    Function() motionCorridors.Visible
                    ).ForceTargetUpdate()

                Me.Add(motionCorridors)

                Dim planDimensionLine As PlanDimensionLines = New PlanDimensionLines(Me.Viewport)
                Me.Add(planDimensionLine)
                ' The arrangement is assigned after Add, so the dimension line already belongs to
                ' this item when it gets its data.
                planDimensionLine.Arrangement = arrangement

                For Each element As IHDBZPosition In arrangement.Elements
                    ' The callback given to each element graphic calls DragDropStudRail on the
                    ' service, which raises the DragDropStudRail event that the handler below
                    ' reacts to.
                    Me.Add(GraphicFactory.CreatePlan(Me.Viewport, element, _OffSet, Me.m_serviceProvider.GetService(Of ColorProxyController)(),
                                                     Sub()
                                                         m_serviceProvider.GetService(Of IArrangementService)().DragDropStudRail()
                                                     End Sub))
                Next
            Else

                If arragementService Is Nothing OrElse arragementService.StudRailList Is Nothing Then
                    Return
                End If

                Dim i As Integer
                For i = 0 To arragementService.StudRailList.Count - 1
                    ' One StudRailPlan per rail in list order; each receives the offset and the
                    ' service provider.
                    Me.Add(New StudRailPlan(Me.Viewport, arragementService.StudRailList(i), _OffSet, m_serviceProvider))
                Next
            End If
        Else
            If _position.Results Is Nothing Or Not calculationService.Status.OK Then
                Return
            End If

            Dim results As Pririra.Contracts.IResults
            ' ETAD results are reduced to their static results so PlanFactory always receives a
            ' plain IResults.
            If TypeOf _position.Results Is Pririra.Contracts.IETADResults Then
                results = DirectCast(_position.Results, Pririra.Contracts.IETADResults).StaticResults
            Else
                results = DirectCast(_position.Results, Pririra.Contracts.IResults)
            End If

            If results Is Nothing Then
                Return
            End If

            PlanFactory.AddArrangement(_position, results.Arrangement, Me, m_bindings, Me.m_serviceProvider.GetService(Of ColorProxyController)())
        End If

        ' Moves all graphics added so far by the offset; the dimension child is added afterwards
        ' because CreateDimensionLines already applied the offset to it.
        Me.Move(_OffSet.X, _OffSet.Y)

        _studRailDimensioning.CreateDimensionLines()

        ' Clear at the start removed the child, so it is added again on every successful build.
        Me.Add(_studRailDimensioning)
        RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Draws only the dimension lines and the elements with RingNumber 1, and records the detail
    ''' bounds. It does not clear first, so callers start from an empty plan.
    ''' </summary>
    Private Sub CreateArrangementDetail(ByVal specification As String)
        Dim arrangement As IHDBZArrangement = Nothing
        If TypeOf _position.Results Is ETADResults Then
            arrangement = DirectCast(_position.Results, ETADResults).StaticResults.Arrangement
        ElseIf TypeOf _position.Results Is ETAResults Then
            arrangement = DirectCast(_position.Results, ETAResults).Arrangement
        End If

        ' Skipped when the arrangement is missing or has no elements, and
        ' _dimensionPlanDetailBounds then keeps its previous value.
        If Not arrangement Is Nothing AndAlso arrangement.Elements.Count <> 0 Then
            Dim planDimensionLine As PlanDimensionLines = New PlanDimensionLines(Me.Viewport)
            Me.Add(planDimensionLine)
            planDimensionLine.Arrangement = arrangement
            planDimensionLine.Refresh(specification, _position.Geometry.Column)
            _dimensionPlanDetailBounds = planDimensionLine.DetailBounds


            For Each element As IHDBZPosition In arrangement.Elements.Where(Function(i) i.RingNumber = 1)
                Me.Add(GraphicFactory.CreatePlan(Me.Viewport, element, _OffSet, Me.m_serviceProvider.GetService(Of ColorProxyController)(),
                                                             Sub()
                                                                 m_serviceProvider.GetService(Of IArrangementService)().DragDropStudRail()
                                                             End Sub))
            Next

        End If
    End Sub
#End Region

#Region "ArrangementService Event Chain"
    Private Sub arragementService_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' Inserting or removing a rail changes which graphics exist, so the whole plan is
            ' rebuilt.
            Case "InsertStudRail", "RemoveStudRail"
                Me.CreateArrangement()
                Me.Viewport.Refresh()

            ' A drag only moves existing rails, so the current graphics are refreshed in place
            ' instead of being rebuilt.
            Case "DragDropStudRail"
                Dim studRailList As List(Of StudRailPlan) = Collection.OfType(Of StudRailPlan).ToList()
                studRailList.ForEach(Sub(plan As StudRailPlan)
                                         plan.Refresh()
                                     End Sub)

                ' SingleOrDefault throws if more than one PlanDimensionLines is present; each
                ' build adds at most one after clearing.
                Dim planDimensionLine As PlanDimensionLines = Collection.OfType(Of PlanDimensionLines).SingleOrDefault()
                If Not ReferenceEquals(planDimensionLine, Nothing) Then
                    planDimensionLine.Refresh()
                    ' The offset is applied again after Refresh because Refresh recomputes the
                    ' lines.
                    planDimensionLine.Move(_OffSet.X, _OffSet.Y)

                    Me.Viewport.Refresh()
                End If
        End Select
    End Sub
#End Region


End Class
