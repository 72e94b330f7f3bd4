' Draws a plan view of a slab on its support as one composite picture made of a wall, a structural
' component, a loads graphic, a stud arrangement, a coordinate system and two dimension-line
' containers, and rebuilds or updates them together. Init must run first, because it stores the
' position that Modify and SetLines read and creates the dimension lines through InitLines. Modify
' then passes a changed property name to each part, re-adds the parts when the slab type changes,
' and realigns the dimension lines and the whole picture by OffSet. When built with event
' handling, calculation events call Modify and focus events highlight the matching dimension line.
Imports System.ComponentModel
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports SellaVia.ViewGraphic.vp_Dimensional_Line

Namespace HDBS

    Public Class GeoPlan
        Inherits vp_PartPicture
        Implements IGraphicHDBS


        ''' <summary>
        ''' Set by Init. Modify, SetLines and AddWallAndStructuralComponent read its slab geometry,
        ''' so none of them can run before Init.
        ''' </summary>
        Private position As IPositionHDBS
        Private m_serviceContainer As IApplicationService = Nothing
        Protected ReadOnly m_measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' withEventHandling decides whether the plan listens to calculation and focus events, and
        ''' Dispose checks the same flag to undo exactly those subscriptions.
        ''' </summary>
        Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As IApplicationService, ByVal withEventHandling As Boolean)
            MyBase.New(_Viewport)
            Me.ServiceContainer = serviceContainer
            m_withEventHandling = withEventHandling
            viewController = serviceContainer.GetService(Of IViewController)()
            ' The four parts share this plan's viewport and service container, and only the
            ' arrangement also gets the event flag.
            structuralComponent = New StructuralComponentPlan(_Viewport, serviceContainer)
            wall = New WallPlan(_Viewport, serviceContainer)
            loads = New LoadsPlan(_Viewport, serviceContainer)
            arrangement = New ArrangementPlan(_Viewport, serviceContainer, m_withEventHandling)

            CalculationService = serviceContainer.GetService(Of ICalculationService)()
            ' Without event handling, the jump skips the calculation subscriptions but still
            ' builds the coordinate system and reads the focus service.
            If Not m_withEventHandling Then GoTo init
            If CalculationService IsNot Nothing Then
                AddHandler CalculationService.Calculated, AddressOf calculated
                AddHandler CalculationService.Cleared, AddressOf calculationCleared
            End If
