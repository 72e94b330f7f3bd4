' Builds plan-view dimension chains along the outer stud rails: CreateDimensionLines reads the
' stud rails from the arrangement service, collects measuring points for two sides, sorts each
' side, and joins each pair of neighbouring points with a vp_Dimensional_Line. Init must supply
' the position before any rebuild, because the slab lengths, the anchor alignment and the slab
' width option all come from it. When event handling is on, the constructor subscribes to the
' arrangement service so that inserting, removing or dragging a rail rebuilds the lines. Dispose
' removes that handler. Every rebuild clears the earlier lines first, then shifts the new ones by
' OffSet.
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Namespace HDBS
    Public Class StudRailDimensionPlan
        Inherits AbstractBindingPartPicture
        Sub New(_Viewport As vp_Viewport, serviceContainer As Contracts.IApplicationService, withEventHandling As Boolean)
            MyBase.New(_Viewport, serviceContainer)
            Me.m_withEventHandling = withEventHandling
            _arragementService = serviceContainer.GetService(Of Contracts.IArrangementService)()
            ' Subscribes only when event handling was requested and the service was found. Dispose
            ' checks the same two conditions, so the handler it removes is always one that was
            ' added here.
            If Me.m_withEventHandling AndAlso _arragementService IsNot Nothing Then
                AddHandler _arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
            End If
            _measurementService = serviceContainer.GetService(Of Project.AppMeasureUnit)()
        End Sub
        Sub Dispose()
            If Me.m_withEventHandling AndAlso _arragementService IsNot Nothing Then
                RemoveHandler _arragementService.PropertyChanged, AddressOf arragementService_PropertyChanged
            End If
        End Sub
        ''' <summary>
        ''' Holds the lines from the latest CreateDimensionLines. It is emptied by Clear and
        ''' refilled in the same order the lines are created.
        ''' </summary>
        Public ReadOnly Property DimensionLines() As List(Of vp_Dimensional_Line)
            Get
                Return _dimLines
            End Get
        End Property
        Dim _dimLines As New List(Of vp_Dimensional_Line)
        Dim _arragementService As Contracts.IArrangementService = Nothing
        Dim _offSet As New PointF(0.0F, 0.0F)
        Dim _serviceContainer As Contracts.IApplicationService = Nothing
        Dim _position As Contracts.HDBS.IPositionHDBS
        Dim _measurementService As Contracts.IMeasurementService = Nothing
        Dim m_withEventHandling As Boolean

        ''' <summary>
        ''' Applied by Move at the end of each rebuild, so a new value takes effect only at the next
        ''' CreateDimensionLines.
        ''' </summary>
        Public Property OffSet() As PointF
            Get
                Return _offSet
            End Get
            Set(ByVal value As PointF)
                _offSet = value
            End Set
        End Property
        Sub Init(position As Contracts.HDBS.IPositionHDBS)
            _position = position
        End Sub
        ''' <summary>
        ''' The changed property name is not used, so any Modify call rebuilds every line.
        ''' </summary>
        Public Sub Modify(changedProperty As String)
            CreateDimensionLines()
        End Sub
        Private Sub arragementService_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            ' Only these three rail changes trigger a rebuild and a viewport refresh; other
            ' property changes leave the drawing as it is.
            Select Case e.PropertyName
                Case "DragDropStudRail", "InsertStudRail", "RemoveStudRail"
                    CreateDimensionLines()
                    Me.Viewport.Refresh()
            End Select
        End Sub
        Public Overrides Sub Clear()
            MyBase.Clear()
            _dimLines.Clear()
        End Sub
        Friend Sub CreateDimensionLines()
            ' Clearing first stops a rebuild from stacking new lines on top of the previous set.
            Clear()
            If _arragementService IsNot Nothing Then
                If _arragementService.StudRailList IsNot Nothing Then
                    Dim leftX As Double, centerX As Double, rightX As Double
                    Dim leftPoints As New List(Of SellaVia.Math.PointD)
                    Dim rightPoints As New List(Of SellaVia.Math.PointD)

                    ' Fills leftX, centerX and rightX by reference. They are multiplied by 10
                    ' below to match the point coordinates, which CreateDimensionLine divides by
                    ' 10 again.
                    Call SlabHelper.GetSlabPartsLength(ServiceContainer, _position, leftX, centerX, rightX)
                    Dim results = TryCast(TryCast(_position, Project.HDBPosition).Results, Contracts.IResultHDBS)
                    Select Case _position.AnchorConfig.Alignment
                        Case Contracts.HDBS.EAnchorAlignment.Plumb
                            ' In plumb alignment, the insert point of every rail is measured.
                            ' Rails with X at or above zero go into leftPoints, shifted by
                            ' centerX*10 plus a fixed 214; the others go into rightPoints, shifted
                            ' by -leftX*10.
                            For Each _studRail As Contracts.IStudRail In _arragementService.StudRailList
                                If _studRail.InsertPoint.X >= 0 Then
                                    leftPoints.Add(New SellaVia.Math.PointD(_studRail.InsertPoint.X + centerX * 10 + 214, _studRail.InsertPoint.Y))
                                Else
                                    rightPoints.Add(New SellaVia.Math.PointD(_studRail.InsertPoint.X - leftX * 10, _studRail.InsertPoint.Y))
                                End If
                            Next
                            rightPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.topToBottom))
                            leftPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.bottomToTop))

                        Case Else
                            ' In other alignments, only the outermost rail on each side is
                            ' measured, one point per anchor, at a fixed X for that side.
                            Dim outerstStudRailleft = GetOutmostStudRail(True)
                            Dim outerstStudrailRight = GetOutmostStudRail()
                            If outerstStudrailRight IsNot Nothing Then
                                For Each _stud In outerstStudrailRight.Elements
                                    Dim addStud As Double = 0.0
                                    For Each _anchor In _stud.Anchors
                                        ' Y accumulates along the rail. For a stud with
                                        ' DistanceToInsertPoint 0 and anchors at distances 50 and
                                        ' 100 on a rail inserted at Y 0, the points are
                                        ' 0+0+0+50=50 and then 0+0+50+100=150.
                                        leftPoints.Add(New SellaVia.Math.PointD(centerX * 10 + rightX * 10 + 150, outerstStudrailRight.InsertPoint.Y + _stud.DistanceToInsertPoint + addStud + _anchor.Distance))
                                        addStud += _anchor.Distance
                                    Next
                                Next
                            End If
                            If outerstStudRailleft IsNot Nothing Then
                                For Each _stud In outerstStudRailleft.Elements
                                    Dim addStud As Double = 0.0
                                    For Each _anchor In _stud.Anchors
                                        rightPoints.Add(New SellaVia.Math.PointD(-leftX * 10, outerstStudRailleft.InsertPoint.Y + _stud.DistanceToInsertPoint + addStud + _anchor.Distance))
                                        addStud += _anchor.Distance
                                    Next
                                Next
                            End If
                            rightPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.topToBottom))
                            leftPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.bottomToTop))
                    End Select
                    ' For a trapezoidal slab, each side gains two extra points, one converted sb
                    ' before its first point and one after its last point, so the chain also
                    ' measures those end distances.
                    If _position.Geometry.Slab.SlabWidthOption.Equals(Contracts.ESlabWidthOption.Trapez) And results IsNot Nothing Then
                        If leftPoints.Count > 0 Then
                            leftPoints.Add(New SellaVia.Math.PointD(leftPoints(0).X, leftPoints(0).Y - MeasurementConverter(results.Right.sb)))
                            ' The list is sorted again after each insertion, so that index 0 and
                            ' the last index refer to the ends of the current order.
                            leftPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.bottomToTop))
                            leftPoints.Add(New SellaVia.Math.PointD(leftPoints(leftPoints.Count - 1).X, leftPoints(leftPoints.Count - 1).Y + MeasurementConverter(results.Right.sb)))
                            leftPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.bottomToTop))

                        End If
                        If rightPoints.Count > 0 Then
                            rightPoints.Add(New SellaVia.Math.PointD(rightPoints(0).X, rightPoints(0).Y + MeasurementConverter(results.Left.sb)))
                            rightPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.topToBottom))
                            rightPoints.Add(New SellaVia.Math.PointD(rightPoints(rightPoints.Count - 1).X, rightPoints(rightPoints.Count - 1).Y - MeasurementConverter(results.Left.sb)))
                            rightPoints.Sort(New Global.SOLRITO.Graphic2D.PointSorter(Global.SOLRITO.Graphic2D.PointSorter.eDirection.topToBottom))

                        End If
                    End If

                    ' Neighbouring points are joined, so n sorted points give n-1 lines. For
                    ' example, four points give three lines, and a single point gives none.
                    For i As Integer = 0 To leftPoints.Count - 1
                        Dim point As SellaVia.Math.PointD = leftPoints.Item(i)
                        Dim nextPoint As SellaVia.Math.PointD = Nothing
                        If i < (leftPoints.Count - 1) Then
                            nextPoint = leftPoints.Item(i + 1)
                            Call CreateDimensionLine(point, nextPoint)
                        End If

                    Next

                    For i As Integer = 0 To rightPoints.Count - 1
                        Dim point As SellaVia.Math.PointD = rightPoints.Item(i)
                        Dim nextPoint As SellaVia.Math.PointD = Nothing
                        If i < (rightPoints.Count - 1) Then
                            nextPoint = rightPoints.Item(i + 1)
                            Call CreateDimensionLine(point, nextPoint)

                        End If

                    Next
                    ' Shifts everything added during this rebuild by the current offset.
                    Move(_offSet.X, _offSet.Y)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Creates one dimension line between two points, with the coordinates divided by 10 and an
        ''' empty label text, and records it in DimensionLines.
        ''' </summary>
        Private Sub CreateDimensionLine(pointA As SellaVia.Math.PointD, pointB As SellaVia.Math.PointD)
            Dim _dimension As New vp_Dimensional_Line(Me.Viewport)
            Dim colorProxy As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()
            If colorProxy IsNot Nothing Then
                _dimension.LineColor = colorProxy.DimensionLineColor
                ' Sets the colour now and also registers a one-way binding from the proxy's
                ' DimensionLineColor to the line's LineColor. Without the proxy service, the line
                ' keeps its default colour.
                m_bindings.AddOneWay(Function() colorProxy.DimensionLineColor,
                                     Function() _dimension.LineColor)
            End If


            MyBase.Add(_dimension)
            _dimension.SetValue(pointA.X / 10, pointA.Y / 10, pointB.X / 10, pointB.Y / 10, String.Empty)
            _dimLines.Add(_dimension)
        End Sub
        ''' <summary>
        ''' Returns the rail with the largest X among those at X at or above zero, or, for the left
        ''' side, the rail with the smallest X among those below zero. On a tie, the first rail
        ''' found is kept, because the comparisons are strict. It returns Nothing when no rail lies
        ''' on the requested side. The caller must have checked that StudRailList exists.
        ''' </summary>
        Private Function GetOutmostStudRail(Optional ByVal leftSide As Boolean = False) As Contracts.IStudRail
            Dim _studRailLeft As Contracts.IStudRail = Nothing
            Dim _studRailRight As Contracts.IStudRail = Nothing

            For Each _studRail As Contracts.IStudRail In _arragementService.StudRailList
                If leftSide = False Then
                    If _studRail.InsertPoint.X >= 0 Then
                        If _studRailRight Is Nothing Then
                            _studRailRight = _studRail
                        End If
                        If _studRail.InsertPoint.X > _studRailRight.InsertPoint.X Then
                            _studRailRight = _studRail
                        End If
                    End If

                Else
                    If _studRail.InsertPoint.X < 0 Then
                        If _studRailLeft Is Nothing Then
                            _studRailLeft = _studRail
                        End If
                        If _studRail.InsertPoint.X < _studRailLeft.InsertPoint.X Then
                            _studRailLeft = _studRail
                        End If
                    End If
                End If

            Next

            Return IIf(leftSide, _studRailLeft, _studRailRight)

        End Function
        ''' <summary>
        ''' Converts a length from the measurement service's main linear unit to millimetres.
        ''' Despite the variable name, it returns the converted value and not a factor.
        ''' </summary>
        Private Function MeasurementConverter(value As Double) As Double
            Dim cnvFactor As Double = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(value, _measurementService.MainLinearUnit, Linear.mm)
            Return cnvFactor
        End Function
    End Class
End Namespace
