' Builds and maintains a 2D plan drawing of a slab around its supporting column. The slab,
' support, slab environment, openings, perimeters, arrangement, lattice girder, reinforcement
' grid, coordinate system and an optional steel shear head are child items, framed by dimension
' lines. Construction creates the children and, when event handling is requested, subscribes to
' calculation, arrangement and focus events. Init then fills the children from an HDBPosition,
' builds the dimension lines and places everything through MoveToOffset; Modify forwards a changed
' property to the children and places them again. MoveTo moves the slab first and derives one
' offset that the support, openings, perimeters, grids and dimension lines follow. Init must run
' before Modify, MoveTo or any event handler, because they read the position and dimension line
' fields it sets.
Imports System.ComponentModel
Imports System.Drawing
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Contracts.EnumDictionary
Imports SOLRITO.Project
Imports SellaVia.Common
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports HdbZ.Results

''' <summary>
''' Graphic item whose base collection holds the child plans and dimension lines; children are
''' attached and detached with MyBase.Add and MyBase.Remove, and their order in that collection is
''' changed with BringToFront and BringToBack.
''' </summary>
Public Class GeoPlan
    Inherits AGraphicItem


#Region " Fields "

    ''' <summary>
    ''' Origin used by MoveToOffset outside printing; the slab's top-left is placed at this point
    ''' plus a vertical margin.
    ''' </summary>
    Private _offSet As New PointF(0, 0)
    ''' <summary>
    ''' The dx, dy last applied to the support in MoveSupport, reused to shift the lattice girder,
    ''' the reinforcement grid, the uGTS dimension lines and the edge distance points so they stay
    ''' aligned with the column.
    ''' </summary>
    Private _columnOffSet As New PointF(0, 0)

    Private viewController As IViewController = Nothing

    Private m_slab As SlabPlan = Nothing
    Private m_SlabEnvironment As SlabEnvironmentPlan = Nothing
    Private m_steelShearHead As ASteelShearHeadPlan = Nothing

    Private support As SupportPlan = Nothing

    Private _CoordinateSystem As vp_CoordinateSystem = Nothing

    Private arrangement As ArrangementPlan = Nothing
    Private _openingList As OpeningsList = Nothing


    ''' <summary>
    ''' Copy of position.Common.UnitCase taken in Init; SupportLineParts uses it to choose which
    ''' column variables label the support dimensions.
    ''' </summary>
    Dim geoCase As Integer

    Private dimLinesSupport As DimensionLines
    Private dimLinesPerimeter As DimensionLines
    Private dimLinesSlab As DimensionLines
    ''' <summary>
    ''' Holds two DimensionLines per opening: even indices carry the opening's own size, odd indices
    ''' its distance to the support centre.
    ''' </summary>
    Private dimLineOpeningsList As List(Of DimensionLines)
    Private dimLinesSteelShearHead As DimensionLines
    Private m_dimLineUGTSWidth As vp_Dimensional_Line
    Private m_dimLineUGTSHeight As vp_Dimensional_Line
    Private m_dimLineUGTSiWidth As vp_Dimensional_Line
    Private m_dimLineUGTSiHeight As vp_Dimensional_Line
    Private perimeterPlan As PerimeterPlan = Nothing
    ''' <summary>
    ''' True only while InitPrinting runs; MoveToOffset then keeps the slab where it is, and
    ''' setOpeningslines anchors on the stud rail bounds instead of the slab.
    ''' </summary>
    Private isPrinting As Boolean = False
    ''' <summary>
    ''' Set by the calculation events; while True, synchronizeOpeningLines removes all opening
    ''' dimension lines instead of matching them to the openings.
    ''' </summary>
    Private isCalculated As Boolean = False
    Private latticeGirder As LatticeGirderPlan = Nothing
    Private m_reinforcementGrid As ReinforcementGridPlan = Nothing
    Private steelShearHeadFactory As SteelShearHead2DFactory
    Private position As HDBPosition
    Private m_varNameService As IVarNameService = Nothing
    Private calculationService As ICalculationService = Nothing
    Private focusService As IFocusService
    Private m_dimensionLine_LineWith As cLineWith
    ''' <summary>
    ''' Fixed at construction; decides whether handlers are attached, and Dispose checks the same
    ''' flag so it detaches exactly what was attached.
    ''' </summary>
    Private m_withEventHandling As Boolean
