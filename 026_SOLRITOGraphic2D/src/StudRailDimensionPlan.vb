' Builds the distance dimension lines along each motion corridor of a stud rail arrangement. For
' every corridor it selects the rails whose insert point lies in a band around the corridor axis
' and adds the corridor's two ends. It sorts these points along the corridor's direction, shifts
' them by the rail length and joins each pair of neighbouring points with a dimension line. The
' lines are rebuilt when the owner calls CreateDimensionLines or when the arrangement service
' reports an inserted, removed or dragged rail. A calculation reset clears them.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Math
Imports SellaVia.ViewGraphic
Imports ASFrame.Extensions

Public Class StudRailDimensionPlan
    Inherits AbstractBindingPartPicture

#Region "Fields"

    ''' <summary>
    ''' Mirrors the dimension lines added as graphics; Clear empties both together so DimensionLines
    ''' never lists removed lines.
    ''' </summary>
    Private _dimLines As New List(Of vp_Dimensional_Line)

    Private _calculationService As ICalculationService = Nothing
    Private _arragementService As IArrangementService = Nothing
    ''' <summary>
    ''' Set by the owning ArrangementPlan and applied at the end of CreateDimensionLines.
    ''' </summary>
    Private _OffSet As New PointF(0, 0)

    ''' <summary>
    ''' Only stored by its setter; the code shown here never reads it.
    ''' </summary>
    Private _dimensionLineInsertPointParallel As New PointF(0, 0)

    ''' <summary>
    ''' Supplies the corridors used by CreateDimensionLines, which uses it without a null check.
    ''' </summary>
    Private _studRailPositionService As IStudrailPositionService = Nothing

    Private m_withEventHandling As Boolean
#End Region

#Region "Constructor"
    Public Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As IApplicationService, ByVal withEventHandling As Boolean)
        MyBase.New(_Viewport, serviceContainer)

        m_withEventHandling = withEventHandling

        _calculationService = serviceContainer.GetService(Of ICalculationService)()

        If m_withEventHandling AndAlso Not _calculationService Is Nothing Then
            AddHandler _calculationService.Cleared, AddressOf calculationService_Cleared
            AddHandler _calculationService.Calculated, AddressOf calculationService_Calculated
        End If

        _arragementService = serviceContainer.GetService(Of IArrangementService)()

        If m_withEventHandling AndAlso Not _arragementService Is Nothing Then
            AddHandler _arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
        End If

        _studRailPositionService = serviceContainer.GetService(Of IStudrailPositionService)()
    End Sub

    Public Overloads Sub Dispose()
        If m_withEventHandling AndAlso Not _calculationService Is Nothing Then
            RemoveHandler _calculationService.Calculated, AddressOf calculationService_Calculated
            RemoveHandler _calculationService.Cleared, AddressOf calculationService_Cleared
        End If

        If m_withEventHandling AndAlso Not _arragementService Is Nothing Then
            RemoveHandler _arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
        End If
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property DimensionLines() As List(Of vp_Dimensional_Line)
        Get
            Return _dimLines
        End Get
    End Property

    Public Property OffSet() As PointF
        Get
            Return _OffSet
        End Get
        Set(ByVal value As PointF)
            _OffSet = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or set insert point of first dimension line parallel to the outside.
    ''' </summary>
    ''' <value>Insert point of first dimension line parallel tho the outside.</value>
    ''' <returns>Returns the insert point of first dimension line parallel tho the outside.</returns>
    ''' <remarks>Property DimensionLineInsertPointParallel</remarks>
    Public WriteOnly Property DimensionLineInsertPointParallel() As PointF
        Set(ByVal value As PointF)
            _dimensionLineInsertPointParallel = value
        End Set
    End Property

#End Region

#Region "Events"
    Private Sub calculationService_Cleared(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Clear()
    End Sub

    Private Sub calculationService_Calculated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Nothing to do!
    End Sub

    Private Sub arragementService_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' Any of the three rail changes can move points along a corridor, so all lines are
            ' rebuilt and the view is repainted.
            Case "DragDropStudRail", "InsertStudRail", "RemoveStudRail"
                Me.CreateDimensionLines()
                Me.Viewport.Refresh()
        End Select
    End Sub
#End Region

#Region "Clear"
    Public Overrides Sub Clear()
        MyBase.Clear()
        Me._dimLines.Clear()
    End Sub
#End Region

#Region "Create Dimension Lines"
    ''' <summary>
    ''' Friend, so ArrangementPlan can call it during its own rebuild. Starts from Clear, so
    ''' repeated calls never stack old lines.
    ''' </summary>
    Friend Sub CreateDimensionLines()
        Me.Clear()

        If Not _arragementService Is Nothing AndAlso Not _arragementService.StudRailList Is Nothing Then
            For Each axe As ICorridor In _studRailPositionService.MotionCorridors.CorridorList
                Dim points As New List(Of PointD)
                Dim beltWidth As Double = 0
                Dim corridorPoints As New List(Of PointD)
                Dim dimensionDirection As PointSorter.eDirection = PointSorter.eDirection.bottomToTop

                If _arragementService.StudRailList.Count > 0 Then
                    ' The band width comes from the first element of the first rail and is used
                    ' for every corridor. A strip width of 200 gives a band reaching 100 to each
                    ' side of the axis.
                    beltWidth = _arragementService.StudRailList(0).Elements(0).StripWidth
                    ' Platten neben der Transportbahn ermitteln
                    corridorPoints = SellaVia.Math.Geo.GetPointsLineAround(axe.StartVec.ToPointD(), axe.EndVec.ToPointD(), beltWidth / 2, beltWidth / 2)

                    For Each element As IStudRail In _arragementService.StudRailList
                        ' Only rails whose insert point falls inside the band around this corridor
                        ' are dimensioned against it.
                        If SellaVia.Math.Geo.PointInPolygon(corridorPoints, element.InsertPoint.ToPointD()) Then
                            points.Add(element.InsertPoint.ToPointD())
                        End If
                    Next

                    dimensionDirection = GetDirection(axe)
                    ' The corridor ends are added so the chain of dimensions runs from one end of
                    ' the corridor to the other.
                    points.Add(axe.StartVec.ToPointD())
                    points.Add(axe.EndVec.ToPointD())

                    ' Sorting along the corridor's direction puts neighbours next to each other,
                    ' so consecutive pairs give the gaps between them.
                    points.Sort(New PointSorter(dimensionDirection))

                    ' Shifts the points sideways by the rail length so the chain sits beside the
                    ' rails instead of on their insert points.
                    AddLengthDistance(dimensionDirection, points)

                    For Each p As PointD In points
                        Dim nextP As New PointD()
                        ' The last point has no successor, so n sorted points give n-1 lines. Two
                        ' rails plus both corridor ends, for example, give four lines.
                        If points.IndexOf(p) >= points.Count - 1 Then Exit For

                        nextP = points(points.IndexOf(p) + 1)

                        CreateDimensionLine(New vp_Point(p.X, p.Y), New vp_Point(nextP.X, nextP.Y))
                    Next
                End If
            Next

            ' Runs after all corridors are processed, and also when the rail list is empty and no
            ' lines were made.
            Me.Move(_OffSet.X, _OffSet.Y)
        End If
    End Sub

    ''' <summary>
    ''' Creates one dimension line between two points, colours it and records it in _dimLines.
    ''' </summary>
    Private Sub CreateDimensionLine(ByVal pointA As vp_Point, ByVal pointB As vp_Point)
        Dim dimensionLine As vp_Dimensional_Line

        dimensionLine = New vp_Dimensional_Line(Viewport)

        Dim _colorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()
        If Not ReferenceEquals(_colorProxyController, Nothing) Then
            dimensionLine.LineColor = _colorProxyController.DimensionLineColor
            ' The binding makes later changes to the dimension line colour reach this line; the
            ' assignment above sets the initial colour.
            m_bindings.AddOneWay(Function() _colorProxyController.DimensionLineColor, Function() dimensionLine.LineColor)
        End If

        Me.Add(dimensionLine)

        ' Coordinates are divided by 10 before being passed on. A point at (1200, 300) is placed
        ' at (120, 30). The label text is empty.
        dimensionLine.SetValue(pointA.X / 10, pointA.Y / 10, pointB.X / 10, pointB.Y / 10, "")
        _dimLines.Add(dimensionLine)

    End Sub

    ''' <summary>
    ''' Gets the direction the corridor lies in.
    ''' </summary>
    ''' <param name="motionCorridor">The corridor that must return the direction it lies in.</param>
    ''' <returns>The direction point are to sort.</returns>
    ''' <remarks>Method GetDirection</remarks>
    Private Function GetDirection(ByVal motionCorridor As ICorridor) As PointSorter.eDirection
        ' Tests the X signs first: both ends with X greater than 0 means bottomToTop, and both
        ' less than 0 means topToBottom. Only then are the Y signs tested. A corridor from (50,
        ' -400) to (50, 400) is bottomToTop.
        If motionCorridor.StartVec.X > 0 And motionCorridor.EndVec.X > 0 Then
            'GetPlan - BtoT
            Return PointSorter.eDirection.bottomToTop
        ElseIf motionCorridor.StartVec.X < 0 And motionCorridor.EndVec.X < 0 Then
            'GetPlan - TtoB
            Return PointSorter.eDirection.topToBottom
        ElseIf motionCorridor.StartVec.Y > 0 And motionCorridor.EndVec.Y > 0 Then
            'GetPlan - RtoL
            Return PointSorter.eDirection.rightToLeft
        ElseIf motionCorridor.StartVec.Y < 0 And motionCorridor.EndVec.Y < 0 Then
            'GetPlan - LtoR 
            Return PointSorter.eDirection.leftToRight
        End If
    End Function

    ''' <summary>
    ''' Moves each point by the first rail's length, on the side that matches the direction: +X for
    ''' bottomToTop, -X for topToBottom, +Y for rightToLeft, -Y for leftToRight.
    ''' </summary>
    Private Sub AddLengthDistance(ByVal direction As PointSorter.eDirection, ByRef dimensionPoints As List(Of PointD))
        Dim stripLength As Double = _arragementService.StudRailList(0).Length()

        Select Case direction
            Case PointSorter.eDirection.bottomToTop
                For Each pD As PointD In dimensionPoints
                    pD.X += stripLength
                Next

            Case PointSorter.eDirection.rightToLeft
                For Each pD As PointD In dimensionPoints
                    pD.Y += stripLength
                Next

            Case PointSorter.eDirection.topToBottom
                For Each pD As PointD In dimensionPoints
                    pD.X -= stripLength
                Next

            Case PointSorter.eDirection.leftToRight
                For Each pD As PointD In dimensionPoints
                    pD.Y -= stripLength
                Next

        End Select
    End Sub

#End Region

End Class
