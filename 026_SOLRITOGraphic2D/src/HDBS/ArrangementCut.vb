' Builds a cross-section drawing of a stud-rail arrangement. For each rail in the arrangement
' service's list it adds a StudRailCut child and mirrors the rails that point at 180 degrees. It
' then adds dimension lines between rails, and from the slab-part edges to the rails or to the
' outermost anchors. Init must supply the position before CreateArrangement runs, because the
' position's anchor alignment decides which dimension lines are drawn. With event handling on, the
' drawing rebuilds after a calculation or a rail insert/remove and empties on Cleared. Model
' coordinates are ten times drawing coordinates: model values are divided by 10 before drawing,
' and drawing values are multiplied by 10 before being compared with model values.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Contracts.HDBS
Imports SellaVia.Math
Imports SellaVia.ViewGraphic

Namespace HDBS
	Public Class ArrangementCut
		Inherits AbstractBindingPartPicture

		Public Shared ReadOnly measurementUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) = SellaVia.Measurement.Linear.cm

		Private _position As IPositionHDBS
		Private _calculationService As ICalculationService
		Private _arragementService As IArrangementService = Nothing
		''' <summary>
		''' Passed unchanged to every StudRailCut; nothing here moves it from the origin.
		''' </summary>
		Private _offSet As New PointF(0.0F, 0.0F)
		''' <summary>
		''' Only its Y is read, as the vertical placement of the edge dimension lines; it stays (0,
		''' 0) until the setter is called.
		''' </summary>
		Private _dimensionLineInsertPoint As New PointF(0.0F, 0.0F)
		''' <summary>
		''' Dispose checks the same flag, so it removes exactly the handlers the constructor added.
		''' </summary>
		Private m_withEventHandling As Boolean

		''' <summary>
		''' A service missing from the container leaves its field Nothing, and no handler is
		''' attached for it.
		''' </summary>
		Sub New(ByVal _Viewport As vp_Viewport, ByVal serviceContainer As IApplicationService, ByVal withEventHandling As Boolean)
			MyBase.New(_Viewport, serviceContainer)

			m_withEventHandling = withEventHandling
			_calculationService = serviceContainer.GetService(Of ICalculationService)
			If m_withEventHandling AndAlso _calculationService IsNot Nothing Then
				AddHandler _calculationService.Calculated, AddressOf calculated
				AddHandler _calculationService.Cleared, AddressOf cleared
			End If

			_arragementService = serviceContainer.GetService(Of IArrangementService)
			If m_withEventHandling AndAlso _arragementService IsNot Nothing Then
				' DirectCast throws if the arrangement service does not implement
				' INotifyPropertyChanged.
				AddHandler DirectCast(_arragementService, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf arragementService_PropertyChanged
			End If
		End Sub

		''' <summary>
		''' Detaches the service handlers so a discarded instance stops rebuilding on service
		''' events; it does not remove the child graphics.
		''' </summary>
		Public Sub Dispose()
			If m_withEventHandling AndAlso _calculationService IsNot Nothing Then
				RemoveHandler _calculationService.Calculated, AddressOf calculated
				RemoveHandler _calculationService.Cleared, AddressOf cleared
			End If
			If m_withEventHandling AndAlso _arragementService IsNot Nothing Then
				RemoveHandler DirectCast(_arragementService, System.ComponentModel.INotifyPropertyChanged).PropertyChanged, AddressOf arragementService_PropertyChanged
			End If
		End Sub

		Public WriteOnly Property DimensionLineInsertPoint As System.Drawing.PointF
			Set(ByVal value As System.Drawing.PointF)
				_dimensionLineInsertPoint = value
			End Set
		End Property

		''' <summary>
		''' Must be called before CreateArrangement, which reads _position for every rail and every
		''' alignment check.
		''' </summary>
		Public Sub Init(ByVal position As IPositionHDBS)
			_position = position
		End Sub

		''' <summary>
		''' Always clears first, so a missing service or rail list leaves an empty drawing and Reset
		''' is not reached.
		''' </summary>
		Public Sub CreateArrangement()
			Clear()

			If _arragementService IsNot Nothing AndAlso _arragementService.StudRailList IsNot Nothing Then
				Dim placing As ElementPlacing = _arragementService.StudRailList.Placing
				' Each cut receives this flag and draws according to the list's placing.
				Dim inside As Boolean = placing.Equals(ElementPlacing.Inside)

				Dim studrailList As IRailList = _arragementService.StudRailList
				If studrailList Is Nothing Then
					Reset()
					Exit Sub
				End If

				Dim dimensionPointsRight As New List(Of PointD)
				Dim dimensionPointsLeft As New List(Of PointD)

				For Each studrail As IStudRail In studrailList
					Dim studrailCut As New StudRailCut(Me.Viewport, studrail, _offSet, inside, ServiceContainer)
					Add(studrailCut)
					studrailCut.Init(_position)

					' A rail counts as pointing at 180 degrees within 0.01 degrees; its cut gets
					' Mirror with its insert X in drawing units and 90.
					If Math.Abs(studrail.Direction.Angle - 180) < 0.01 Then
						studrailCut.Mirror(New vp_Point(studrail.InsertPoint.X / 10, 0.0), 90)
					End If

					If _position.AnchorConfig.Alignment.Equals(EAnchorAlignment.Parallel) Then

						' Bounds are read after Init and mirroring, so they reflect the drawn
						' position. The cut's centre X decides the side: Bounds X=12 and Width=4
						' give (14, 0) in the right list, and a negative X sends a cut to the left
						' even if it straddles zero.
						If studrailCut.Bounds.X >= 0 Then
							dimensionPointsRight.Add(New PointD(studrailCut.Bounds.X + studrailCut.Bounds.Width / 2, 0))
						Else
							dimensionPointsLeft.Add(New PointD(studrailCut.Bounds.X + studrailCut.Bounds.Width / 2, 0))
						End If
					End If
				Next

				If _position.AnchorConfig.Alignment.Equals(EAnchorAlignment.Parallel) Then
					CreateDimensionLines(dimensionPointsRight, dimensionPointsLeft)
				End If

				' These two rows of edge dimensions are drawn for every alignment, after all rail
				' cuts exist.
				CreateSupportToStudRailDimensionLines()
				CreateDimensionLinesAnchorArea()

				Reset()
			End If

		End Sub

		''' <summary>
		''' Sorts each side with PointSorter and joins consecutive points, so n points give n-1
		''' lines and 0 or 1 points give none. Left and right points are never joined across zero,
		''' and the points are already in drawing units, so no scaling is applied.
		''' </summary>
		Private Sub CreateDimensionLines(ByRef dimensionPointsRight As System.Collections.Generic.List(Of SellaVia.Math.PointD), dimensionPointsLeft As System.Collections.Generic.List(Of SellaVia.Math.PointD))
			dimensionPointsRight.Sort(New PointSorter)
			dimensionPointsLeft.Sort(New PointSorter)

			Dim provider As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()

			For i As Integer = 0 To dimensionPointsLeft.Count - 1
				Dim point As PointD = dimensionPointsLeft(i)
				Dim point2 As New PointD
				' The last point only ends the previous segment.
				If i >= dimensionPointsLeft.Count - 1 Then Exit For
				point2 = dimensionPointsLeft(i + 1)

				Dim dimensionLine As New vp_Dimensional_Line(Me.Viewport)
				If provider IsNot Nothing Then
					dimensionLine.LineColor = provider.DimensionLineColor
					' The direct assignment sets the colour at once; the one-way binding keeps it
					' following later changes of the provider's colour.
					m_bindings.AddOneWay(Function() provider.DimensionLineColor, Function() dimensionLine.LineColor, Nothing)
				End If
				Add(dimensionLine)
				dimensionLine.SetValue(point.X, point.Y, point2.X, point2.Y, "")
			Next

			For i As Integer = 0 To dimensionPointsRight.Count - 1
				Dim point As PointD = dimensionPointsRight(i)
				Dim point2 As New PointD
				If i >= dimensionPointsRight.Count - 1 Then Exit For
				point2 = dimensionPointsRight(i + 1)

				Dim dimensionLine As New vp_Dimensional_Line(Me.Viewport)
				If provider IsNot Nothing Then
					dimensionLine.LineColor = provider.DimensionLineColor
					m_bindings.AddOneWay(Function() provider.DimensionLineColor, Function() dimensionLine.LineColor, Nothing)
				End If
				Add(dimensionLine)
				dimensionLine.SetValue(point.X, point.Y, point2.X, point2.Y, "")
			Next
		End Sub

		''' <summary>
		''' This line object is never added to the drawing; only its Height is used. It drops this
		''' row one line height below the row of CreateSupportToStudRailDimensionLines, so the two
		''' rows do not overlap. For example, Y=5 and Height=1.5 give a model Y of 35.
		''' </summary>
		Private Sub CreateDimensionLinesAnchorArea()
			Dim slabPartsLength As Double = Nothing
			Dim stepLenght As Double = Nothing
			Dim partsLength As Double = Nothing
			' Fills the three ByRef values; only partsLength is used, as the slab-part width
			' centred on zero.
			SlabHelper.GetSlabPartsLength(ServiceContainer, _position, slabPartsLength, stepLenght, partsLength)

			Dim provider As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()

			Dim dimensionLine As New vp_Dimensional_Line(Me.Viewport)
			If provider IsNot Nothing Then
				dimensionLine.LineColor = provider.DimensionLineColor
				m_bindings.AddOneWay(Function() provider.DimensionLineColor, Function() dimensionLine.LineColor, Nothing)
			End If

			If _position.AnchorConfig.Alignment.Equals(EAnchorAlignment.Parallel) Then
				Dim firstRightStudRail As IStudRail = GetOutmostStudRail()
				Dim firstLeftStudRail As IStudRail = GetOutmostStudRail(True)

				If firstRightStudRail IsNot Nothing Then
					CreateDimensionLine(New PointD(partsLength / 2 * 10, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10), New PointD(firstRightStudRail.InsertPoint.X, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10))
				End If

				If firstLeftStudRail IsNot Nothing Then
					CreateDimensionLine(New PointD(firstLeftStudRail.InsertPoint.X, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10), New PointD(-partsLength / 2 * 10, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10))
				End If
			Else
				Dim firstLeftAnchorX As Double = GetOutmostAnchorX(True)
				Dim firstRightAnchorX As Double = GetOutmostAnchorX()

				' A result of 0 means no rail or element exists on that side, so no line is drawn;
				' an anchor end exactly at X=0 would be skipped the same way.
				If firstRightAnchorX <> 0 Then
					CreateDimensionLine(New PointD(partsLength / 2 * 10, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10), New PointD(firstRightAnchorX, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10))
				End If
				If firstLeftAnchorX <> 0 Then
					CreateDimensionLine(New PointD(firstLeftAnchorX, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10), New PointD(-partsLength / 2 * 10, (_dimensionLineInsertPoint.Y - dimensionLine.Height) * 10))
				End If
			End If
		End Sub

		''' <summary>
		''' Draws, on each side, a line from the slab-part edge at ±partsLength/2 (scaled to model
		''' units) to the nearest rail's insert point. In plumb alignment that rail is the first one
		''' with an angle of exactly 0 (right) or 180 (left). Otherwise it is the rail closest to
		''' zero on each side, and a rail at exactly X=0 belongs to neither side.
		''' </summary>
		Private Sub CreateSupportToStudRailDimensionLines()
			Dim slabPartsLength As Double = Nothing
			Dim stepLenght As Double = Nothing
			Dim partsLength As Double = Nothing
			SlabHelper.GetSlabPartsLength(ServiceContainer, _position, slabPartsLength, stepLenght, partsLength)

			Dim firstRightStudRail As IStudRail = Nothing
			Dim firstLeftStudRail As IStudRail = Nothing
			If _position.AnchorConfig.Alignment.Equals(EAnchorAlignment.Plumb) Then
				' Exact equality here, unlike the 0.01 tolerance used for mirroring.
				firstRightStudRail = _arragementService.StudRailList.Where(Function(d) d.Direction.Angle.Equals(0.0)).FirstOrDefault
				firstLeftStudRail = _arragementService.StudRailList.Where(Function(d) d.Direction.Angle.Equals(180.0)).FirstOrDefault

				If firstRightStudRail IsNot Nothing Then
					Dim sPoint As New PointD(partsLength / 2 * 10, _dimensionLineInsertPoint.Y * 10)
					Dim ePoint As New PointD(firstRightStudRail.InsertPoint.X, _dimensionLineInsertPoint.Y * 10)
					' Orders the points so the line starts at the smaller X: partsLength 30 gives
					' an edge at 150, so a rail at 180 gives 150→180 and a rail at 120 gives
					' 120→150. IIf returns Object, which is converted back to PointD.
					CreateDimensionLine(IIf(sPoint.X < ePoint.X, sPoint, ePoint), IIf(sPoint.X < ePoint.X, ePoint, sPoint))
				End If

				If firstLeftStudRail IsNot Nothing Then
					Dim sPoint As New PointD(-partsLength / 2 * 10, _dimensionLineInsertPoint.Y * 10)
					Dim ePoint As New PointD(firstLeftStudRail.InsertPoint.X, _dimensionLineInsertPoint.Y * 10)
					CreateDimensionLine(IIf(sPoint.X < ePoint.X, sPoint, ePoint), IIf(sPoint.X < ePoint.X, ePoint, sPoint))
				End If
			Else
				Dim studRails As IEnumerable(Of IStudRail) = _arragementService.StudRailList.Where(Function(i) i.InsertPoint.X > 0)
				If studRails.Count > 0 Then
					' Min is recomputed for each rail tested, and the first rail matching the
					' smallest positive X wins.
					firstRightStudRail = _arragementService.StudRailList.Where(Function(d) d.InsertPoint.X = studRails.Min(Function(m) m.InsertPoint.X)).FirstOrDefault
				End If

				studRails = _arragementService.StudRailList.Where(Function(i) i.InsertPoint.X < 0)
				If studRails.Count > 0 Then
					firstLeftStudRail = _arragementService.StudRailList.Where(Function(d) d.InsertPoint.X = studRails.Max(Function(m) m.InsertPoint.X)).FirstOrDefault
				End If

				If firstRightStudRail IsNot Nothing Then
					Dim sPoint As New PointD(partsLength / 2 * 10, _dimensionLineInsertPoint.Y * 10)
					Dim ePoint As New PointD(firstRightStudRail.InsertPoint.X, _dimensionLineInsertPoint.Y * 10)
					CreateDimensionLine(IIf(sPoint.X < ePoint.X, sPoint, ePoint), IIf(sPoint.X < ePoint.X, ePoint, sPoint))
				End If

				If firstLeftStudRail IsNot Nothing Then
					Dim sPoint As New PointD(-partsLength / 2 * 10, _dimensionLineInsertPoint.Y * 10)
					Dim ePoint As New PointD(firstLeftStudRail.InsertPoint.X, _dimensionLineInsertPoint.Y * 10)
					CreateDimensionLine(IIf(sPoint.X < ePoint.X, sPoint, ePoint), IIf(sPoint.X < ePoint.X, ePoint, sPoint))
				End If
			End If
		End Sub

		''' <summary>
		''' On the right it considers rails with X &gt;= 0 and keeps the largest X. On the left it
		''' considers X &lt; 0 and keeps the most negative X. On ties the first rail met wins, and
		''' it returns Nothing when no rail lies on that side.
		''' </summary>
		Private Function GetOutmostStudRail(Optional ByVal leftSide As Boolean = False) As IStudRail
			Dim leftStudRail As IStudRail = Nothing
			Dim rightStudRail As IStudRail = Nothing
			For Each studRail As IStudRail In _arragementService.StudRailList
				If Not leftSide Then
					If studRail.InsertPoint.X >= 0 Then
						If rightStudRail Is Nothing Then rightStudRail = studRail
						If studRail.InsertPoint.X > rightStudRail.InsertPoint.X Then rightStudRail = studRail
					End If
				Else
					If studRail.InsertPoint.X < 0 Then
						If leftStudRail Is Nothing Then leftStudRail = studRail
						If studRail.InsertPoint.X < leftStudRail.InsertPoint.X Then leftStudRail = studRail
					End If

				End If
			Next

			Return IIf(leftSide, leftStudRail, rightStudRail)
		End Function

		''' <summary>
		''' Takes the outermost rail on the side and, within it, the element farthest from the
		''' insert point, then adds the sum of that element's anchor distances outward. For example,
		''' a right rail at 400 with a farthest element at 250 and anchors of 50 and 30 gives 730,
		''' while a left rail at -400 gives -730.
		''' </summary>
		Private Function GetOutmostAnchorX(Optional ByVal leftSide As Boolean = False) As Double
			Dim res As Double
			Dim anchorDistance As Double = 0
			Dim firstLeftStudRailElement As IStudRailElement = Nothing
			Dim firstRightStudRailElement As IStudRailElement = Nothing
			Dim leftStudRail As IStudRail = GetOutmostStudRail(True)
			Dim rightStudRail As IStudRail = GetOutmostStudRail()

			If Not leftSide Then
				If rightStudRail IsNot Nothing Then
					For Each element In rightStudRail.Elements
						If firstRightStudRailElement Is Nothing Then firstRightStudRailElement = element
						If element.DistanceToInsertPoint > firstRightStudRailElement.DistanceToInsertPoint Then firstRightStudRailElement = element
					Next

					If firstRightStudRailElement IsNot Nothing Then
						For Each anchor In firstRightStudRailElement.Anchors
							anchorDistance = anchorDistance + anchor.Distance
						Next
					End If
				End If
			Else
				If leftStudRail IsNot Nothing Then
					For Each element In leftStudRail.Elements
						If firstLeftStudRailElement Is Nothing Then firstLeftStudRailElement = element
						If element.DistanceToInsertPoint > firstLeftStudRailElement.DistanceToInsertPoint Then firstLeftStudRailElement = element
					Next

					If firstLeftStudRailElement IsNot Nothing Then
						For Each anchor In firstLeftStudRailElement.Anchors
							anchorDistance = anchorDistance + anchor.Distance
						Next
					End If
				End If
			End If
			If (leftSide And leftStudRail IsNot Nothing And firstLeftStudRailElement IsNot Nothing) Then
				res = leftStudRail.InsertPoint.X - firstLeftStudRailElement.DistanceToInsertPoint - anchorDistance
			ElseIf (Not leftSide And rightStudRail IsNot Nothing And firstRightStudRailElement IsNot Nothing) Then
				res = rightStudRail.InsertPoint.X + firstRightStudRailElement.DistanceToInsertPoint + anchorDistance
			Else
				' Nothing for a Double is 0, which callers read as no anchor end.
				res = Nothing
			End If

			Return res
		End Function

		''' <summary>
		''' Takes model coordinates and divides them by 10 into drawing units.
		''' </summary>
		Private Sub CreateDimensionLine(ByVal pointA As PointD, ByVal pointB As PointD)
			Dim dimensionLine As New vp_Dimensional_Line(Me.Viewport)
			Dim provider As ColorProxyController = m_serviceProvider.GetService(Of ColorProxyController)()

			If provider IsNot Nothing Then
				dimensionLine.LineColor = provider.DimensionLineColor
				m_bindings.AddOneWay(Function() provider.DimensionLineColor, Function() dimensionLine.LineColor, Nothing)
			End If
			Add(dimensionLine)
			dimensionLine.SetValue(pointA.X / 10, pointA.Y / 10, pointB.X / 10, pointB.Y / 10, "")
		End Sub

		''' <summary>
		''' Rebuilds without refreshing the viewport, unlike the property-change handler.
		''' </summary>
		Private Sub calculated(ByVal sender As Object, ByVal e As EventArgs)
			CreateArrangement()
		End Sub

		Private Sub cleared(ByVal sender As Object, ByVal e As EventArgs)
			Clear()
		End Sub

		''' <summary>
		''' Only rail insertions and removals trigger a rebuild and repaint; other property changes
		''' are ignored.
		''' </summary>
		Private Sub arragementService_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case "RemoveStudRail", "InsertStudRail"
					CreateArrangement()
					Viewport.Refresh()
			End Select
		End Sub
	End Class
End Namespace