#End Region

    ''' <summary>
    ''' Creates the child plans and looks up the services; each service lookup may return Nothing,
    ''' so every subscription checks for it.
    ''' </summary>
    Private Sub SharedConstructorLogic()
        steelShearHeadFactory = New SteelShearHead2DFactory(MyBase.serviceContainer, m_withEventHandling)
        viewController = MyBase.serviceContainer.GetService(Of IViewController)()
        m_varNameService = MyBase.serviceContainer.GetService(Of IVarNameService)()
        calculationService = MyBase.serviceContainer.GetService(Of ICalculationService)()
        ' Handlers are attached only when event handling was requested, which is what lets a
        ' second, passive instance (for example for printing) exist without reacting to
        ' calculations.
        If m_withEventHandling AndAlso calculationService IsNot Nothing Then
            AddHandler calculationService.Cleared, AddressOf calculationService_Cleared
            AddHandler calculationService.Calculated, AddressOf calculationService_Calculated
        End If

        ' The child plans are created once here and reused; Init only re-adds and re-initialises
        ' them.
        m_slab = New SlabPlan(MyBase.Viewport, MyBase.serviceContainer)
        support = New SupportPlan(MyBase.Viewport, MyBase.serviceContainer)
        m_SlabEnvironment = New SlabEnvironmentPlan(MyBase.Viewport, MyBase.serviceContainer)
        _CoordinateSystem = New vp_CoordinateSystem(MyBase.Viewport)

        _openingList = New OpeningsList(MyBase.Viewport, MyBase.serviceContainer, m_withEventHandling)
        dimLineOpeningsList = New List(Of DimensionLines)

        perimeterPlan = New PerimeterPlan(MyBase.Viewport, MyBase.serviceContainer, m_withEventHandling)
        ' Unlike the other children, the arrangement is created from m_serviceProvider rather than
        ' serviceContainer.
        arrangement = New ArrangementPlan(MyBase.Viewport, m_serviceProvider, m_withEventHandling)

        latticeGirder = New LatticeGirderPlan(MyBase.Viewport, MyBase.serviceContainer, m_withEventHandling)
        m_reinforcementGrid = New ReinforcementGridPlan(MyBase.Viewport, MyBase.serviceContainer, m_withEventHandling)
        m_TitleText = New vp_Text

        ' Arrangement changes re-anchor the dimension lines around the stud rails; see
        ' arrangement_Changed.
        If m_withEventHandling Then
            AddHandler arrangement.Changed, AddressOf arrangement_Changed
        End If


        focusService = MyBase.serviceContainer.GetService(Of IFocusService)()
        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            AddHandler focusService.GotFocus, AddressOf OnGotFocus
            AddHandler focusService.LostFocus, AddressOf OnLostFocus
        End If


    End Sub

    ''' <summary>
    ''' Builds only the steel shear head factory with a Nothing viewport; SharedConstructorLogic is
    ''' not run, so the child plans, dimension line list and services stay Nothing in this case.
    ''' </summary>
    Protected Sub New(serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(Nothing, serviceContainer)
        m_withEventHandling = withEventHandling
        steelShearHeadFactory = New SteelShearHead2DFactory(serviceContainer, m_withEventHandling)
    End Sub

    ''' <summary>
    ''' Normal constructor: stores the event flag before SharedConstructorLogic because that method
    ''' reads it for every child and subscription.
    ''' </summary>
    Public Sub New(ByVal Viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(Viewport, serviceContainer)
        m_withEventHandling = withEventHandling
        SharedConstructorLogic()
    End Sub

    ''' <summary>
    ''' Same as the public constructor but passes a plain IServiceProvider to the base class.
    ''' </summary>
    Friend Sub New(ByVal Viewport As vp_Viewport, serviceProvider As System.IServiceProvider, withEventHandling As Boolean)
        MyBase.New(Viewport, serviceProvider)
        m_withEventHandling = withEventHandling
        SharedConstructorLogic()
    End Sub

    ''' <summary>
    ''' Detaches handlers under the same conditions used to attach them, then disposes the children
    ''' that hold their own subscriptions.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling AndAlso calculationService IsNot Nothing Then
            RemoveHandler calculationService.Calculated, AddressOf calculationService_Calculated
            RemoveHandler calculationService.Cleared, AddressOf calculationService_Cleared
        End If
        ' The arrangement handler was attached whenever event handling was on, so it is removed
        ' under that flag alone.
        If m_withEventHandling Then
            RemoveHandler arrangement.Changed, AddressOf arrangement_Changed
        End If
        If arrangement IsNot Nothing Then
            arrangement.Dispose()
        End If

        If latticeGirder IsNot Nothing Then
            latticeGirder.Dispose()
        End If

        If m_reinforcementGrid IsNot Nothing Then
            m_reinforcementGrid.Dispose()
        End If

        If _openingList IsNot Nothing Then
            _openingList.Dispose()
        End If

        If m_withEventHandling AndAlso focusService IsNot Nothing Then
            RemoveHandler focusService.GotFocus, AddressOf OnGotFocus
            RemoveHandler focusService.LostFocus, AddressOf OnLostFocus
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the drawing for a position: clears the collection, re-adds the children,
    ''' initialises them, creates the dimension lines and steel shear head, then places everything.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As HDBPosition)

        Clear()
        ' The opening dimension lines were removed from the collection by Clear, so the list is
        ' emptied too and refilled by synchronizeOpeningLines inside initLines.
        dimLineOpeningsList.Clear()
        Me.position = position
        geoCase = position.Common.UnitCase

        ' The order of these Add calls is the initial order of the children in the collection.
        MyBase.Add(m_slab)
        MyBase.Add(support)
        MyBase.Add(m_SlabEnvironment)
        MyBase.Add(_openingList)
        MyBase.Add(perimeterPlan)
        MyBase.Add(arrangement)
        MyBase.Add(latticeGirder)
        MyBase.Add(_CoordinateSystem)
        MyBase.Add(m_reinforcementGrid)

        m_slab.Init(position)
        support.Init(position)
        m_SlabEnvironment.Init(position)

        ' The openings are initialised before initLines so synchronizeOpeningLines can size the
        ' opening dimension lines from the new opening count.
        _openingList.Init(position)
        initLines()

        ' perimeterPlan.Init runs after initLines, so the uGTS check and the perimeter visibility
        ' read in initLines see the perimeter as it was before this call.
        perimeterPlan.Init(position)

        ' Resets the coordinate system at the origin; MoveTo later centres it on the support.
        _CoordinateSystem.SetValues(0, 0, 15)

        arrangement.Init(position)
        latticeGirder.Init(position)
        ' TryCast yields Nothing when the results do not carry steel shear head data; the
        ' SteelShearHead setter accepts Nothing and then adds no head.
        SteelShearHead = steelShearHeadFactory.createSteelShearHeadPlan(MyBase.Viewport, TryCast(position.Results, ISteelShearHeadResults))

        ' Placement needs the slab, support, openings and dimension lines initialised, so it comes
        ' after all of them.
        MoveToOffset()

        m_reinforcementGrid.Init(position)

        setColorsAndBindings()
    End Sub

    ''' <summary>
    ''' Prepares the drawing for output: hides the reinforcement grid, re-inits from the
    ''' controller's model with isPrinting set, applies perimeter visibility from the graphic
    ''' controller, then re-anchors the dimension lines outside both the perimeter and the stud rail
    ''' bounds.
    ''' </summary>
    Public Overrides Sub InitPrinting(ByVal specification As String)
        isPrinting = True
        m_reinforcementGrid.Visible = False
        ' DirectCast throws an InvalidCastException if the view controller is not an IController
        ' or its model is not an HDBPosition.
        Dim model As HDBPosition = DirectCast(DirectCast(MyBase.serviceContainer.GetService(Of IViewController)(), IController).Model, HDBPosition)
        ' Init runs with isPrinting True, so MoveToOffset keeps the slab at its current position.
        Init(model)

        Dim graphicController As IHDB2DGraphicController
        Dim graphicService As IGraphicService = MyBase.serviceContainer.GetService(Of IGraphicService)()
        If graphicService IsNot Nothing Then
            graphicController = graphicService.HDB2DGraphicController
            If graphicController IsNot Nothing Then
                perimeterPlan.Visible = graphicController.PerimeterVisibility
                PerimeterLines.Visible = graphicController.PerimeterVisibility
            End If
        End If
        ' The specification string is passed to the children as the changed property name.
        Modify(specification)


        arrangement.InitPrinting(specification)


        ' For T_TS arrangements the perimeter is moved in front of the other children.
        If model.Arrangement.Art = EnumDictionary.HDBArt.T_TS Then
            MyBase.BringToFront(perimeterPlan)
        End If


        _dimensionPlanDetailBounds = arrangement.DimensionLineDetailBounds

        ' Fallback detail area when the arrangement supplies nothing usable and a "Detail" print
        ' is requested; `Or` evaluates all three tests. With support X 100 and width 40 the
        ' rectangle starts at 60 and is 160 wide, so it spans 60 to 220 around the support's 100
        ' to 140.
        If (arrangement.Collection.Count = 0 Or _dimensionPlanDetailBounds.Height = 0 Or _dimensionPlanDetailBounds.Width = 0) AndAlso specification.Equals("Detail") Then
            Dim suportWidth As Double = support.Bounds.Width * 2
            Dim suportHeigth As Double = support.Bounds.Height * 2
            _dimensionPlanDetailBounds = New RectangleF(CSng(support.Bounds.X - (suportWidth / 2)), CSng(support.Bounds.Y - (suportHeigth / 2)), CSng(2 * suportWidth), CSng(2 * suportHeigth))
        End If
        m_slab.InitPrinting(specification)
        m_SlabEnvironment.InitPrinting(specification)
        ' The support and perimeter lines start at the larger right edge and smaller top of the
        ' perimeter and stud rail bounds, so they clear both.
        dimLinesSupport.setValues(Math.Max(perimeterPlan.Bounds.Right, arrangement.StudRailDimensionBounds.Right), Math.Min(perimeterPlan.Bounds.Top, arrangement.StudRailDimensionBounds.Top), SupportLineParts, True, True)
        dimLinesPerimeter.setValues(Math.Max(perimeterPlan.Bounds.Right, arrangement.StudRailDimensionBounds.Right), Math.Min(perimeterPlan.Bounds.Top, arrangement.StudRailDimensionBounds.Top), PerimeterLineParts, False, False)
        If Me.m_steelShearHead IsNot Nothing Then
            dimLinesSteelShearHead.setValues(m_steelShearHead.Bounds.Right, m_steelShearHead.Bounds.Top, SteelShearHeadLineParts, False, False)
        End If
        ' The slab lines sit one ElementHeigth further right and up than the support lines so the
        ' two rows do not overlap.
        dimLinesSlab.setValues(Math.Max(m_slab.Bounds.Right, arrangement.StudRailDimensionBounds.Right) + dimLinesSupport.ElementHeigth, Math.Min(m_slab.Bounds.Top, arrangement.StudRailDimensionBounds.Top) - dimLinesSupport.ElementHeigth, SlabLineParts, True, True)

        ' Runs while isPrinting is still True, so the opening lines are anchored on the stud rail
        ' bounds.
        setOpeningslines()
        isPrinting = False
    End Sub


    ''' <summary>
    ''' Forwards a changed property to each child, re-syncs the opening lines, recreates the steel
    ''' shear head, places everything again and sets the reinforcement grid's draw order.
    ''' </summary>
    Public Overrides Sub Modify(ByVal changedProperty As String)

        m_slab.Modify(changedProperty)
        support.Modify(changedProperty)
        m_SlabEnvironment.Modify(changedProperty)
        _openingList.Modify(changedProperty)
        ' Runs right after the openings are modified, so the opening dimension line count follows
        ' any added or removed opening.
        synchronizeOpeningLines()
        perimeterPlan.Modify(changedProperty)
        latticeGirder.Modify(changedProperty)
        ' The steel shear head is rebuilt on every Modify; the setter removes the previous head
        ' and its dimension lines first.
        SteelShearHead = steelShearHeadFactory.createSteelShearHeadPlan(MyBase.Viewport, TryCast(position.Results, ISteelShearHeadResults))
        MoveToOffset()


        m_reinforcementGrid.Modify(changedProperty)
        ' With elements placed UP the reinforcement grid goes behind the arrangement, otherwise in
        ' front of it.
        If position.Arrangement.Combinations.Site.Equals(EElementPlacing.UP) Then
            MyBase.BringToBack(m_reinforcementGrid, arrangement)
        Else
            MyBase.BringToFront(m_reinforcementGrid, arrangement)
        End If

        setColorsAndBindings()

    End Sub

#Region "   Move"

    ''' <summary>
    ''' Resets the support and the slab rectangle, moves the support and environment by dx, dy, and
    ''' passes the same offset to the arrangement, lattice girder and reinforcement grid; the values
    ''' are narrowed to Single for PointF.
    ''' </summary>
    Private Sub MoveSupport(ByVal dx As Double, ByVal dy As Double)
        ' 1. Auflage an das Element ausrichten
        support.Reset()
        m_slab.Rectangle.Reset()
        support.Move(dx, dy)
        m_SlabEnvironment.Move(dx, dy)
        _columnOffSet.X = CSng(dx)
        _columnOffSet.Y = CSng(dy)
        Dim positionOffset As New PointF
        positionOffset.X = CSng(dx)
        positionOffset.Y = CSng(dy)


        arrangement.OffSet = positionOffset

        latticeGirder.OffSet = New PointF(_columnOffSet.X, _columnOffSet.Y)
        m_reinforcementGrid.OffSet = New PointF(_columnOffSet.X, _columnOffSet.Y)

    End Sub
    ''' <summary>
    ''' Backing field of BasePoint; after MoveTo it holds the displacement applied to the slab, not
    ''' the target point.
    ''' </summary>
    Private _BasePoint As New PointF()
    Public Property BasePoint As PointF
        Get
            Return _BasePoint
        End Get
        Set(value As PointF)
            _BasePoint = value
        End Set
    End Property

    Public Property OffSet As PointF
        Get
            Return _offSet
        End Get
        Set(value As PointF)
            _offSet = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the whole drawing so the slab's top-left lands at x, y. BasePoint ends as (x -
    ''' slab.Left, y - slab.Top): with slab left 10, top 20 and MoveTo(110, 70) it becomes (100,
    ''' 50), which are also dx and dy.
    ''' </summary>
    Public Overrides Sub MoveTo(ByVal x As Double, ByVal y As Double)
        BasePoint = New PointF(CSng(x), CSng(y))
        Dim basePointValue As PointF = BasePoint
        basePointValue.X = CSng(x - m_slab.Bounds.Left)
        basePointValue.Y = CSng(y - m_slab.Bounds.Top)
        BasePoint = basePointValue

        ' dx and dy are taken from the slab bounds before m_slab.MoveTo, so they are the
        ' displacement that every other child must follow.
        Dim dx As Double = x - m_slab.Bounds.Left
        Dim dy As Double = y - m_slab.Bounds.Top


        ' 1. Element an die x,y Position verschieben
        ' 2. Auflage an das Element ausrichten
        ' 3. Oeffnungen mit der Auflage verschieben
        ' 4. Perimeter anpassen
        m_slab.MoveTo(x, y)
        MoveSupport(dx, dy)
        ' The steel shear head is centred on the support, so it is placed after MoveSupport has
        ' moved the support.
        If SteelShearHead IsNot Nothing Then
            SteelShearHead.Move(support.Bounds.Left + support.Bounds.Width / 2, support.Bounds.Top + support.Bounds.Height / 2)
        End If

        ' Openings are positioned relative to the support centre, and setLines reads the moved
        ' slab and support bounds, so both come after the support move.
        MoveOpenings()
        setLines()

        perimeterPlan.Move(dx, dy)

        ' The coordinate system is moved only when it holds items, to the support centre.
        If _CoordinateSystem.Collection.Count > 0 Then
            _CoordinateSystem.MoveTo(support.Bounds.Left + support.Bounds.Width / 2, support.Bounds.Top + support.Bounds.Height / 2)
        End If
    End Sub

    ''' <summary>
    ''' Places the drawing. When printing it moves to the slab's own top-left, so dx and dy are
    ''' zero. Otherwise the slab goes to OffSet with room above it for a taller perimeter and the
    ''' stacked dimension rows.
    ''' </summary>
    Sub MoveToOffset()
        Reset()
        If isPrinting Then
            MoveTo(m_slab.Bounds.Left, m_slab.Bounds.Top)
            latticeGirder.OffSet = New PointF(_columnOffSet.X, _columnOffSet.Y)
            m_reinforcementGrid.OffSet = New PointF(_columnOffSet.X, _columnOffSet.Y)
        Else
            Dim perimeterOffset As Single = 0
            If Slab.Bounds.Height < perimeterPlan.Bounds.Height Then
                perimeterOffset = (perimeterPlan.Bounds.Height - Slab.Bounds.Height) / 2
            End If
            ' Example: perimeter height 300, slab 200 gives perimeterOffset 50; with two opening
            ' lines and ElementHeigth 10 the rows take 30; adding the fixed 15 and 50 puts the
            ' slab top at OffSet.Y + 145.
            MoveTo(OffSet.X, OffSet.Y + perimeterOffset + (dimLineOpeningsList.Count + 1) * dimLinesSupport.ElementHeigth + 15.0F + 50.0F)
        End If

    End Sub

    ''' <summary>
    ''' Centres the openings on the support centre.
    ''' </summary>
    Private Overloads Sub MoveOpenings()
        _openingList.MoveTo(support.Bounds.Left + support.Bounds.Width / 2, support.Bounds.Top + support.Bounds.Height / 2)

    End Sub

#End Region

#Region "   Lines"

    ''' <summary>
    ''' Anchors the support, slab and perimeter dimension lines on the slab's top-right corner,
    ''' creates missing uGTS lines on demand, then refreshes the opening lines, colours and edge
    ''' distance lines.
    ''' </summary>
    Private Sub setLines()
        dimLinesSupport.setValues(m_slab.Bounds.Right, m_slab.Bounds.Top, SupportLineParts, True, True)
        dimLinesSlab.setValues(m_slab.Bounds.Right + dimLinesSupport.ElementHeigth, m_slab.Bounds.Top - dimLinesSupport.ElementHeigth, SlabLineParts, True, True)
        ' Perimeter bounds are divided by 10 before drawing, the same factor as the 0.1 scaling in
        ' GetEdgeDistanceMeasurepoints, then shifted by _columnOffSet to follow the support.
        Dim boundsPerimeter As RectangleF = perimeterPlan.GetPerimeterBounds("uGTS")
        If Not boundsPerimeter.IsEmpty Then
            ' The properties' setters add newly created lines to the collection, so creating them
            ' here is enough to show them.
            If DimLineUGTSWidth Is Nothing Then
                DimLineUGTSWidth = New vp_Dimensional_Line(Viewport)
            End If
            If DimLineUGTSHeight Is Nothing Then
                DimLineUGTSHeight = New vp_Dimensional_Line(Viewport)
            End If

            ' Horizontal uGTS extent drawn one unit above the support dimension row, and shifted
            ' only in X because its Y is already taken from the slab.
            DimLineUGTSWidth.SetValue(boundsPerimeter.X / 10, m_slab.Bounds.Top - dimLinesSupport.ElementHeigth - 1, (boundsPerimeter.X + boundsPerimeter.Width) / 10, m_slab.Bounds.Top - dimLinesSupport.ElementHeigth - 1, "")
            DimLineUGTSWidth.Move(_columnOffSet.X, 0)
            ' Vertical uGTS extent drawn at the slab's left edge, shifted only in Y.
            DimLineUGTSHeight.SetValue(m_slab.Bounds.Left, (boundsPerimeter.Y + boundsPerimeter.Height) / 10, m_slab.Bounds.Left, boundsPerimeter.Y / 10, "")
            DimLineUGTSHeight.Move(0, _columnOffSet.Y)
        End If
        boundsPerimeter = perimeterPlan.GetPerimeterBounds("uGTSi")
        If Not boundsPerimeter.IsEmpty Then
            If DimLineUGTSiWidth Is Nothing Then
                DimLineUGTSiWidth = New vp_Dimensional_Line(Viewport)
            End If
            If DimLineUGTSiHeight Is Nothing Then
                DimLineUGTSiHeight = New vp_Dimensional_Line(Viewport)
            End If

            ' Horizontal uGTSi extent along the slab's bottom edge, drawn from right to left.
            DimLineUGTSiWidth.SetValue((boundsPerimeter.X + boundsPerimeter.Width) / 10, m_slab.Bounds.Y + m_slab.Bounds.Height, boundsPerimeter.X / 10, m_slab.Bounds.Y + m_slab.Bounds.Height, "")
            DimLineUGTSiWidth.Move(_columnOffSet.X, 0)
            ' Vertical uGTSi extent drawn one unit to the right of the support dimension row.
            DimLineUGTSiHeight.SetValue(m_slab.Bounds.Right + dimLinesSupport.ElementHeigth + 1, boundsPerimeter.Y / 10, m_slab.Bounds.Right + dimLinesSupport.ElementHeigth + 1, (boundsPerimeter.Y + boundsPerimeter.Height) / 10, "")
            DimLineUGTSiHeight.Move(0, _columnOffSet.Y)
        End If
        dimLinesPerimeter.setValues(m_slab.Bounds.Right, m_slab.Bounds.Top, PerimeterLineParts, False, False)
        setOpeningslines()
        setColorsAndBindings()
        setEdgeDistanceLine()
    End Sub

    ''' <summary>
    ''' Edge distance lines added by the last setEdgeDistanceLine call; they are taken out of the
    ''' collection at the start of the next call.
    ''' </summary>
    Dim m_dimLinesEdgeDistance As New List(Of vp_Dimensional_Line)
    ''' <summary>
    ''' For each column edge flagged in the position, adds a "cr=" line from a column corner pc to
    ''' its perpendicular foot pl on the slab edge. The edge is the line through p1, offset by e or
    ''' c from the column face, with direction p2 rotated by the edge angle. The points are in mm
    ''' until GetEdgeDistanceMeasurepoints scales them.
    ''' </summary>
    Private Sub setEdgeDistanceLine()
        Dim pc, p1, p2, pl As Vector2D

        For Each item In m_dimLinesEdgeDistance
            MyBase.Remove(item)
        Next
        pl = New Vector2D
        p1 = New Vector2D(0, 0)
        ' Upper edge: p1 lies on the y axis at half the column depth plus e, and p2 points along
        ' +x.
        If position.Geometry.Column.IsEdgeUp Then
            Dim vl As New vp_Dimensional_Line(Viewport)
            MyBase.Add(vl)
            m_dimLinesEdgeDistance.Add(vl)
            ' For UnitCase 6 or 7 half of a is used in both directions and the corner is a point
            ' at a/2 rotated by the edge angle; otherwise a rectangle corner (±a/2, ±b/2) is
            ' chosen by the sign of the angle.
            If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                p1 = New Vector2D(0, (CDbl(position.Geometry.Column.a(Linear.mm)) / 2) + position.Geometry.Column.e(Linear.mm))
            Else
                p1 = New Vector2D(0, (CDbl(position.Geometry.Column.b(Linear.mm)) / 2) + position.Geometry.Column.e(Linear.mm))
            End If
            p2 = New Vector2D(100, 0)
            ' A line gets values only when the angle is non-zero; with angle 0 the line is still
            ' added to the collection but not set.
            If (position.Geometry.Column.e_Angle(Degree.DEG) > 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(0, CDbl(position.Geometry.Column.a(Linear.mm)) / 2)
                    pc.Rotate(position.Geometry.Column.e_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(-(CDbl(position.Geometry.Column.a(Linear.mm)) / 2), (CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                ' The endpoint order depends on which point is lower; the negative-angle branch
                ' below swaps it again.
                If pc.Y <= pl.Y Then
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                Else
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                End If
            End If
            If (position.Geometry.Column.e_Angle(Degree.DEG) < 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(0, CDbl(position.Geometry.Column.a(Linear.mm)) / 2)
                    pc.Rotate(position.Geometry.Column.e_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, CDbl(position.Geometry.Column.b(Linear.mm)) / 2)
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pc.Y <= pl.Y Then
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                Else
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                End If
            End If
        End If
        ' Lower edge mirrors the upper one: p1 below the column, p2 along -x, corner Y values
        ' negated, and the Y comparisons reversed.
        If position.Geometry.Column.IsEdgeDown Then
            Dim vl As New vp_Dimensional_Line(Viewport)
            MyBase.Add(vl)
            m_dimLinesEdgeDistance.Add(vl)
            If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                p1 = New Vector2D(0, -(CDbl(position.Geometry.Column.a(Linear.mm)) / 2) - position.Geometry.Column.e(Linear.mm))
            Else
                p1 = New Vector2D(0, -(CDbl(position.Geometry.Column.b(Linear.mm)) / 2) - position.Geometry.Column.e(Linear.mm))
            End If
            p2 = New Vector2D(-100, 0)
            If (position.Geometry.Column.e_Angle(Degree.DEG) > 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(0, -CDbl(position.Geometry.Column.a(Linear.mm)) / 2)
                    pc.Rotate(position.Geometry.Column.e_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, -(CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pc.Y >= pl.Y Then
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                Else
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                End If
            End If
            If (position.Geometry.Column.e_Angle(Degree.DEG) < 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(0, -CDbl(position.Geometry.Column.a(Linear.mm)) / 2)
                    pc.Rotate(position.Geometry.Column.e_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(-CDbl(position.Geometry.Column.a(Linear.mm)) / 2, -(CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If

                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pc.Y >= pl.Y Then
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                Else
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                End If
            End If
        End If
        ' Right edge: p1 on the x axis at a/2 plus c, p2 along -y, and c_Angle instead of e_Angle;
        ' endpoints are ordered by X.
        If position.Geometry.Column.IsEdgeRight Then
            Dim vl As New vp_Dimensional_Line(Viewport)
            MyBase.Add(vl)
            m_dimLinesEdgeDistance.Add(vl)
            If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                p1 = New Vector2D((CDbl(position.Geometry.Column.a(Linear.mm)) / 2) + position.Geometry.Column.c(Linear.mm), 0)
            Else
                p1 = New Vector2D((CDbl(position.Geometry.Column.a(Linear.mm)) / 2) + position.Geometry.Column.c(Linear.mm), 0)
            End If

            p2 = New Vector2D(0, -100)
            If (position.Geometry.Column.c_Angle(Degree.DEG) > 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, 0)
                    pc.Rotate(position.Geometry.Column.c_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, (CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pl.X >= pc.X Then
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                Else
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                End If
            End If
            If (position.Geometry.Column.c_Angle(Degree.DEG) < 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, 0)
                    pc.Rotate(position.Geometry.Column.c_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(CDbl(position.Geometry.Column.a(Linear.mm)) / 2, -(CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If

                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pl.X >= pc.X Then
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                Else
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                End If
            End If
        End If
        ' Left edge mirrors the right one: p1 at -(a/2 + c), p2 along +y.
        If position.Geometry.Column.IsEdgeLeft Then
            Dim vl As New vp_Dimensional_Line(Viewport)
            MyBase.Add(vl)
            m_dimLinesEdgeDistance.Add(vl)
            If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                p1 = New Vector2D(-(CDbl(position.Geometry.Column.a(Linear.mm)) / 2) - position.Geometry.Column.c(Linear.mm), 0)
            Else
                p1 = New Vector2D(-(CDbl(position.Geometry.Column.a(Linear.mm)) / 2) - position.Geometry.Column.c(Linear.mm), 0)
            End If
            p2 = New Vector2D(0, 100)
            If (position.Geometry.Column.c_Angle(Degree.DEG) > 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(-CDbl(position.Geometry.Column.a(Linear.mm)) / 2, 0)
                    pc.Rotate(position.Geometry.Column.c_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(-CDbl(position.Geometry.Column.a(Linear.mm)) / 2, -(CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pc.X >= pl.X Then
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                Else
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                End If
            End If
            If (position.Geometry.Column.c_Angle(Degree.DEG) < 0) Then
                If (position.Common.UnitCase = 6) Or (position.Common.UnitCase = 7) Then
                    pc = New Vector2D(-CDbl(position.Geometry.Column.a(Linear.mm)) / 2, 0)
                    pc.Rotate(position.Geometry.Column.c_Angle(Degree.DEG))
                Else
                    pc = New Vector2D(-CDbl(position.Geometry.Column.a(Linear.mm)) / 2, (CDbl(position.Geometry.Column.b(Linear.mm)) / 2))
                End If
                GetEdgeDistanceMeasurepoints(pc, p1, p2, pl)
                If pc.X >= pl.X Then
                    vl.SetValue(pc.X, pc.Y, pl.X, pl.Y, "cr=")
                Else
                    vl.SetValue(pl.X, pl.Y, pc.X, pc.Y, "cr=")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rotates the direction p2 by e_Angle when it has an X part (upper and lower edges) or by
    ''' c_Angle otherwise, turns it into a second point p1 + p2 on the edge, and projects pc onto
    ''' that line to get pl.
    ''' </summary>
    Private Sub GetEdgeDistanceMeasurepoints(ByVal pc As Vector2D, ByVal p1 As Vector2D, ByRef p2 As Vector2D, ByRef pl As Vector2D)

        If p2.X <> 0 Then
            p2.Rotate(position.Geometry.Column.e_Angle(Degree.DEG))
        Else
            p2.Rotate(position.Geometry.Column.c_Angle(Degree.DEG))
        End If
        ' p2 is ByRef, so the caller's p2 becomes this second point.
        p2 = p1 + p2
        pl = VectorGeo.GetPlumbPointOnLine(p1, p2, pc)
        ' Converts from mm to drawing units and adds the column offset; for example pl (-150, 250)
        ' becomes (-15, 25) before the shift.
        pl.ScaleTransform(0.1, 0.1)
        pl.Translate(_columnOffSet.X, _columnOffSet.Y)
        pc.ScaleTransform(0.1, 0.1)
        pc.Translate(_columnOffSet.X, _columnOffSet.Y)
    End Sub

    ''' <summary>
    ''' Creates and adds the support, perimeter and slab DimensionLines, creates the four uGTS lines
    ''' only when uGTS bounds exist, and sizes the opening lines.
    ''' </summary>
    Private Sub initLines()

        Dim uGTS As RectangleF = perimeterPlan.GetPerimeterBounds("uGTS")

        dimLinesSupport = New DimensionLines(MyBase.Viewport, MyBase.serviceContainer)
        MyBase.Add(dimLinesSupport)
        dimLinesPerimeter = New DimensionLines(MyBase.Viewport, MyBase.serviceContainer)
        ' Perimeter dimension lines take their visibility from the perimeter plan at this moment.
        dimLinesPerimeter.Visible = perimeterPlan.Visible
        MyBase.Add(dimLinesPerimeter)
        dimLinesSlab = New DimensionLines(MyBase.Viewport, MyBase.serviceContainer)
        MyBase.Add(dimLinesSlab)
        If Not uGTS.IsEmpty Then
            DimLineUGTSWidth = New vp_Dimensional_Line(MyBase.Viewport)
            DimLineUGTSHeight = New vp_Dimensional_Line(MyBase.Viewport)
            DimLineUGTSiWidth = New vp_Dimensional_Line(MyBase.Viewport)
            DimLineUGTSiHeight = New vp_Dimensional_Line(MyBase.Viewport)
        End If
        synchronizeOpeningLines()

        setColorsAndBindings()
    End Sub
    ''' <summary>
    ''' Slab dimensions exist only for single foundations; for any other slab type the list is
    ''' empty. The "Lx" and "Ly" strings match the IDs that the focus handlers look for.
    ''' </summary>
    Private ReadOnly Property SlabLineParts As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)


            If position.Geometry.Slab.SlabType = SlabTyp.SingleFoundation Then
                result.Add(New DimensionLinePart(Slab.Bounds.Left, Slab.Bounds.Width, "Lx = ", True, "Lx"))
                result.Add(New DimensionLinePart(Slab.Bounds.Bottom, Slab.Bounds.Height, "Ly = ", False, "Ly"))
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Reads the current steel shear head's bounds, so it is called only after checking that a head
    ''' exists.
    ''' </summary>
    Private ReadOnly Property SteelShearHeadLineParts As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)

            result.Add(New DimensionLinePart(SteelShearHead.Bounds.Left, SteelShearHead.Bounds.Width, "", True, "SSHx"))
            result.Add(New DimensionLinePart(SteelShearHead.Bounds.Bottom, SteelShearHead.Bounds.Height, "", False, "SSHy"))
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Chooses the support dimensions by geoCase. Case 9 with an upper or lower edge labels width b
    ''' and height a; cases 5 to 7 give one width labelled d and no height; case 8 labels both a;
    ''' all others use a and b. Example: geoCase 1 at a left, upper edge yields a, c, b and e.
    ''' </summary>
    Private ReadOnly Property SupportLineParts() As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)


            If geoCase = 9 AndAlso (support.isUp() OrElse support.isDown()) Then
                result.Add(New DimensionLinePart(support.Bounds.Left, support.Bounds.Width, m_varNameService.Items("Column.b").ToString() & " = ", True, "b"))
            ElseIf geoCase = 5 OrElse geoCase = 6 OrElse geoCase = 7 Then

                result.Add(New DimensionLinePart(support.Bounds.Left, support.Bounds.Width, m_varNameService.Items("Column.d").ToString() & " = ", True, "d"))
            Else

                result.Add(New DimensionLinePart(support.Bounds.Left, support.Bounds.Width, m_varNameService.Items("Column.a").ToString() & " = ", True, "a"))
            End If

            ' The c part is the margin beside the support, left of it for a left edge and right of
            ' it for a right edge; geoCases 8 and 9 get no margin parts.
            If support.isLeft() AndAlso geoCase <> 8 AndAlso geoCase <> 9 Then
                result.Add(New DimensionLinePart(support.Bounds.Left - support.Margin.X, support.Margin.X, m_varNameService.Items("Column.c").ToString() & " = ", True, "c"))
            ElseIf support.isRight() AndAlso geoCase <> 8 AndAlso geoCase <> 9 Then
                result.Add(New DimensionLinePart(support.Bounds.Right, support.Margin.X, m_varNameService.Items("Column.c").ToString() & " = ", True, "c"))
            End If

            ' AndAlso binds tighter than OrElse, so this reads (geoCase 9 with an upper or lower
            ' edge) or geoCase 8.
            If geoCase = 9 AndAlso (support.isUp() OrElse support.isDown()) OrElse geoCase = 8 Then
                result.Add(New DimensionLinePart(support.Bounds.Bottom, support.Bounds.Height, m_varNameService.Items("Column.a").ToString() & " = ", False, "a"))
            ElseIf geoCase <> 5 AndAlso geoCase <> 6 AndAlso geoCase <> 7 Then
                result.Add(New DimensionLinePart(support.Bounds.Bottom, support.Bounds.Height, m_varNameService.Items("Column.b").ToString() & " = ", False, "b"))
            End If

            ' The e margin part starts Margin.Y below the support bottom for an upper edge and at
            ' the support top for a lower edge.
            If support.isUp() AndAlso geoCase <> 8 AndAlso geoCase <> 9 Then
                result.Add(New DimensionLinePart(support.Bounds.Bottom + support.Margin.Y, support.Margin.Y, m_varNameService.Items("Column.e").ToString() & " =", False, "e"))

            ElseIf support.isDown() AndAlso geoCase <> 8 AndAlso geoCase <> 9 Then
                result.Add(New DimensionLinePart(support.Bounds.Top, support.Margin.Y, m_varNameService.Items("Column.e").ToString() & " =", False, "e"))
            End If

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Builds the perimeter dimension parts: a horizontal ucrit part and an ua part, both from
    ''' perimeter bounds divided by 10 and measured from the steel shear head when one exists,
    ''' otherwise from a support face chosen by the edge side.
    ''' </summary>
    Private ReadOnly Property PerimeterLineParts() As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)
            Dim ua As RectangleF = perimeterPlan.GetPerimeterBounds("ua")
            Dim ucrit As RectangleF = perimeterPlan.GetPerimeterBounds("ucrit")
            Dim ssh As ISteelShearHeadResults = TryCast(position.Results, ISteelShearHeadResults)
            If ssh IsNot Nothing AndAlso ssh.SteelShearHead IsNot Nothing Then
                Dim profile As SteelShearHeadProfile
                profile = New SteelShearHeadProfile(ssh.SteelShearHead.Name, ssh.SteelShearHead.Type, ssh.SteelShearHead.A(Linear.mm), ssh.SteelShearHead.E(Linear.mm), ssh.SteelShearHead.h(Linear.mm), ssh.SteelShearHead.X(Linear.mm), ssh.SteelShearHead.B(Linear.mm), ssh.SteelShearHead.minCol(Linear.mm))
            End If

            If Not ucrit.IsEmpty Then
                ' With a steel shear head, ucrit and the head width are reduced by the profile's
                ' X. Example: ucrit width 3000 gives 300 - 20 = 280 with X 200; head width 100
                ' gives 80. Outside ETAD the part starts 40 left of the head's right edge and is
                ' 140 long; under ETAD it starts at that edge and is 100 long.
                If SteelShearHead IsNot Nothing AndAlso ssh IsNot Nothing AndAlso ssh.SteelShearHead IsNot Nothing Then

                    Dim ucritDimension As Double = ucrit.Width / 10 - ssh.SteelShearHead.X(Linear.mm) / 10
                    Dim shWidth As Double = SteelShearHead.Bounds.Width - ssh.SteelShearHead.X(Linear.mm) / 10

                    If position.Common.DesignCode <> "ETAD" Then
                        result.Add(New DimensionLinePart(SteelShearHead.Bounds.Right - shWidth / 2, ucritDimension / 2, "", True, ""))
                    Else
                        result.Add(New DimensionLinePart(SteelShearHead.Bounds.Right, ucritDimension / 2 - shWidth / 2, "", True, ""))
                    End If
                ElseIf support.isLeft() Then
                    ' From the support's right face to the ucrit right edge, where ucrit
                    ' coordinates are taken from the support centre.
                    result.Add(New DimensionLinePart(support.Bounds.Right, ucrit.Left / 10 + ucrit.Width / 10 - support.Bounds.Width / 2, "", True, ""))
                ElseIf support.isRight() Then

                    ' The start simplifies to support centre plus ucrit.Left/10, the ucrit left
                    ' edge, and the length runs from there to the support's left face.
                    result.Add(New DimensionLinePart(support.Bounds.Left - (-(support.Bounds.Width / 2) - ucrit.Left / 10), -(support.Bounds.Width / 2) - ucrit.Left / 10, "", True, ""))
                Else
                    result.Add(New DimensionLinePart(support.Bounds.Right, ucrit.Left / 10 + ucrit.Width / 10 - support.Bounds.Width / 2, "", True, ""))
                End If

            End If
            If Not ua.IsEmpty Then
                ' With a steel shear head the ua part is horizontal, after subtracting both X and
                ' the ucrit dimension from the ua width and the head width.
                If SteelShearHead IsNot Nothing AndAlso ssh IsNot Nothing AndAlso ssh.SteelShearHead IsNot Nothing Then
                    Dim ucritDimension As Double = ucrit.Width / 10 - ssh.SteelShearHead.X(Linear.mm) / 10
                    Dim bDimension As Double = ua.Width / 10 - ssh.SteelShearHead.X(Linear.mm) / 10 - ucritDimension
                    Dim shWidth As Double = SteelShearHead.Bounds.Width - ssh.SteelShearHead.X(Linear.mm) / 10 - ucritDimension
                    result.Add(New DimensionLinePart(SteelShearHead.Bounds.Right - shWidth / 2, bDimension / 2, "", True, ""))
                ElseIf support.isUp() Then
                    ' From the ua top edge to the support's top face.
                    result.Add(New DimensionLinePart(support.Bounds.Top, -(support.Bounds.Height / 2) - ua.Y / 10, "", False, ""))
                ElseIf support.isDown() Then
                    ' For a lower edge the part spans from the support's bottom face to the ua
                    ' bottom edge and starts at the far end.
                    result.Add(New DimensionLinePart(support.Bounds.Bottom + ua.Y / 10 + ua.Height / 10 - support.Bounds.Height / 2, ua.Y / 10 + ua.Height / 10 - support.Bounds.Height / 2, "", False, ""))
                Else
                    result.Add(New DimensionLinePart(support.Bounds.Top, -(support.Bounds.Height / 2) - ua.Y / 10, "", False, ""))
                End If
            End If


            Return result
        End Get
    End Property

#End Region


#Region " Openings "

    Public ReadOnly Property OpeningList As OpeningsList
        Get
            Return _openingList
        End Get
    End Property
    ''' <summary>
    ''' Openings with a DY get separate x and y parts; with DY 0 a single horizontal part labelled
    ''' "d =" is drawn.
    ''' </summary>
    Private ReadOnly Property OpeningDimLineParts(ByVal opening As OpeningGraphic) As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)
            If opening.DY <> 0 Then
                result.Add(New DimensionLinePart(opening.Bounds.Left, opening.Bounds.Width, "x =", True, ""))
            Else
                result.Add(New DimensionLinePart(opening.Bounds.Left, opening.Bounds.Width, "d =", True, ""))
            End If

            If opening.DY <> 0 Then
                result.Add(New DimensionLinePart(opening.Bounds.Bottom, opening.Bounds.Height, "y =", False, ""))
            End If

            Return result
        End Get
    End Property
    ''' <summary>
    ''' Distances between the support centre and the opening centre on both axes. With support
    ''' centre X 100 and opening centre X 160 the xs part starts at 100 with length 60; the ys part
    ''' starts at the larger centre Y.
    ''' </summary>
    Private ReadOnly Property OpeningMarginLineParts(ByVal opening As OpeningGraphic) As List(Of DimensionLinePart)
        Get
            Dim result As New List(Of DimensionLinePart)
            Dim min As Double = Math.Min(support.Bounds.Left + support.Bounds.Width / 2, opening.Bounds.Left + opening.Bounds.Width / 2)
            Dim max As Double = Math.Max(support.Bounds.Left + support.Bounds.Width / 2, opening.Bounds.Left + opening.Bounds.Width / 2)


            result.Add(New DimensionLinePart(min, max - min, "xs =", True, ""))


            min = Math.Min(support.Bounds.Top + support.Bounds.Height / 2, opening.Bounds.Top + opening.Bounds.Height / 2)
            max = Math.Max(support.Bounds.Top + support.Bounds.Height / 2, opening.Bounds.Top + opening.Bounds.Height / 2)

            result.Add(New DimensionLinePart(max, max - min, "ys =", False, ""))

            Return result
        End Get
    End Property

    ''' <summary>
    ''' After a calculation all opening lines are removed and the method exits; otherwise the list
    ''' grows or shrinks at its end until it holds two lines per opening, for example from 4 to 6
    ''' for three openings.
    ''' </summary>
    Private Sub synchronizeOpeningLines()
        If isCalculated Then
            For i As Integer = 0 To dimLineOpeningsList.Count - 1
                MyBase.Remove(dimLineOpeningsList(i))
            Next
            dimLineOpeningsList.Clear()
            Exit Sub
        End If
        While _openingList.Count * 2 <> dimLineOpeningsList.Count
            If _openingList.Count * 2 > dimLineOpeningsList.Count Then
                dimLineOpeningsList.Add(New DimensionLines(MyBase.Viewport, MyBase.serviceContainer))
                MyBase.Add(dimLineOpeningsList(dimLineOpeningsList.Count - 1))
            ElseIf _openingList.Count * 2 < dimLineOpeningsList.Count Then
                MyBase.Remove(dimLineOpeningsList(dimLineOpeningsList.Count - 1))
                dimLineOpeningsList.RemoveAt(dimLineOpeningsList.Count - 1)
            End If
        End While


    End Sub

    ''' <summary>
    ''' Stacks each opening's two lines outward from the anchor corner, one ElementHeigth per row.
    ''' With ElementHeigth 10, opening 0 gets rows at +20 and +30 to the right and upward, and
    ''' opening 1 at +40 and +50.
    ''' </summary>
    Private Sub setOpeningslines()
        Dim width As Double = CDbl(IIf(isPrinting, arrangement.StudRailDimensionBounds.Right, m_slab.Bounds.Right))
        Dim height As Double = CDbl(IIf(isPrinting, arrangement.StudRailDimensionBounds.Top, m_slab.Bounds.Top))

        For i As Integer = 0 To dimLineOpeningsList.Count - 1 Step 2


            ' i steps by 2, so i / 2 is exact and picks the opening that belongs to the pair.
            dimLineOpeningsList(i).setValues(width + (i + 1) * dimLinesSupport.ElementHeigth + dimLinesSupport.ElementHeigth, height - ((i + 1) * dimLinesSupport.ElementHeigth + dimLinesSupport.ElementHeigth), OpeningDimLineParts(_openingList(CInt(i / 2))), False, False)
            dimLineOpeningsList(i + 1).setValues(width + (i + 2) * dimLinesSupport.ElementHeigth + dimLinesSupport.ElementHeigth, height - ((i + 2) * dimLinesSupport.ElementHeigth + dimLinesSupport.ElementHeigth), OpeningMarginLineParts(_openingList(CInt(i / 2))), False, False)

        Next
    End Sub


#End Region


    Public ReadOnly Property Slab As SlabPlan
        Get
            Return m_slab
        End Get
    End Property


    Public ReadOnly Property ReinforcementGrid As ReinforcementGridPlan
        Get
            Return m_reinforcementGrid
        End Get
    End Property

    Public ReadOnly Property Perimeter As PerimeterPlan
        Get
            Return perimeterPlan
        End Get
    End Property


    Public ReadOnly Property PerimeterLines As DimensionLines
        Get
            Return dimLinesPerimeter
        End Get
    End Property

    ''' <summary>
    ''' Detail area taken from the arrangement in InitPrinting, or the support-based fallback
    ''' computed there.
    ''' </summary>
    Private _dimensionPlanDetailBounds As RectangleF
    Public Property DimensionLineDetailBounds As RectangleF
        Get
            Return _dimensionPlanDetailBounds
        End Get
        Set(value As RectangleF)
            _dimensionPlanDetailBounds = value
        End Set
    End Property


    ''' <summary>
    ''' After results are cleared, removes the title, the perimeter and lattice girder content, the
    ''' steel shear head and the uGTS lines; setting the properties to Nothing takes the items out
    ''' of the collection.
    ''' </summary>
    Private Sub calculationService_Cleared(ByVal sender As Object, ByVal e As EventArgs)

        ' With isCalculated False, the next synchronizeOpeningLines rebuilds the opening dimension
        ' lines.
        isCalculated = False

        ClearText()
        perimeterPlan.Clear()
        latticeGirder.Clear()
        SteelShearHead = Nothing

        DimLineUGTSHeight = Nothing
        DimLineUGTSWidth = Nothing
        DimLineUGTSiHeight = Nothing
        DimLineUGTSiWidth = Nothing
    End Sub

    ''' <summary>
    ''' isCalculated is set before Modify so that Modify's synchronizeOpeningLines removes the
    ''' opening lines.
    ''' </summary>
    Private Sub calculationService_Calculated(ByVal sender As Object, ByVal e As EventArgs)

        isCalculated = True
        Modify("calculated")
        Reset()
        RefershText()

    End Sub

    ''' <summary>
    ''' Re-anchors the support, perimeter, slab and steel shear head lines; when the stud rails have
    ''' a width above 0.1 the anchor moves out to enclose both slab and stud rails, otherwise it
    ''' stays at the slab's top-right.
    ''' </summary>
    Private Sub arrangement_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Dim width As Double
        Dim height As Double
        If arrangement.StudRailDimensionBounds.Width > 0.1 Then
            width = Math.Max(m_slab.Bounds.Right, arrangement.StudRailDimensionBounds.Right)
            height = Math.Min(m_slab.Bounds.Top, arrangement.StudRailDimensionBounds.Top)
        Else
            width = m_slab.Bounds.Right
            height = m_slab.Bounds.Top
        End If

        dimLinesSupport.setValues(width, height, SupportLineParts, True, True)
        dimLinesPerimeter.setValues(width, height, PerimeterLineParts, False, False)
        dimLinesSlab.setValues(width + dimLinesSupport.ElementHeigth, height - dimLinesSupport.ElementHeigth, SlabLineParts, True, True)
        If Me.m_steelShearHead IsNot Nothing Then
            dimLinesSteelShearHead.setValues(m_steelShearHead.Bounds.Right, m_steelShearHead.Bounds.Top, SteelShearHeadLineParts, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Setting a line removes the previous one from the collection before storing the new one; a
    ''' new line is added and put on the DXF GT layer, and Nothing leaves only the removal.
    ''' </summary>
    Public Property DimLineUGTSWidth As vp_Dimensional_Line
        Get
            Return m_dimLineUGTSWidth
        End Get
        Private Set(value As vp_Dimensional_Line)
            If DimLineUGTSWidth IsNot Nothing Then
                MyBase.Remove(DimLineUGTSWidth)
            End If
            m_dimLineUGTSWidth = value
            If DimLineUGTSWidth IsNot Nothing Then
                MyBase.Add(DimLineUGTSWidth)
                Me.m_dimLineUGTSWidth.DXFLayer = Graphic2D.DXFLayer_GT
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same replace pattern as DimLineUGTSWidth, for the vertical uGTS line.
    ''' </summary>
    Public Property DimLineUGTSHeight As vp_Dimensional_Line
        Get
            Return m_dimLineUGTSHeight
        End Get
        Private Set(value As vp_Dimensional_Line)
            If DimLineUGTSHeight IsNot Nothing Then
                MyBase.Remove(DimLineUGTSHeight)
            End If
            m_dimLineUGTSHeight = value
            If DimLineUGTSHeight IsNot Nothing Then
                MyBase.Add(DimLineUGTSHeight)
                Me.m_dimLineUGTSHeight.DXFLayer = Graphic2D.DXFLayer_GT
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same replace pattern, for the horizontal uGTSi line.
    ''' </summary>
    Public Property DimLineUGTSiWidth As vp_Dimensional_Line
        Get
            Return m_dimLineUGTSiWidth
        End Get
        Private Set(value As vp_Dimensional_Line)
            If DimLineUGTSiWidth IsNot Nothing Then
                MyBase.Remove(DimLineUGTSiWidth)
            End If
            m_dimLineUGTSiWidth = value
            If DimLineUGTSiWidth IsNot Nothing Then
                MyBase.Add(DimLineUGTSiWidth)
                Me.m_dimLineUGTSiWidth.DXFLayer = Graphic2D.DXFLayer_GT
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same replace pattern, for the vertical uGTSi line.
    ''' </summary>
    Public Property DimLineUGTSiHeight As vp_Dimensional_Line
        Get
            Return m_dimLineUGTSiHeight
        End Get
        Private Set(value As vp_Dimensional_Line)
            If DimLineUGTSiHeight IsNot Nothing Then
                MyBase.Remove(DimLineUGTSiHeight)
            End If
            m_dimLineUGTSiHeight = value
            If DimLineUGTSiHeight IsNot Nothing Then
                MyBase.Add(DimLineUGTSiHeight)
                Me.m_dimLineUGTSiHeight.DXFLayer = Graphic2D.DXFLayer_GT
            End If

        End Set
    End Property


    ''' <summary>
    ''' Replacing the head removes the old head and its dimension lines. A new head gets a fresh
    ''' DimensionLines and the position's openings, and the coordinate system is removed and
    ''' re-added so it follows the head at the end of the collection.
    ''' </summary>
    Public Property SteelShearHead As ASteelShearHeadPlan
        Get
            Return m_steelShearHead
        End Get
        Private Set(value As ASteelShearHeadPlan)
            If SteelShearHead IsNot Nothing Then
                MyBase.Remove(SteelShearHead)
                MyBase.Remove(dimLinesSteelShearHead)
            End If
            m_steelShearHead = value
            If SteelShearHead IsNot Nothing Then
                MyBase.Add(SteelShearHead)
                dimLinesSteelShearHead = New DimensionLines(Viewport, serviceContainer)
                MyBase.Add(dimLinesSteelShearHead)

                SteelShearHead.AddOpenings(position)
                MyBase.Remove(_CoordinateSystem)
                MyBase.Add(_CoordinateSystem)
            End If
        End Set
    End Property
#Region "Titel"
    Private m_TitleText As vp_Text
    Private Sub RefershText()

        ' The title is drawn only for HDB positions or without a Pririra strategy, for T_TS arrangements,
        ' with results and an OK status. It is added once and placed 20 units below the slab.
        If position.Common.Product = EProduct.HDB Or calculationService.PririraCalculationStrategy Is Nothing Then
            If position.Arrangement.Art = EnumDictionary.HDBArt.T_TS Then

                If position.Results Is Nothing Or Not calculationService.Status.OK Then
                    Return
                End If

                If Not MyBase.Collection.Contains(m_TitleText) Then MyBase.Add(m_TitleText)
                m_TitleText.SetValue(m_slab.Bounds.X, m_slab.Bounds.Bottom + 20, My.Resources.StructuralDrawingHDBZArrangement)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Removes the title only if it is present, so calling this repeatedly is harmless.
    ''' </summary>
    Private Sub ClearText()
        If MyBase.Collection.Contains(m_TitleText) Then MyBase.Remove(m_TitleText)
    End Sub
#End Region

#Region "HighlightItems"
    ''' <summary>
    ''' Highlighted dimension lines are drawn three times the default line width.
    ''' </summary>
    Private m_SelectedDimensionLine_LineWith As cLineWith = New cLineWith() * 3.0F

    ''' <summary>
    ''' Property name of the highlighted dimension line; empty when none is highlighted.
    ''' </summary>
    Private m_SelectedDimensionLine As String = String.Empty

    ''' <summary>
    ''' One slot for the colour and width saved on highlight, so when several lines are highlighted
    ''' together, the values saved last are restored to each of them.
    ''' </summary>
    Private m_OldDimensionLineColor As System.Drawing.Color = Drawing.Color.Red

    Private Sub HighlightDimensionLine(ByVal highlight As Boolean, ByVal item As vp_Dimensional_Line, ByVal bringToFrontContainer As DimensionLines)
        HighlightDimensionLine(highlight, item, bringToFrontContainer, String.Empty)
    End Sub

    ''' <summary>
    ''' Highlights a line in blue with the wider pen and coloured text, or restores the saved colour
    ''' and width with black text; either way it brings the line and its container to the front and
    ''' refreshes. Without a viewport cover, or when no line matched (FirstOrDefault gave Nothing),
    ''' it only clears the selection.
    ''' </summary>
    Private Sub HighlightDimensionLine(ByVal highlight As Boolean,
                                       ByVal item As vp_Dimensional_Line,
                                       ByVal bringToFrontContainer As DimensionLines,
                                       ByVal propertyName As String)
        If Me.Viewport.Cover Is Nothing Or item Is Nothing Then
            m_SelectedDimensionLine = String.Empty
            Return
        End If


        If highlight Then
            m_SelectedDimensionLine = propertyName
            m_OldDimensionLineColor = item.LineColor
            item.LineColor = Drawing.Color.Blue
            m_dimensionLine_LineWith = item.LineWidth
            item.LineWidth = m_SelectedDimensionLine_LineWith
            item.Text.Color = item.LineColor
            bringToFrontContainer.BringToFront(item)
            MyBase.BringToFront(bringToFrontContainer)
            Me.Viewport.Refresh()
        Else
            m_SelectedDimensionLine = String.Empty
            item.LineColor = m_OldDimensionLineColor
            item.LineWidth = m_dimensionLine_LineWith
            item.Text.Color = Drawing.Color.Black
            bringToFrontContainer.BringToFront(item)
            MyBase.BringToFront(bringToFrontContainer)
            Me.Viewport.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to focus notifications with no sender and PropertyChangedEventArgs, mapping the
    ''' focused property to the dimension line whose ID matches or to the coordinate arrows.
    ''' </summary>
    Private Sub OnGotFocus(sender As Object, e As EventArgs)
        If sender Is Nothing AndAlso TypeOf e Is PropertyChangedEventArgs Then
            Select Case DirectCast(e, PropertyChangedEventArgs).PropertyName
                ' Column.a highlights lines with ID "a" and "d" because geoCases 5 to 7 label the
                ' support width "d".
                Case "Column.a"
                    dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "a" Or n.ID = "d"
                        End Function).ToList().ForEach(
                        Sub(n)
                            Me.HighlightDimensionLine(True, n, Me.dimLinesSupport, "Column.a")
                        End Sub)
                Case "Column.b"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "b"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(True, item, Me.dimLinesSupport, "Column.b")
                Case "Column.c"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "c"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(True, item, Me.dimLinesSupport, "Column.c")
                Case "Column.e"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "e"
                        End Function).FirstOrDefault()

                    Me.HighlightDimensionLine(True, item, Me.dimLinesSupport, "Column.e")
                Case "Slab.SingleFoundationLX"
                    Dim item = dimLinesSlab.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "Lx"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(True, item, Me.dimLinesSlab, "Slab.SingleFoundationLX")
                Case "Slab.SingleFoundationLY"
                    Dim item = dimLinesSlab.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "Ly"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(True, item, Me.dimLinesSlab, "Slab.SingleFoundationLY")
                Case Else
                    ' A name ending in "RohX" does not end in "Roh", so the first test matches
                    ' only the combined property and colours both arrows.
                    If DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("Roh") Then
                        Me._CoordinateSystem.ArrowX.LineColor = Drawing.Color.Yellow
                        Me._CoordinateSystem.ArrowY.LineColor = Drawing.Color.Yellow
                        Me.Viewport.Refresh()
                    ElseIf DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("RohX") OrElse DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("DiameterX") Then
                        Me._CoordinateSystem.ArrowX.LineColor = Drawing.Color.Yellow
                        Me.Viewport.Refresh()
                    ElseIf DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("RohY") OrElse DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("DiameterY") Then
                        Me._CoordinateSystem.ArrowY.LineColor = Drawing.Color.Yellow
                        Me.Viewport.Refresh()
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Mirrors OnGotFocus: un-highlights the same lines and sets the coordinate arrows to blue
    ''' rather than to their earlier colour.
    ''' </summary>
    Private Sub OnLostFocus(sender As Object, e As EventArgs)
        If sender Is Nothing AndAlso TypeOf e Is PropertyChangedEventArgs Then
            Select Case DirectCast(e, PropertyChangedEventArgs).PropertyName
                Case "Column.a"
                    dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "a" Or n.ID = "d"
                        End Function).ToList().ForEach(
                        Sub(n)
                            Me.HighlightDimensionLine(False, n, Me.dimLinesSupport, "Column.a")
                        End Sub)
                Case "Column.b"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "b"
                        End Function).FirstOrDefault()
                    ' The empty property name has no effect here because un-highlighting always
                    ' clears the selection.
                    Me.HighlightDimensionLine(False, item, Me.dimLinesSupport)
                Case "Column.c"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "c"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(False, item, Me.dimLinesSupport)
                Case "Column.e"
                    Dim item = dimLinesSupport.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "e"
                        End Function).FirstOrDefault()

                    Me.HighlightDimensionLine(False, item, Me.dimLinesSupport)
                Case "Slab.SingleFoundationLX"
                    Dim item = dimLinesSlab.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "Lx"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(False, item, Me.dimLinesSlab, "Slab.SingleFoundationLX")
                Case "Slab.SingleFoundationLY"
                    Dim item = dimLinesSlab.Collection.OfType(Of vp_Dimensional_Line).Where(
                        Function(n)
                            Return n.ID = "Ly"
                        End Function).FirstOrDefault()
                    Me.HighlightDimensionLine(False, item, Me.dimLinesSlab, "Slab.SingleFoundationLY")
                Case Else
                    If DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("Roh") Then
                        Me._CoordinateSystem.ArrowX.LineColor = Drawing.Color.Blue
                        Me._CoordinateSystem.ArrowY.LineColor = Drawing.Color.Blue
                        Me.Viewport.Refresh()
                    ElseIf DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("RohX") OrElse DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("DiameterX") Then
                        Me._CoordinateSystem.ArrowX.LineColor = Drawing.Color.Blue
                        Me.Viewport.Refresh()
                    ElseIf DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("RohY") OrElse DirectCast(e, PropertyChangedEventArgs).PropertyName.EndsWith("DiameterY") Then
                        Me._CoordinateSystem.ArrowY.LineColor = Drawing.Color.Blue
                        Me.Viewport.Refresh()
                    End If
            End Select
        End If
    End Sub
#End Region

End Class
