' Draws a column support in plan view as one filled shape centred on the origin. The shape follows
' the unit case stored by Init: a rectangle, a circle, an L-shaped polygon or a rounded slot. Init
' clears the item, caches the column and case, and builds the shape. Modify then reshapes that
' same object in place through SetGraphic, so Init must have run first. Every dimension is read in
' centimetres through the shared measurementUnit, and both paths finish with SetBounds.
Imports Pririra.Contracts
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.ViewGraphic
Imports SellaVia.Measurement
Imports ASFrame.Extensions
Imports ASFrame.Bindings

Public Class SupportPlan
    Inherits AGraphicItem

#Region " Public Fields "

    ''' <summary>
    ''' The single shape added to this item; SetGraphic chooses its update branch from this object's
    ''' runtime type, so that type has to match what InitGraphic built for geoCase.
    ''' </summary>
    Private graphic As vp_ViewBase
    Private slab As Slab
    Private column As Column
    ''' <summary>
    ''' Unit case taken from the position; it selects the shape kind here and also drives Margin and
    ''' the polygon branch of SetGraphic.
    ''' </summary>
    Private geoCase As Integer

#End Region

#Region " Konstruktor "

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService)
        MyBase.New(_Viewport, serviceContainer)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Clear runs first so a repeated Init replaces the previous shape instead of adding a second
    ''' one.
    ''' </summary>
    Public Overrides Sub Init(ByRef position As HDBPosition)
        Me.Clear()
        Me.slab = position.Geometry.Slab
        Me.column = position.Geometry.Column
        Me.geoCase = position.Common.UnitCase
        InitGraphic(geoCase)
    End Sub

    Public Overrides Sub InitPrinting(specification As String)
    End Sub

    Public Overrides Sub Modify(changedProperty As String)
        SetGraphic()
    End Sub

    Private Sub InitGraphic(ByVal geoCase As Integer)
        ' Colour bindings are dropped so that none still target a shape removed by Clear; any case
        ' not listed below adds no shape at all.
        Me.m_bindings.Clear()
        Dim colorController As ColorProxyController = Me.m_serviceProvider.GetService(Of ColorProxyController)()

        Select Case geoCase
            Case 1, 2, 3, 4, 9
                Dim GraphicRect As New vp_Rectangle()

                graphic = GraphicRect
                Me.Add(graphic)

                Dim a As Double = 0
                Dim b As Double = 0

                ' In case 9 a column on a left or right edge swaps its sides, so with a=30 and
                ' b=20 the rectangle becomes 20 wide and 30 high.
                If geoCase = 9 Then
                    If (column.IsEdgeLeft OrElse column.IsEdgeRight) Then
                        a = column.b(measurementUnit)
                        b = column.a(measurementUnit)
                    Else
                        a = column.a(measurementUnit)
                        b = column.b(measurementUnit)
                    End If
                Else
                    a = column.a(measurementUnit)
                    b = column.b(measurementUnit)
                End If
                ' Corners at (-a/2, b/2) and (a/2, -b/2) centre the rectangle on the origin: a=40,
                ' b=20 spans x from -20 to 20 and y from 10 to -10.
                GraphicRect.SetValue(-a / 2, b / 2, a / 2, -b / 2)

                If (Not colorController Is Nothing) Then
                    GraphicRect.FillColor = colorController.ColumnColor

                    ' The one-way binding keeps the fill following later ColumnColor changes
                    ' without rebuilding the shape.
                    Me.m_bindings.AddOneWay(Function() colorController.ColumnColor, Function() GraphicRect.FillColor, Nothing)
                End If

            Case 5, 6, 7
                Dim GraphicCircle As New vp_Circle()

                graphic = GraphicCircle
                Me.Add(graphic)
                ' Side a is used as the diameter and b is ignored, so a=30 gives radius 15.
                GraphicCircle.SetValue(0.0R, 0.0R, column.a(measurementUnit) / 2)

                If (Not colorController Is Nothing) Then
                    GraphicCircle.FillColor = colorController.ColumnColor

                    Me.m_bindings.AddOneWay(Function() colorController.ColumnColor, Function() GraphicCircle.FillColor, Nothing)
                End If

            Case 8
                Dim GraphicPoly As New vp_Polygon()
                ' x is the full leg length and y the arm thickness, capped at a so the arm never
                ' exceeds the leg.
                Dim x As Double = column.a(measurementUnit)
                Dim y As Double = System.Math.Min(column.a(measurementUnit), column.b(measurementUnit))

                graphic = GraphicPoly
                Me.Add(graphic)

                ' Tracing the deltas with a=30, b=10 gives (0,0), (10,0), (10,-30), (-20,-30),
                ' (-20,-20), (0,-20): an L whose bounding box runs x -20..10 and y -30..0.
                GraphicPoly.NewPoint(0.0R, 0.0R)

                GraphicPoly.NewPointDelta(y, 0.0R)
                GraphicPoly.NewPointDelta(0.0R, -x)
                GraphicPoly.NewPointDelta(-x, 0.0R)
                GraphicPoly.NewPointDelta(0.0R, y)
                GraphicPoly.NewPointDelta(x - y, 0.0R)

                If (Not colorController Is Nothing) Then
                    GraphicPoly.FillColor = colorController.ColumnColor

                    Me.m_bindings.AddOneWay(Function() colorController.ColumnColor, Function() GraphicPoly.FillColor, Nothing)
                End If

                ' The bounding-box centre (y - x/2, -x/2) is shifted to the origin; in the example
                ' (-5,-15) moves by (5,15).
                GraphicPoly.Move(x / 2 - y, x / 2)

                ' The L is turned about the origin according to which corner the column sits in;
                ' left-up and any other flag combination keep the drawn orientation.
                If Me.isLeft AndAlso Me.isDown Then
                    GraphicPoly.Drive(New vp_Point(), 90)
                ElseIf Me.isRight AndAlso Me.isDown Then
                    GraphicPoly.Drive(New vp_Point(), 180)
                ElseIf Me.isRight AndAlso Me.isUp Then
                    GraphicPoly.Drive(New vp_Point(), -90)
                End If

            Case 10
                Dim GraphicPoly As New vp_Polygon()
                ' Fallunterscheidung
                Dim columnA As Double = column.a(measurementUnit)
                Dim columnB As Double = column.b(measurementUnit)

                ' Sides are ordered so columnA is the longer one, which keeps the straight length
                ' pw at zero or above.
                If (columnB > columnA) Then
                    columnA = column.b(measurementUnit)
                    columnB = column.a(measurementUnit)
                End If

                graphic = GraphicPoly
                Me.Add(graphic)

                ' With a=50 and b=30, pw=20 and radiusB=15, so the slot is two half circles of
                ' radius 15 joined by straight edges of 20, spanning 50 by 30.
                Dim pw As Double = columnA - columnB
                Dim radiusA As Double = columnA / 2
                Dim radiusB As Double = columnB / 2

                GraphicPoly.NewPoint(0, radiusB) ' Der Kreispunkt befindet sich links oben - 0°
                ' Equal sides give pw=0, the straight segments are skipped, and the two half
                ' curves close into a circle.
                If (pw > 0) Then
                    GraphicPoly.NewPointDelta(-pw / 2, 0.0R)
                End If
                GraphicPoly.CreateCurve(0.0R, -radiusB, 180.0R, 64) ' Halbkreis links
                If (pw > 0) Then
                    GraphicPoly.NewPointDelta(pw, 0.0R)
                End If
                GraphicPoly.CreateCurve(0.0R, radiusB, 180.0R, 64) ' Halbkreis rechts

                If (Not colorController Is Nothing) Then
                    GraphicPoly.FillColor = colorController.ColumnColor

                    Me.m_bindings.AddOneWay(Function() colorController.ColumnColor, Function() GraphicPoly.FillColor, Nothing)
                End If

                ' The original sides are compared, not the swapped ones, so a slot that is taller
                ' than wide is turned 90 degrees to run along y.
                If (column.b(measurementUnit) > column.a(measurementUnit)) Then
                    GraphicPoly.Drive(New vp_Point(), 90)
                End If
        End Select

        SetBounds()
    End Sub

    ''' <summary>
    ''' These edge flags choose the rotation of the case 8 L shape in both InitGraphic and
    ''' SetGraphic.
    ''' </summary>
    Public Function isLeft() As Boolean
        Return column.IsEdgeLeft
    End Function

    Public Function isRight() As Boolean
        Return column.IsEdgeRight
    End Function

    Public Function isUp() As Boolean
        Return column.IsEdgeUp
    End Function

    Public Function isDown() As Boolean
        Return column.IsEdgeDown
    End Function

    ''' <summary>
    ''' Case 6 uses side e for both directions; every other case takes c for x and e for y.
    ''' </summary>
    Public ReadOnly Property Margin() As vp_Point
        Get
            If (geoCase = 6) Then
                Return New vp_Point(column.e(measurementUnit), column.e(measurementUnit))
            End If

            Return New vp_Point(column.c(measurementUnit), column.e(measurementUnit))
        End Get
    End Property

    ''' <summary>
    ''' Reshapes the existing graphic from current column sizes without creating a new object, so
    ''' existing bindings keep their target except in case 10.
    ''' </summary>
    Private Sub SetGraphic()
        If (TypeOf graphic Is vp_Rectangle) Then
            Dim rect As vp_Rectangle = CType(graphic, vp_Rectangle)
            Dim a As Double = 0
            Dim b As Double = 0

            If geoCase = 9 Then
                If (column.IsEdgeLeft OrElse column.IsEdgeRight) Then
                    a = column.b(measurementUnit)
                    b = column.a(measurementUnit)
                Else
                    a = column.a(measurementUnit)
                    b = column.b(measurementUnit)
                End If
            Else
                a = column.a(measurementUnit)
                b = column.b(measurementUnit)
            End If
            ' Uses the same side swap and corner layout as InitGraphic so both paths draw an
            ' identical rectangle.
            rect.SetValue(-a / 2, b / 2, a / 2, -b / 2)

        ElseIf (TypeOf graphic Is vp_Circle) Then
            ' case 5, 6, 7
            CType(graphic, vp_Circle).SetValue(0.0R, 0.0R, column.a(measurementUnit) / 2)
        ElseIf (TypeOf graphic Is vp_Polygon) Then
            Select Case geoCase
                Case 8
                    Dim a As Double = column.a(measurementUnit)
                    Dim b As Double = System.Math.Min(column.a(measurementUnit), column.b(measurementUnit))
                    Dim pol As vp_Polygon = CType(graphic, vp_Polygon)

                    ' The six vertices created in InitGraphic are overwritten by index from (0,0),
                    ' then the same centring Move and edge rotation are applied again.
                    pol.SetPoint(0, 0.0R, 0.0R)
                    pol.SetPointDelta(1, b, 0.0R)
                    pol.SetPointDelta(2, 0.0R, -a)
                    pol.SetPointDelta(3, -a, 0.0R)
                    pol.SetPointDelta(4, 0.0R, b)
                    pol.SetPointDelta(5, a - b, 0.0R)

                    pol.Move(a / 2 - b, a / 2)

                    If Me.isLeft AndAlso Me.isDown Then
                        pol.Drive(New vp_Point(), 90)
                    ElseIf Me.isRight AndAlso Me.isDown Then
                        pol.Drive(New vp_Point(), 180)
                    ElseIf Me.isRight AndAlso Me.isUp Then
                        pol.Drive(New vp_Point(), -90)
                    End If

                Case 10
                    Dim colorController As ColorProxyController = Me.m_serviceProvider.GetService(Of ColorProxyController)()
                    Dim GraphicPoly As vp_Polygon = CType(graphic, vp_Polygon)
                    ' Fallunterscheidung
                    Dim columnA As Double = column.a(measurementUnit)
                    Dim columnB As Double = column.b(measurementUnit)

                    If (columnB > columnA) Then
                        columnA = column.b(measurementUnit)
                        columnB = column.a(measurementUnit)
                    End If

                    graphic = GraphicPoly

                    Dim pw As Double = columnA - columnB
                    Dim radiusA As Double = columnA / 2
                    Dim radiusB As Double = columnB / 2

                    ' The slot is rebuilt from scratch because its point count depends on whether
                    ' pw is positive, so indexed updates would not fit.
                    GraphicPoly.Clear()
                    GraphicPoly.NewPoint(0, radiusB) ' Der Kreispunkt befindet sich links oben - 0°
                    If (pw > 0) Then
                        GraphicPoly.NewPointDelta(-pw / 2, 0.0R)
                    End If
                    GraphicPoly.CreateCurve(0.0R, -radiusB, 180.0R, 64) ' Halbkreis links
                    If (pw > 0) Then
                        GraphicPoly.NewPointDelta(pw, 0.0R)
                    End If
                    GraphicPoly.CreateCurve(0.0R, radiusB, 180.0R, 64) ' Halbkreis rechts

                    If (Not colorController Is Nothing) Then
                        GraphicPoly.FillColor = colorController.ColumnColor
                        ' Bindings are cleared before the new one is added, so only the rebuilt
                        ' polygon stays tied to ColumnColor.
                        Me.m_bindings.Clear()

                        Me.m_bindings.AddOneWay(Function() colorController.ColumnColor, Function() GraphicPoly.FillColor, Nothing)
                    End If

                    If (column.b(measurementUnit) > column.a(measurementUnit)) Then
                        GraphicPoly.Drive(New vp_Point(), 90)
                    End If

            End Select
        End If
        ' Bounds are recomputed after every reshape, whichever branch ran.
        SetBounds()
    End Sub

#End Region

#Region " Variables "

    ''' <summary>
    ''' One shared centimetre unit for every dimension read, so all coordinates in the graphic use
    ''' the same scale.
    ''' </summary>
    Public Shared ReadOnly measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

#End Region

End Class
