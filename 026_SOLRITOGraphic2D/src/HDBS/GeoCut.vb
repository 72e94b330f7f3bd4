' Builds the cross-section drawing of a slab with its supporting wall, loads, reinforcement
' arrangement and shear force distribution. It also draws dimension lines for slab height, wall
' thickness and top and bottom concrete cover. Init adds each child graphic to this picture,
' initialises it from the position model, offsets the wall and loads by slab type, then creates
' and places the dimension lines. Modify and InitPrinting repeat those reset, offset and dimension
' steps after the children update, so Init must run first. When event handling is enabled,
' calculation results trigger Modify, and focus events for four property names highlight the
' dimension line with the matching ID.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SOLRITO.Contracts.EnumDictionary
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions.ServiceContainerExtensions
Imports SellaVia.Math

Namespace HDBS
''' <summary>
''' Composite picture whose child graphics are created once in the constructor and added to it again
''' on every Init.
''' </summary>
Public Class GeoCut
    Inherits vp_PartPicture
    Implements IGraphicHDBS

    ''' <summary>
    ''' Leaves the service container, controller and every child graphic unset, so Init, Modify and
    ''' SetLines cannot work on an instance built this way.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates the five child graphics on the same viewport and services. Only the arrangement also
    ''' receives withEventHandling, and this instance subscribes to calculation and focus events
    ''' only when it is True.
    ''' </summary>
    Public Sub New(ByVal _Viewport As vp_Viewport, ByVal appServiceContainer As IApplicationService, ByVal withEventHandling As Boolean)
        MyBase.New(_Viewport)

        ServiceContainer = appServiceContainer
        m_withEventHandling = withEventHandling

        Me.viewController = appServiceContainer.GetService(Of IViewController)()

        structuralComponent = New StructuralComponentCut(_Viewport, appServiceContainer)
        wall = New WallCut(_Viewport, appServiceContainer)
        loads = New LoadsCut(_Viewport, appServiceContainer)
        arrangement = New ArrangementCut(_Viewport, appServiceContainer, m_withEventHandling)
        shearForcePath = New ShearForceDistributionCut(_Viewport, appServiceContainer)
        Me.calculationService = appServiceContainer.GetService(Of ICalculationService)()
        ' Dispose removes these handlers under the same condition, so both places must stay in
        ' step.
        If m_withEventHandling AndAlso calculationService IsNot Nothing Then
            AddHandler calculationService.Calculated, AddressOf Me.calculated
            AddHandler calculationService.Cleared, AddressOf calculationCleared
        End If

        Dim controller As HDB2DMeasurementController = HDB2DMeasurementController.GetInstance()
        ' The viewport's secondary linear unit label takes its symbol from the shared measurement
        ' controller.
        Me.Viewport.SecondaryLMeasure_Str = controller.LinearUnit.Symbol
        focusService = appServiceContainer.GetService(Of IFocusService)()

        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            AddHandler focusService.GotFocus, AddressOf OnGotFocus
            AddHandler focusService.LostFocus, AddressOf OnLostFocus
        End If

    End Sub

    ''' <summary>
    ''' Removes the handlers added in the constructor under the same withEventHandling and null
    ''' checks, and disposes the arrangement; the other child graphics are not disposed here.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling AndAlso calculationService IsNot Nothing Then
            RemoveHandler calculationService.Calculated, AddressOf Me.calculated
            RemoveHandler calculationService.Cleared, AddressOf Me.calculationCleared
        End If
        If Me.arrangement IsNot Nothing Then
            Me.arrangement.Dispose()
        End If
        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            RemoveHandler focusService.GotFocus, AddressOf OnGotFocus
            RemoveHandler focusService.LostFocus, AddressOf OnLostFocus
        End If
    End Sub

    Public Property ServiceContainer As IApplicationService
        <DebuggerStepThrough()>
        Get
            Return m_serviceContainer
        End Get
        Private Set(value As IApplicationService)
            m_serviceContainer = value
        End Set
    End Property

    ''' <summary>
    ''' One slab-height part starting at the slab's Bottom with the slab height as length. Its ID
    ''' "h" is what the focus handlers search for on "Slab.H".
    ''' </summary>
    Private ReadOnly Property StructuralComponentLineParts() As List(Of DimensionLinePart)
        Get
            Dim result = New List(Of DimensionLinePart)()
            result.Add(New DimensionLinePart(structuralComponent.Bounds.Bottom, structuralComponent.Bounds.Height, "h = ", False, "h"))
            Return result
        End Get
    End Property

    ''' <summary>
    ''' One wall-thickness part along X from the wall's left edge with the wall width as length. ID
    ''' "T" links it to the "Support.T" focus case.
    ''' </summary>
    Private ReadOnly Property WallLineParts() As List(Of DimensionLinePart)
        Get
            Dim result  = New List(Of DimensionLinePart)()
            result.Add(New DimensionLinePart(wall.Bounds.X, wall.Bounds.Width, "t = ", True, "T"))
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Three chained parts run from the slab's Bottom to its Top: bottom cover co, an unlabeled
    ''' core, and top cover cu, with co and cu converted to centimetres. Example with Top 0, Bottom
    ''' 20, Height 20, co 3, cu 2: the parts start at 20, 17 and 2 with lengths 3, 15 and 2,
    ''' covering 20→17, 17→2 and 2→0. The core length Height − co − cu turns negative when the
    ''' covers exceed the height.
    ''' </summary>
    Private ReadOnly Property ConcreteCoverLineParts() As List(Of DimensionLinePart)
        Get
            Dim result = New List(Of DimensionLinePart)()
            result.Add(New DimensionLinePart(structuralComponent.Bounds.Bottom, CType(position.Geometry.Slab, IBaseSlab).Co.Value(m_measurementUnit), "co = ", False, "co"))
            result.Add(New DimensionLinePart(structuralComponent.Bounds.Bottom - CType(position.Geometry.Slab, IBaseSlab).Co.Value(m_measurementUnit), structuralComponent.Bounds.Height - CType(position.Geometry.Slab, IBaseSlab).Co.Value(m_measurementUnit) - CType(position.Geometry.Slab, IBaseSlab).Cu.Value(m_measurementUnit), "", False, ""))
            result.Add(New DimensionLinePart(structuralComponent.Bounds.Top + CType(position.Geometry.Slab, IBaseSlab).Cu.Value(m_measurementUnit), CType(position.Geometry.Slab, IBaseSlab).Cu.Value(m_measurementUnit), "cu = ", False, "cu"))

            Return result
        End Get
    End Property

    Private position As IPositionHDBS
    Private m_serviceContainer As IApplicationService = Nothing
    ''' <summary>
    ''' Unit into which the slab covers are converted before they become drawing lengths.
    ''' </summary>
    Protected ReadOnly m_measurementUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) = Linear.cm

    Private viewController As IViewController = Nothing
    Private structuralComponent As StructuralComponentCut = Nothing
    Private wall As WallCut = Nothing
    Private loads As LoadsCut = Nothing
    Private shearForcePath As ShearForceDistributionCut = Nothing
    Private dimLinesStructuralComponent As DimensionLines
    Private dimLinesWall As DimensionLines
    Private dimLinesConcreteCover As DimensionLines
    Private calculationService As ICalculationService = Nothing
    Private arrangement As ArrangementCut = Nothing
    Private isPrinting As Boolean = False
    ''' <summary>
    ''' Extra vertical gap below the wall, added to the fixed gap of 15 when the shear force
    ''' distribution is moved in Init and Modify.
    ''' </summary>
    Private shearForcePathDistance As Double = 100.0
    Private focusService As IFocusService
    ''' <summary>
    ''' Line width the highlighted line had before highlighting, restored on unhighlight.
    ''' </summary>
    Private m_dimensionLine_LineWith As cLineWith
    ''' <summary>
    ''' Highlight width, three times a default cLineWith.
    ''' </summary>
    Private m_SelectedDimensionLine_LineWith As cLineWith = New cLineWith() * 3.0F
    ''' <summary>
    ''' Property name of the currently highlighted dimension line; empty when none is highlighted.
    ''' </summary>
    Private m_SelectedDimensionLine As String = String.Empty
    ''' <summary>
    ''' Color the highlighted line had before highlighting.
    ''' </summary>
    Private m_OldDimensionLineColor As Color = Color.Red
    Private m_withEventHandling As Boolean

    ''' <summary>
    ''' Stores the position, which Modify, SetLines and ConcreteCoverLineParts read later.
    ''' </summary>
    Public Sub Init(ByRef position As IPositionHDBS) Implements IGraphicHDBS.Init
        Me.position = position

        ' Cleared first because the same child objects are added again below and InitLines adds
        ' fresh dimension-line objects on each call.
        Clear()

        Add(structuralComponent)
        structuralComponent.Init(position)
        structuralComponent.Reset()

        Add(wall)
        wall.Init(position)
        wall.Reset()

        Add(loads)
        loads.Init(position)
        ' A bottom plate shows no loads.
        loads.Visible = (position.Geometry.Slab).SlabType <> SlabTyp.BottomPlate
        loads.Reset()

        ' The arrangement is initialised but, unlike the other children, not reset here.
        Add(Me.arrangement)
        Me.arrangement.Init(position)

        Add(shearForcePath)
        shearForcePath.Init(position)
        shearForcePath.Reset()

        ' A cast-in-situ slab places the loads one slab height up; a bottom plate moves the wall
        ' (standing on it) and loads up by slab plus wall height.
        If (position.Geometry.Slab).SlabType.Equals(SlabTyp.CastInSituSlab) Then
            loads.Move(0, structuralComponent.Bounds.Height)
        ElseIf (position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate) Then
            wall.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
            loads.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
        End If

        ' InitLines must come before SetLines, which fills the three objects it creates, and both
        ' follow the moves so the lines use the moved bounds.
        InitLines()

        SetLines()

        ' For a bottom plate the arrangement dimension sits 10 below the wall dimension line,
        ' otherwise at the wall's Y.
        arrangement.DimensionLineInsertPoint = New PointF(0, IIf((position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate), -(dimLinesWall.Bounds.Height) - 10, wall.Bounds.Y))
        ' Places the shear force distribution below the wall: with a wall dimension height of 8
        ' and a wall height of 30 the offset is −8 − 30 − 15 − 100 = −153.
        shearForcePath.Move(0, -(dimLinesWall.Bounds.Height) - wall.Bounds.Height - 15 - shearForcePathDistance)
    End Sub

    ''' <summary>
    ''' Rebuilds the drawing for printing from the controller's model. It runs Init, hides the shear
    ''' force distribution, and applies the specification through Modify and then to the wall, slab
    ''' and loads. It finishes with a Reset of the whole picture; isPrinting is True only while this
    ''' runs.
    ''' </summary>
    Public Sub InitPrinting(ByVal specification As String) Implements IGraphicHDBS.InitPrinting
        Me.isPrinting = True
        ' The view controller must implement SellaVia.Common.IController and its Model must be an
        ' IPositionHDBS, or the casts fail.
        Dim position As IPositionHDBS =  CType(Me.viewController, SellaVia.Common.IController).Model

        Init(position)
        shearForcePath.Visible = False

        Modify(specification)

        ' The arrangement is built only after Modify has applied the specification to the other
        ' children.
        arrangement.CreateArrangement()
        wall.InitPrinting(specification)
        structuralComponent.InitPrinting(specification)
        structuralComponent.Reset()

        loads.Visible = (position.Geometry.Slab).SlabType <> SlabTyp.BottomPlate
        loads.InitPrinting(specification)

        ' The slab, wall and loads were set up for printing above, so the slab-type offsets are
        ' applied again after that setup.
        If (position.Geometry.Slab).SlabType.Equals(SlabTyp.CastInSituSlab) Then
            loads.Move(0, structuralComponent.Bounds.Height)
        ElseIf (position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate) Then
            wall.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
            loads.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
        End If

        SetLines()

        arrangement.DimensionLineInsertPoint = New PointF(0, IIf((position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate), -(dimLinesWall.Bounds.Height) - 10, wall.Bounds.Y))

        Reset()
        isPrinting = False
    End Sub

    ''' <summary>
    ''' Passes the changed property name to every child except the arrangement and resets each one.
    ''' It then repeats Init's slab-type offsets, dimension placement and shear force offset. It
    ''' reads position, so Init must have run.
    ''' </summary>
    Public Sub Modify(ByVal changedProperty As String) Implements IGraphicHDBS.Modify
        structuralComponent.Modify(changedProperty)
        structuralComponent.Reset()
        wall.Modify(changedProperty)
        wall.Reset()
        loads.Modify(changedProperty)
        loads.Visible = (position.Geometry.Slab).SlabType <> SlabTyp.BottomPlate
        loads.Reset()
        shearForcePath.Modify(changedProperty)
        shearForcePath.Reset()

        If (position.Geometry.Slab).SlabType.Equals(SlabTyp.CastInSituSlab) Then
            loads.Move(0, structuralComponent.Bounds.Height)
        ElseIf (position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate) Then
            wall.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
            loads.Move(0, structuralComponent.Bounds.Height + wall.Bounds.Height)
        End If

        SetLines()

        arrangement.DimensionLineInsertPoint = New PointF(0, IIf((position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate), -(dimLinesWall.Bounds.Height) - 10, wall.Bounds.Y))

        shearForcePath.Move(0, -(dimLinesWall.Bounds.Height) - wall.Bounds.Height - 15 - shearForcePathDistance)
    End Sub

    ''' <summary>
    ''' Fills the three dimension line sets from the current child bounds, so it must run after the
    ''' wall and loads are moved. The cover line sits on the slab's right edge and the slab-height
    ''' line one ElementHeigth further right, keeping them side by side.
    ''' </summary>
    Private Sub SetLines()
        dimLinesConcreteCover.setValues(structuralComponent.Bounds.Right, structuralComponent.Bounds.Top, ConcreteCoverLineParts, True, True)
        dimLinesStructuralComponent.setValues(structuralComponent.Bounds.Right + dimLinesStructuralComponent.ElementHeigth, structuralComponent.Bounds.Top, StructuralComponentLineParts, True, True)
        ' For a bottom plate the wall dimension starts at the slab top; otherwise it starts one
        ' element height below the wall top.
        dimLinesWall.setValues(wall.Bounds.Left, IIf((position.Geometry.Slab).SlabType.Equals(SlabTyp.BottomPlate), structuralComponent.Bounds.Top, wall.Bounds.Top - dimLinesWall.ElementHeigth), WallLineParts, True, True)
        dimLinesConcreteCover.Reset()
        dimLinesStructuralComponent.Reset()
        dimLinesWall.Reset()
    End Sub

    ''' <summary>
    ''' Creates three new dimension line sets and adds them to this picture; only Init calls it,
    ''' right after Clear.
    ''' </summary>
    Private Sub InitLines()
        dimLinesConcreteCover = New DimensionLines(Me.Viewport, Me.ServiceContainer)
        Add(dimLinesConcreteCover)
        dimLinesStructuralComponent = New DimensionLines(Me.Viewport, Me.ServiceContainer)
        Add(dimLinesStructuralComponent)
        dimLinesWall = New DimensionLines(Me.Viewport, Me.ServiceContainer)
        Add(dimLinesWall)
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()
    End Sub

    ''' <summary>
    ''' A finished calculation refreshes the whole drawing through Modify with the property name
    ''' "Calculated".
    ''' </summary>
    Private Sub calculated(ByVal sender As Object, ByVal e As EventArgs)
        Modify("Calculated")
    End Sub

    Private Sub calculationCleared(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' Overload for callers that have no property name to record.
    ''' </summary>
    Private Sub HighlightDimensionLine(highlight As Boolean, item As vp_Dimensional_Line, bringToFrontContainer As vp_PartPicture)
        HighlightDimensionLine(highlight, item, bringToFrontContainer, String.Empty)
    End Sub
    ''' <summary>
    ''' Highlighting turns the line blue with the highlight width and matching text color, saving
    ''' its previous color and width. Unhighlighting restores those values and sets the text black.
    ''' Both paths bring the line and its container to the front, then refresh. The saved values sit
    ''' in single fields, so each highlight should be ended before another starts for the restore to
    ''' be right.
    ''' </summary>
    Private Sub HighlightDimensionLine(highlight As Boolean, item As vp_Dimensional_Line, bringToFrontContainer As vp_PartPicture, propertyName As String)
        ' Without a viewport cover or a line, only the selected name is cleared and nothing is
        ' redrawn.
        If (Viewport.Cover Is Nothing) Or (item Is Nothing) Then
            m_SelectedDimensionLine = String.Empty
            Return
        End If

        If highlight Then
            m_SelectedDimensionLine = propertyName

            m_OldDimensionLineColor = item.LineColor
            item.LineColor = Color.Blue
            m_dimensionLine_LineWith = item.LineWidth
            item.LineWidth = m_SelectedDimensionLine_LineWith
            item.Text.Color = item.LineColor

            If bringToFrontContainer IsNot Nothing Then bringToFrontContainer.BringToFront(item)

            Me.BringToFront(bringToFrontContainer)
            Viewport.Refresh()

        Else
            m_SelectedDimensionLine = String.Empty

            item.LineColor = m_OldDimensionLineColor
            item.LineWidth = m_dimensionLine_LineWith
            item.Text.Color = Color.Black
            If bringToFrontContainer IsNot Nothing Then bringToFrontContainer.BringToFront(item)
            Me.BringToFront(bringToFrontContainer)
            Viewport.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Handles only events with no sender whose arguments are PropertyChangedEventArgs. The
    ''' property name picks the dimension line set and the part ID ("T", "h", "co" or "cu") whose
    ''' lines are highlighted; other names are ignored.
    ''' </summary>
    Private Sub OnGotFocus(sender As Object, e As EventArgs)
        If sender IsNot Nothing Or Not (TypeOf e Is PropertyChangedEventArgs) Then
            Return
        End If

        Dim propertyName = DirectCast(e, PropertyChangedEventArgs).PropertyName
        Select Case propertyName
            Case "Support.T"
                ' ToList collects the matching lines before ForEach highlights each of them.
                dimLinesWall.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "T").ToList().ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesWall, "Support.T"))
            Case "Slab.H"
                dimLinesStructuralComponent.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "h").ToList().ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesStructuralComponent, "Slab.H"))
            Case "Slab.Co"
                dimLinesConcreteCover.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "co").ToList().ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesConcreteCover, "Slab.Co"))
            Case "Slab.Cu"
                dimLinesConcreteCover.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "cu").ToList().ForEach(Sub(n) HighlightDimensionLine(True, n, dimLinesConcreteCover, "Slab.Cu"))
        End Select
    End Sub

    ''' <summary>
    ''' Mirror of OnGotFocus for the same property names and IDs, restoring each matching line's
    ''' saved color and width.
    ''' </summary>
    Private Sub OnLostFocus(sender As Object, e As EventArgs)
        If sender IsNot Nothing Or Not (TypeOf e Is PropertyChangedEventArgs) Then
            Return
        End If

        Dim propertyName = DirectCast(e, PropertyChangedEventArgs).PropertyName
        Select Case propertyName
            Case "Support.T"
                dimLinesWall.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "T").ToList().ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesWall, "Support.T"))
            Case "Slab.H"
                dimLinesStructuralComponent.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "h").ToList().ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesStructuralComponent, "Slab.H"))
            Case "Slab.Co"
                dimLinesConcreteCover.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "co").ToList().ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesConcreteCover, "Slab.Co"))
            Case "Slab.Cu"
                dimLinesConcreteCover.Collection.OfType(Of vp_Dimensional_Line)().Where(Function(n) n.ID = "cu").ToList().ForEach(Sub(n) HighlightDimensionLine(False, n, dimLinesConcreteCover, "Slab.Cu"))
        End Select
    End Sub
End Class
End Namespace