init:
            _coordinateSystem = New vp_CoordinateSystem(_Viewport)
            ' The viewport's secondary linear unit symbol comes from the shared measurement
            ' controller instance, not from m_measurementUnit.
            Dim dataObj = HDB2DMeasurementController.GetInstance()
            _Viewport.SecondaryLMeasure_Str = dataObj.LinearUnit.Symbol
            focusService = serviceContainer.GetService(Of IFocusService)()
            If m_withEventHandling AndAlso focusService IsNot Nothing Then

                AddHandler focusService.GotFocus, AddressOf OnGotFocus
                AddHandler focusService.LostFocus, AddressOf OnLostFocus
            End If

        End Sub
        Private viewController As IViewController = Nothing


        Private _offSet As PointF = New PointF(0.0F, 0.0F)

        Private structuralComponent As StructuralComponentPlan = Nothing
        Private wall As WallPlan = Nothing
        Private loads As LoadsPlan = Nothing
        Private arrangement As ArrangementPlan = Nothing
        Private dimLinesStructuralComponent As DimensionLines
        Private dimLinesWall As DimensionLines
        Private isPrinting As Boolean = False
        Private _coordinateSystem As vp_CoordinateSystem = Nothing
        Private CalculationService As ICalculationService = Nothing
        Private focusService As IFocusService
        Private m_dimensionLine_LineWith As cLineWith

        ''' <summary>
        ''' Width for a highlighted dimension line: a default cLineWith scaled by 3.
        ''' </summary>
        Private m_SelectedDimensionLine_LineWith As cLineWith = New cLineWith() * 3.0F
        ''' <summary>
        ''' Property name of the highlighted line. It is empty when no line is highlighted or when a
        ''' highlight could not be applied.
        ''' </summary>
        Private m_SelectedDimensionLine As String = String.Empty
        ''' <summary>
        ''' HighlightDimensionLine stores a line's own color here before recoloring it, and puts it
        ''' back when removing the highlight.
        ''' </summary>
        Private m_OldDimensionLineColor As Color = Color.Red
        Private m_withEventHandling As Boolean
        ''' <summary>
        ''' Undoes the constructor's calculation subscriptions under the same flag and disposes the
        ''' structural component and the arrangement. The early exit skips the focus handlers, which
        ''' were only added when the flag was set.
        ''' </summary>
        Public Sub Dispose()
            If m_withEventHandling Then
                If CalculationService IsNot Nothing Then
                    RemoveHandler CalculationService.Calculated, AddressOf calculated
                    RemoveHandler CalculationService.Cleared, AddressOf calculationCleared
                End If
            End If

            If structuralComponent IsNot Nothing Then structuralComponent.Dispose()
            If arrangement IsNot Nothing Then arrangement.Dispose()
            If Not m_withEventHandling Then Exit Sub
            If focusService IsNot Nothing Then
                RemoveHandler focusService.GotFocus, AddressOf OnGotFocus
                RemoveHandler focusService.LostFocus, AddressOf OnLostFocus
            End If
        End Sub

        Public Property ServiceContainer As IApplicationService
            <DebuggerStepThrough>
            Get
                Return m_serviceContainer
            End Get
            Private Set(value As IApplicationService)
                m_serviceContainer = value
            End Set
        End Property

        ''' <summary>
        ''' Base offset for placing the picture. Init, Modify and InitPrinting add it to every move.
        ''' </summary>
        Public Property OffSet As PointF
            Get
                Return _offSet
            End Get
            Set(value As PointF)
                _offSet = value
            End Set
        End Property

        ''' <summary>
        ''' One dimension part placed at half the component's height and spanning its full height.
        ''' The "beff" string is the same value the focus handlers look for as a line ID in
        ''' dimLinesStructuralComponent.
        ''' </summary>
        Private ReadOnly Property StructuralComponentLineParts As List(Of DimensionLinePart)
            Get
                Dim result = New List(Of DimensionLinePart)
                Dim bounds = structuralComponent.Bounds
                result.Add(New DimensionLinePart(bounds.Height / 2, bounds.Height, "", False, "beff"))
                Return result
            End Get
        End Property

        ''' <summary>
        ''' One part from the wall's left X across its width, labeled "t = ". "T" is the value the
        ''' focus handlers look for as a line ID in dimLinesWall.
        ''' </summary>
        Private ReadOnly Property WallLineParts As List(Of DimensionLinePart)
            Get
                Dim result = New List(Of DimensionLinePart)

                Dim bounds = wall.Bounds
                result.Add(New DimensionLinePart(bounds.X, bounds.Width, "t = ", True, "T"))

                Return result
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the picture from the view controller's model for output. Init recreates all
        ''' parts, Modify applies the specification, and then each part runs its own InitPrinting.
        ''' isPrinting is True only for the length of this call.
        ''' </summary>
        Public Sub InitPrinting(specification As String) Implements IGraphicBase.InitPrinting

            isPrinting = True

            ' The model must be an IPositionHDBS, or DirectCast throws.
            Dim pos As IPositionHDBS = DirectCast(CType(ServiceContainer.GetService(Of IViewController)(), IController).Model, IPositionHDBS)
            Init(pos)

            Modify(specification)
            arrangement.InitPrinting(specification)

            wall.InitPrinting(specification)
            wall.Reset()
            structuralComponent.InitPrinting(specification)
            structuralComponent.Reset()
            loads.Visible = Not (pos.Geometry.Slab.SlabType = SlabTyp.BottomPlate)
            loads.InitPrinting(specification)
            loads.Reset()
            _coordinateSystem.MoveTo(0, 0)
            SetLines()

            ' Here the whole picture is moved to the wall dimension line's left bound; Init
            ' applies that shift only to the arrangement.
            MoveTo(OffSet.X + dimLinesWall.Bounds.X, OffSet.Y)
            Reset()
            isPrinting = False
        End Sub
        ''' <summary>
        ''' Requires Init to have run. changedProperty can also be a tag from the calculation
        ''' handlers. Only "Slab.SlabType" is handled specially here, and every other value just
        ''' goes on to the parts.
        ''' </summary>
        Public Sub Modify(ByVal changedProperty As String) Implements IGraphicBase.Modify

            ' A slab type change re-adds both parts because CastInSituSlab and BottomPlate add them in
            ' opposite order.
            If changedProperty.Equals("Slab.SlabType") Then AddWallAndStructuralComponent()

            structuralComponent.Modify(changedProperty)

            structuralComponent.Reset()

            wall.Modify(changedProperty)

            wall.Reset()

            loads.Modify(changedProperty)
            ' Loads are hidden for a bottom plate; Init and InitPrinting apply the same rule.
            loads.Visible = Not (position.Geometry.Slab.SlabType = SlabTyp.BottomPlate)
            loads.Reset()

            _coordinateSystem.MoveTo(0, 0)
            BringToFront(_coordinateSystem)

            BringToFront(loads)

            SetLines()

            ' The vertical shift is half the structural component's height. For example, a
            ' component 40 high with OffSet (0, 0) gives Move(0, 20).
            Move(OffSet.X, OffSet.Y + structuralComponent.Bounds.Height / 2)
        End Sub
        ''' <summary>
        ''' Fully rebuilds the picture for a position. Clear drops every child, so the parts are
        ''' re-added and new dimension-line containers are made on each call. The position must be
        ''' an HDBPosition, because the arrangement's Init casts it to that type.
        ''' </summary>
        Public Sub Init(ByRef position As IPositionHDBS) Implements IGraphicHDBS.Init
            Me.position = position
            Clear()
            AddWallAndStructuralComponent()

            Add(arrangement)
            arrangement.Init(CType(position, HDBPosition))
            Add(loads)
            loads.Init(position)

            loads.Visible = Not (position.Geometry.Slab.SlabType = SlabTyp.BottomPlate)
            loads.Reset()

            Add(_coordinateSystem)
            _coordinateSystem.SetValues(0.0#, 0.0#, 15.0#)
            ' InitLines must come before SetLines, which fills the containers it creates.
            InitLines()
            SetLines()

            Move(OffSet.X, OffSet.Y + structuralComponent.Bounds.Height / 2)
            ' The arrangement is placed at the wall dimension line's left bound, which is current
            ' only because SetLines has just run.
            arrangement.MoveTo(OffSet.X + dimLinesWall.Bounds.X, OffSet.Y)
        End Sub
        Public Overrides Sub Clear()
            MyBase.Clear()
        End Sub 'Clear

        Private Sub SetLines()
            ' CBool turns any nonzero SlabWidthOption into True, which switches on both end flags
            ' of the beff line. The wall line always passes True.
            Dim slabHasSupports As Boolean = CBool(position.Geometry.Slab.SlabWidthOption)
            ' The beff line is anchored at the component's top right corner and the wall line at
            ' the wall's top left corner, so both follow the parts' current bounds.
            dimLinesStructuralComponent.setValues(structuralComponent.Bounds.Right, structuralComponent.Bounds.Top,
                                                      StructuralComponentLineParts, slabHasSupports, slabHasSupports)
            dimLinesWall.setValues(wall.Bounds.Left, wall.Bounds.Top, WallLineParts, True, True)

            dimLinesStructuralComponent.Reset()
            dimLinesWall.Reset()

        End Sub

        Private Sub InitLines()
            dimLinesStructuralComponent = New DimensionLines(Viewport, ServiceContainer)

            Add(dimLinesStructuralComponent)
            dimLinesWall = New DimensionLines(Viewport, ServiceContainer)
            Add(dimLinesWall)


        End Sub

        ''' <summary>
        ''' Slab types other than CastInSituSlab and BottomPlate add neither part. Later Bounds reads
        ''' then come from parts that are not in the view.
        ''' </summary>
        Private Sub AddWallAndStructuralComponent()
            ' Removing first keeps repeated calls, such as those from Modify, from adding a part
            ' twice.
            If wall IsNot Nothing Then Remove(wall)
            If structuralComponent IsNot Nothing Then Remove(structuralComponent)
            If position.Geometry.Slab.SlabType.Equals(SlabTyp.CastInSituSlab) Then
                Add(wall)
                wall.Init(position)
                wall.Reset()
                Add(structuralComponent)
                structuralComponent.Init(position)
                structuralComponent.Reset()
            ElseIf position.Geometry.Slab.SlabType.Equals(SlabTyp.BottomPlate) Then
                Add(structuralComponent)
                structuralComponent.Init(position)
                structuralComponent.Reset()
                Add(wall)
                wall.Init(position)
                wall.Reset()
            End If
        End Sub


        ''' <summary>
        ''' Routes the calculation event through Modify with the tag "Calculated", which every part
        ''' receives.
        ''' </summary>
        Private Sub calculated(ByVal sender As Object, ByVal e As EventArgs)
            Modify("Calculated")
        End Sub

        Private Sub calculationCleared(ByVal sender As Object, ByVal e As EventArgs)
            Modify("calculationCleared")
        End Sub

        Private Sub HighlightDimensionLine(ByVal highlight As Boolean, ByVal item As vp_Dimensional_Line, ByVal bringToFrontContainer As DimensionLines)
            HighlightDimensionLine(highlight, item, bringToFrontContainer, String.Empty)
        End Sub
        ''' <summary>
        ''' When the viewport has no cover or the line is missing, it only clears the selection
        ''' name. Only one old color and one old width are kept, so a highlight must be removed
        ''' before another line is highlighted for the restore to be exact.
        ''' </summary>
        Private Sub HighlightDimensionLine(ByVal highlight As Boolean, ByVal item As vp_Dimensional_Line, ByVal bringToFrontContainer As DimensionLines, ByVal propertyName As String)
            If Viewport.Cover Is Nothing Or item Is Nothing Then
                m_SelectedDimensionLine = String.Empty
                Exit Sub
            End If
            If highlight Then
                m_SelectedDimensionLine = propertyName
                m_OldDimensionLineColor = item.LineColor
                item.LineColor = Color.Blue
                m_dimensionLine_LineWith = item.LineWidth
                item.LineWidth = m_SelectedDimensionLine_LineWith
                ' Text takes the highlight color. Removing the highlight sets the text to black,
                ' not to a saved color.
                item.Text.Color = item.LineColor
                ' The line is raised within its container and then the container within the plan,
                ' so it is drawn above the other graphics.
                bringToFrontContainer.BringToFront(item)
                BringToFront(bringToFrontContainer)
                Me.Viewport.Refresh()
            Else
                m_SelectedDimensionLine = String.Empty
                item.LineColor = m_OldDimensionLineColor
                item.LineWidth = m_dimensionLine_LineWith
                item.Text.Color = Color.Black
                bringToFrontContainer.BringToFront(item)
                BringToFront(bringToFrontContainer)
                Me.Viewport.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Reacts only to focus events that have no sender and carry PropertyChangedEventArgs.
        ''' "Support.T" selects line ID "T" in the wall lines, and "Slab.Beff" selects "beff" in the
        ''' component lines.
        ''' </summary>
        Private Sub OnGotFocus(sender As Object, e As EventArgs)
            If sender Is Nothing AndAlso TypeOf e Is PropertyChangedEventArgs Then
                Dim eventInfoMessageArgs = DirectCast(e, PropertyChangedEventArgs)
                Select Case eventInfoMessageArgs.PropertyName
                    Case "Support.T"
                        ' ToList collects the matches first. This provides ForEach and means the
                        ' loop does not walk the live Collection while the highlight calls
                        ' BringToFront on that container.
                        dimLinesWall.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "T").ToList() _
                            .ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesWall, "Support.T"))

                    Case "Slab.Beff"
                        dimLinesStructuralComponent.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "beff") _
                            .ToList().ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesStructuralComponent, "Support.T"))
                End Select
            End If

        End Sub


        ''' <summary>
        ''' Mirrors OnGotFocus with highlight False, restoring the stored color and width of the
        ''' same lines.
        ''' </summary>
        Private Sub OnLostFocus(sender As Object, e As EventArgs)

            If sender Is Nothing AndAlso TypeOf e Is PropertyChangedEventArgs Then
                Dim eventInfoMessageArgs = DirectCast(e, PropertyChangedEventArgs)
                Select Case eventInfoMessageArgs.PropertyName
                    Case "Support.T"
                        dimLinesWall.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "T").ToList() _
                            .ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesWall, "Support.T"))

                    Case "Slab.Beff"
                        dimLinesStructuralComponent.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "beff") _
                            .ToList().ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesStructuralComponent, "Support.T"))

                End Select
            End If

        End Sub
    End Class
End Namespace
