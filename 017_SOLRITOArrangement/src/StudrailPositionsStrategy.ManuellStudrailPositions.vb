' Builds candidate stud rail arrangements around a column for a fixed rail count (_fixedCount),
' choosing a layout routine by the position's unit case and adding each finished candidate list to
' the inherited _ListOfStudrailPositions. Rectangular columns get orthogonal candidates (corner
' diagonals plus rails spread along selected sides by length weighting) and radial candidates
' (rays from the centre cut against the rectangle); circular and elongated columns get rails on
' arcs or along a contour. Most builders start a trial count nTemp at _fixedCount, rebuild the
' list, drop positions rejected by the base class edge and opening checks, and raise nTemp until
' enough positions survive. The field newStudrailPositionList holds the list being built, and the
' EdgeSort delegates mirror and sort through that field, so a builder must assign it before a
' delegate runs. ColumnSideList is shared side state that SetColumnSides appends to and Clear
' empties at the start of each CreatePositions call.
Imports SellaVia.Math
Imports SOLRITO.Contracts
Imports SellaVia.Measurement

Public Class ManuelStudrailPositionsStrategy

	Inherits StudrailPositionsStrategySOLRITOBase

#Region "Variablen"
	''' <summary>
	''' List currently being filled; each builder assigns a new StudrailPositions here and registers
	''' it in _ListOfStudrailPositions before its loop, because the EdgeSort delegates and the
	''' shorter CreateDiagonals and CreateElementsOnSides overloads reach the list only through this
	''' field.
	''' </summary>
	Private newStudrailPositionList As StudrailPositions = Nothing
	''' <summary>
	''' Column sides that receive rails along their length; SetColumnSides appends to it, the
	''' distribution step reorders it with Sort and sets each ElementCount, and Clear empties it
	''' before each CreatePositions run.
	''' </summary>
	Private ColumnSideList As New List(Of ColumSide)
	''' <summary>
	''' Lower bound for the offset of the first and last rail from a side's ends in the optimized
	''' spacing of CreateElementsOnSides; side coordinates are built from dimensions read in mm.
	''' </summary>
	Private minEdgeDistance As Double = 50
#End Region

#Region "public"
	Public Sub New(ByVal serviceContainer As IApplicationService)
		MyBase.New(serviceContainer)
	End Sub

#End Region

#Region "private"

#Region "Create Manual Studrail Group -> to be overriten"
	''' <summary>
	''' GetBladeColumn runs before the case dispatch because several case methods test _BladeColumn
	''' to switch to their blade column layouts.
	''' </summary>
	Protected Overrides Sub CreatePositions()
		Clear()
		GetBladeColumn()
		Me.CreateManualStudrailPositions()
	End Sub
	''' <summary>
	''' Same order of steps as the parameterless overload, but the shear head's dimension A later
	''' replaces the column size in the rectangle helpers, making the layout square.
	''' </summary>
	Protected Overrides Sub CreatePositions(ByVal steelShearHead As ISSHProperties)
		Clear()
		GetBladeColumn()
		Me.CreateManualStudrailPositionsSteelShearHead(steelShearHead)
	End Sub
#End Region

	''' <summary>
	''' Only the side state is reset; candidate lists already in _ListOfStudrailPositions are left
	''' in place.
	''' </summary>
	Private Sub Clear()
		ColumnSideList.Clear()
	End Sub

#Region "selcet the right typ of gorup function"
	''' <summary>
	''' Post-processing callback run on newStudrailPositionList inside each rebuild, after the edge
	''' filter and before opening removal; the implementations mirror the layout to the actual
	''' free-edge side and sort it.
	''' </summary>
	Private Delegate Sub EdgeSortCase()

	''' <summary>
	''' Maps UnitCase 1 to 10 onto its layout routine; any other value creates no candidate list.
	''' </summary>
	Private Sub CreateManualStudrailPositions()
		Select Case _Position.Common.UnitCase
			Case 1
				CreateManualStudrailPositionsCase1()
			Case 2
				CreateManualStudrailPositionsCase2()
			Case 3
				CreateManualStudrailPositionsCase3()
			Case 4
				CreateManualStudrailPositionsCase4()
			Case 5
				CreateManualStudrailPositionsCase5()
			Case 6
				CreateManualStudrailPositionsCase6()
			Case 7
				CreateManualStudrailPositionsCase7()
			Case 8
				CreateManualStudrailPositionsCase8()
			Case 9
				CreateManualStudrailPositionsCase9()
			Case 10
				CreateManualStudrailPositionsCase10()
		End Select
	End Sub

#End Region

#End Region

#Region "018 29.07.2014 maxStudrailDistance"
	''' <summary>
	''' Radial candidate without a steel shear head.
	''' </summary>
	Private Sub CreateCircleManualStudrailPositionsRectangleColumn(ByVal startAngle As Double, ByVal deltaAngle As Double, ByVal EdgeSort As EdgeSortCase)
		CreateCircleManualStudrailPositionsRectangleColumn(startAngle, deltaAngle, EdgeSort, Nothing)
	End Sub

	''' <summary>
	''' Casts nTemp rays from the column centre and puts one rail where each ray leaves the
	''' rectangle, pointing along the ray; rebuilds with more rays until at least _fixedCount
	''' positions survive the filters, then trims the surplus from the end.
	''' </summary>
	Private Sub CreateCircleManualStudrailPositionsRectangleColumn(ByVal startAngle As Double, ByVal deltaAngle As Double, ByVal EdgeSort As EdgeSortCase, ByVal steelShearHead As ISSHProperties)
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		' UnitCase 8 and a shear head both force a square outline; the shear head also replaces
		' the side length with its A value.
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		If steelShearHead IsNot Nothing Then
			a = steelShearHead.A.Value(Linear.mm)
			b = a
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2
		Dim d As Double = deltaAngle
		Dim p1 As New PointD()
		Dim p2 As New PointD()
		Dim pIs As PointD = Nothing
		Dim q As New PointD()

		' The candidate is named "M" followed by the target count and is registered before it is
		' filled.
		newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
		' maxR is the full diagonal, twice the centre-to-corner distance, so a ray of length
		' 2*maxR from the origin always reaches past the rectangle boundary and a side
		' intersection exists.
		Dim maxR As Double = Math.Sqrt((a) ^ 2 + (b) ^ 2)
		Dim nTemp As Integer = _fixedCount
		' deltaAngle = d*_fixedCount/nTemp keeps the product of step and target constant as rays
		' are added; for case 1 with 8 rails d is 45, so nTemp 8 gives 45° steps and nTemp 9 gives
		' 40°.
		Do While newStudrailPositionList.PositionList.Count < _fixedCount
			newStudrailPositionList.PositionList.Clear()
			deltaAngle = d * _fixedCount / nTemp
			For i As Integer = 0 To nTemp - 1
				Dim lv2 As New PointD(2 * maxR, 0)
				Geo.DrivePoint_DEG(lv2, q, startAngle + deltaAngle * i)
				' Sides are tested right, top, left, bottom; a hit ends the search, so a ray
				' through a corner is assigned to the first side tested.
				For s As Integer = 0 To 3
					Select Case s
						Case 0
							p1.X = a2 : p1.Y = -b2
							p2.X = a2 : p2.Y = b2
						Case 1
							p1.X = a2 : p1.Y = b2
							p2.X = -a2 : p2.Y = b2
						Case 2
							p1.X = -a2 : p1.Y = b2
							p2.X = -a2 : p2.Y = -b2
						Case 3
							p1.X = -a2 : p1.Y = -b2
							p2.X = a2 : p2.Y = -b2
					End Select
					pIs = Geo.CutLines(p1, p2, q, lv2, True, True)
					If pIs IsNot Nothing Then
						' The direction starts as (1,0) and is turned by the same angle as the
						' ray, so every rail points radially outward no matter which side it sits
						' on.
						Dim srp As New StudrailPosition(New Vector2D(pIs.X, pIs.Y), New Vector2D(1, 0))
						newStudrailPositionList.PositionList.Add(srp) : srp.Direction.Rotate(startAngle + deltaAngle * i)
						Exit For
					End If
				Next
			Next
			' Walks backwards so removing an entry does not shift the indices still to be visited.
			For i As Integer = newStudrailPositionList.PositionList.Count - 1 To 0 Step -1
				If Not IsRailOnEdgesAllowed(newStudrailPositionList.PositionList(i)) Then newStudrailPositionList.PositionList.Remove(newStudrailPositionList.PositionList(i))
			Next
			' The delegate sees only positions that passed the edge check; any mirroring it does
			' happens before the opening check below.
			If EdgeSort IsNot Nothing Then
				EdgeSort()
			End If
			RemoveStudrailOnOpening(newStudrailPositionList)
			' Each failed pass adds one ray, so filtered positions can be made up by a denser fan
			' on the next pass.
			nTemp += 1
		Loop
		' A pass may leave more than _fixedCount survivors; the surplus is removed from the end of
		' the list, after any sorting done by EdgeSort.
		Do While newStudrailPositionList.PositionList.Count > _fixedCount
			newStudrailPositionList.PositionList.RemoveAt(newStudrailPositionList.PositionList.Count - 1)
		Loop
	End Sub
	''' <summary>
	''' Rails on a circular column at radius a/2, starting at startAngle; each rebuild adds a rail
	''' until the opening filter leaves at least _fixedCount, then RemoveNearbyStudrailOnOpening is
	''' called until the count drops back.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCircleColumn(ByVal startAngle As Double, ByVal deltaAngle As Double)
		Dim aOrRadius As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim radius As Double = aOrRadius / 2
		Dim d As Double = deltaAngle
		Dim p1 As New PointD()
		Dim p2 As New PointD()
		Dim pIs As New PointD()

		newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
		Dim nTemp As Integer = _fixedCount
		Do While newStudrailPositionList.PositionList.Count < _fixedCount
			newStudrailPositionList.PositionList.Clear()
			' Keeps the span from first to last rail at (_fixedCount-1)*d; case 5 with 6 rails has
			' d = 60, span 300, so nTemp 6 gives 60° steps and nTemp 7 gives 50°.
			deltaAngle = (_fixedCount - 1) * d / (nTemp - 1)
			For i As Integer = 0 To nTemp - 1
				Dim srp As New StudrailPosition(New Vector2D(radius, 0), New Vector2D(1, 0))
				newStudrailPositionList.PositionList.Add(srp)
				' Insert point and direction get the same rotation, so each rail sits on the
				' circle and points radially outward.
				srp.InsertPoint.Rotate(startAngle + deltaAngle * i)
				srp.Direction.Rotate(startAngle + deltaAngle * i)
			Next
			RemoveStudrailOnOpening(newStudrailPositionList)
			nTemp += 1
		Loop
		' Surplus rails are removed by the base class helper rather than from the end, one call
		' per loop test.
		Do While newStudrailPositionList.PositionList.Count > _fixedCount
			RemoveNearbyStudrailOnOpening(newStudrailPositionList)
		Loop
	End Sub

	''' <summary>
	''' Rails on a circular column limited to the arc from startVector through midVector to
	''' endVector; candidate angles come from an even division of the full circle, keeping only
	''' those inside the arc.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCircleColumn(ByVal startVector As Vector2D, ByVal midVector As Vector2D, ByVal endVector As Vector2D)
		Dim radius As Double = _Position.Geometry.Column.a(Linear.mm) / 2
		Dim coulumnCenter As New Vector2D()

		newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
		Dim nTemp As Integer = _fixedCount
		' maxAngle is the arc's span, summed over its two halves so arcs wider than 180° are
		' measured correctly.
		Dim maxAngle = VectorGeo.GetAngleBetweenTwoVectors(startVector, midVector) + VectorGeo.GetAngleBetweenTwoVectors(midVector, endVector)
		' The 500 cap ends the search if the opening filter keeps rejecting positions.
		Do While newStudrailPositionList.PositionList.Count < _fixedCount And nTemp < 500
			newStudrailPositionList.PositionList.Clear()
			' The step is chosen so nTemp points would span the arc, then snapped so 360 is a
			' whole multiple of it; for maxAngle 180 and nTemp 6 the step is 36, maxIndex is 9 and
			' the grid holds 0, 36 up to 324.
			Dim deltaAngle As Double = Math.Round(maxAngle / (nTemp - 1), 4)
			Dim maxIndex As Integer = CInt(360 / deltaAngle) - 1
			deltaAngle = 360 / (maxIndex + 1)
			For i As Integer = 0 To maxIndex
				Dim angle As Double = deltaAngle * i
				Dim arrangementVector As New Vector2D(1, 0)
				arrangementVector.Rotate(angle)
				' The grid is anchored at 0°, not at startVector, so the first kept rail is the
				' first grid angle that the arc test accepts.
				If VectorGeo.IsPointInArc(coulumnCenter, startVector, midVector, endVector, arrangementVector) Then
					Dim srp As New StudrailPosition(New Vector2D(radius, 0), New Vector2D(1, 0))
					srp.InsertPoint.Rotate(angle)
					srp.Direction.Rotate(angle)
					newStudrailPositionList.PositionList.Add(srp)
				End If
			Next
			RemoveStudrailOnOpening(newStudrailPositionList)
			nTemp += 1
		Loop
		' With openings the base class chooses what to remove; without them the surplus is cut
		' from the end of the list.
		If _Position.Geometry.OpeningsList.Count > 0 Then
			Do While newStudrailPositionList.PositionList.Count > _fixedCount
				RemoveNearbyStudrailOnOpening(newStudrailPositionList)
			Loop
		Else
			Do While newStudrailPositionList.PositionList.Count > _fixedCount
				newStudrailPositionList.PositionList.RemoveAt(newStudrailPositionList.PositionList.Count - 1)
			Loop
		End If
	End Sub
#End Region

#Region "Set Column Sides Elements"

	''' <summary>
	''' Side setup without a steel shear head.
	''' </summary>
	Private Sub SetColumnSides(ByVal sides As ColumnSideEnum)
		SetColumnSides(sides, Nothing)
	End Sub

	''' <summary>
	''' Appends one ColumSide per flag set in sides, in the order bottom, right, top, left; each
	''' side carries its outward normal and a weighting of its length over the longer column
	''' dimension.
	''' </summary>
	Private Sub SetColumnSides(ByVal sides As ColumnSideEnum, ByVal steelShearHead As ISSHProperties)
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		If steelShearHead IsNot Nothing Then
			a = steelShearHead.A.Value(Linear.mm)
			b = a
		End If
		' With a perimeter dimension, the length used on each side is capped at a0 for the a
		' direction and b0 for the b direction; the column outline itself stays a by b.
		Dim aTemp As Double = a
		Dim bTemp As Double = b
		If _PerimeterDimension IsNot Nothing Then
			aTemp = Math.Min(a, _PerimeterDimension.a0)
			bTemp = Math.Min(b, _PerimeterDimension.b0)
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2
		Dim p1 As New PointD(-a2, -b2)
		Dim p2 As New PointD(a2, -b2)
		' Weighting example: a 400 by 200 column with all four sides gives bottom and top weight 1
		' and right and left weight 0.5, so the long sides later get about twice as many rails.
		Dim maxAB As Double = Math.Max(a, b)

		' Each side starts at a column corner and runs aTemp or bTemp along the outline, so a
		' shortened side stays anchored at the bottom-right, top-right or bottom-left corner.
		If (sides And ColumnSideEnum.Bottom) <> 0 Then
			p1 = New PointD(a2 - aTemp, -b2) : p2 = New PointD(a2, -b2)
			ColumnSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
		End If
		If (sides And ColumnSideEnum.Right) <> 0 Then
			p1 = New PointD(a2, -b2) : p2 = New PointD(a2, -b2 + bTemp)
			ColumnSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
		End If
		If (sides And ColumnSideEnum.Top) <> 0 Then
			p1 = New PointD(a2, b2) : p2 = New PointD(a2 - aTemp, b2)
			ColumnSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
		End If
		If (sides And ColumnSideEnum.Left) <> 0 Then
			p1 = New PointD(-a2, -b2 + bTemp) : p2 = New PointD(-a2, -b2)
			ColumnSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))
		End If
	End Sub

	''' <summary>
	''' Diagonals written to newStudrailPositionList without a shear head.
	''' </summary>
	Private Sub CreateDiagonals(ByVal sides As ColumnSideEnum, ByVal nEdge As Integer)
		CreateDiagonals(sides, nEdge, newStudrailPositionList)
	End Sub

	''' <summary>
	''' Diagonals written to newStudrailPositionList with the shear head's square size.
	''' </summary>
	Private Sub CreateDiagonals(ByVal sides As ColumnSideEnum, ByVal nEdge As Integer, ByVal steelShearHead As ISSHProperties)
		CreateDiagonals(sides, nEdge, newStudrailPositionList, steelShearHead)
	End Sub

	''' <summary>
	''' Diagonals written to a given list without a shear head.
	''' </summary>
	Private Sub CreateDiagonals(ByVal sides As ColumnSideEnum, ByVal nEdge As Integer, ByVal currentStudrailPositionList As StudrailPositions)
		CreateDiagonals(sides, nEdge, currentStudrailPositionList, Nothing)
	End Sub

	''' <summary>
	''' Adds nEdge rails at each column corner whose two adjacent sides are both in sides, fanned
	''' between the two side normals.
	''' </summary>
	Private Sub CreateDiagonals(ByVal sides As ColumnSideEnum, ByVal nEdge As Integer, ByVal currentStudrailPositionList As StudrailPositions, ByVal steelShearHead As ISSHProperties)
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		If steelShearHead IsNot Nothing Then
			a = steelShearHead.A.Value(Linear.mm)
			b = a
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2

		' The 90° corner is split into nEdge+1 equal parts; nEdge 1 gives one rail at 45°, nEdge 2
		' gives rails at 30° and 60° from the starting normal.
		Dim delta As Double = 90 / (nEdge + 1)
		' The cap counts positions already in the list and compares against the class field
		' _fixedCount, not against any smaller count a caller is working with.
		Dim nTemp As Integer = currentStudrailPositionList.PositionList.Count
		' Per fan step the corners are filled bottom-right, top-right, top-left, bottom-left, so
		' when the cap is reached the earlier corners in that order have received more rails.
		For i As Integer = 1 To nEdge
			If (sides And ColumnSideEnum.Bottom) <> 0 And (sides And ColumnSideEnum.Right) <> 0 Then
				If nTemp < _fixedCount Then
					Dim srp As New StudrailPosition(New Vector2D(a2, -b2), New Vector2D(0, -1)) : srp.Direction.Rotate(delta * i)
					currentStudrailPositionList.PositionList.Add(srp) : nTemp += 1
				End If
			End If
			If (sides And ColumnSideEnum.Top) <> 0 And (sides And ColumnSideEnum.Right) <> 0 Then
				If nTemp < _fixedCount Then
					Dim srp As New StudrailPosition(New Vector2D(a2, b2), New Vector2D(1, 0)) : srp.Direction.Rotate(delta * i)
					currentStudrailPositionList.PositionList.Add(srp) : nTemp += 1
				End If
			End If
			If (sides And ColumnSideEnum.Top) <> 0 And (sides And ColumnSideEnum.Left) <> 0 Then
				If nTemp < _fixedCount Then
					Dim srp As New StudrailPosition(New Vector2D(-a2, b2), New Vector2D(0, 1)) : srp.Direction.Rotate(delta * i)
					currentStudrailPositionList.PositionList.Add(srp) : nTemp += 1
				End If
			End If
			If (sides And ColumnSideEnum.Bottom) <> 0 And (sides And ColumnSideEnum.Left) <> 0 Then
				If nTemp < _fixedCount Then
					Dim srp As New StudrailPosition(New Vector2D(-a2, -b2), New Vector2D(-1, 0)) : srp.Direction.Rotate(delta * i)
					currentStudrailPositionList.PositionList.Add(srp) : nTemp += 1
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Places rails on the shared ColumnSideList into newStudrailPositionList.
	''' </summary>
	Private Sub CreateElementsOnSides(ByVal optimizeArrangement As Boolean)
		CreateElementsOnSides(ColumnSideList, newStudrailPositionList, optimizeArrangement)
	End Sub
	''' <summary>
	''' For each side, places ElementCount rails pointing along the side's outward normal; a side
	''' with ElementCount 0 gets none.
	''' </summary>
	Private Sub CreateElementsOnSides(ByVal currentColumnSideList As List(Of ColumSide), ByVal currentStudrailPositionList As StudrailPositions, ByVal optimizeArrangement As Boolean)
		For i As Integer = 0 To currentColumnSideList.Count - 1
			For j As Integer = 1 To currentColumnSideList(i).ElementCount
				If optimizeArrangement Then
					Dim s As New Vector2D(currentColumnSideList(i).pA)
					Dim d As Vector2D = New Vector2D(currentColumnSideList(i).pE) - s
					Dim l As Double = d.Length
					d.Normalize()
					' Optimized spacing centres the group and keeps neighbours
					' _maxStudRailDistance apart where the side allows, but never starts closer
					' than minEdgeDistance to an end; for a 400 long side with 3 rails and 150
					' spacing the offset is 50, giving rails at 50, 200 and 350.
					Dim minStartLength As Double = Math.Max(minEdgeDistance, (l - (currentColumnSideList(i).ElementCount - 1) * _maxStudRailDistance) / 2)
					' The start offset is passed through MathPlus.RoundUpCommonFactor with a
					' factor of 5 before use.
					minStartLength = MathPlus.RoundUpCommonFactor(minStartLength, 5)
					Dim start As Vector2D = d * minStartLength
					Dim srLocation As Vector2D
					' A single rail goes to the middle of the usable length, which also avoids
					' dividing by ElementCount-1 = 0.
					If currentColumnSideList(i).ElementCount = 1 Then
						srLocation = s + start + d * (0.5 * (l - 2 * minStartLength))
					Else
						srLocation = s + start + d * ((j - 1) * (l - 2 * minStartLength) / (currentColumnSideList(i).ElementCount - 1))
					End If
					Dim srp As New StudrailPosition(New Vector2D(srLocation.X, srLocation.Y), New Vector2D(currentColumnSideList(i).Direction.X, currentColumnSideList(i).Direction.Y))
					currentStudrailPositionList.PositionList.Add(srp)
				Else
					' Plain spacing puts rail j at fraction (j-0.5)/ElementCount along the side; 2
					' rails land at 0.25 and 0.75 of its length.
					Dim f As Double = 0.5 / currentColumnSideList(i).ElementCount + CDbl(j - 1) / CDbl(currentColumnSideList(i).ElementCount)
					Dim x As Double = currentColumnSideList(i).pA.X + f * (currentColumnSideList(i).pE.X - currentColumnSideList(i).pA.X)
					Dim y As Double = currentColumnSideList(i).pA.Y + f * (currentColumnSideList(i).pE.Y - currentColumnSideList(i).pA.Y)
					Dim srp As New StudrailPosition(New Vector2D(x, y), New Vector2D(currentColumnSideList(i).Direction.X, currentColumnSideList(i).Direction.Y))
					currentStudrailPositionList.PositionList.Add(srp)
				End If
			Next
		Next
	End Sub
#End Region

#Region "018 29.07.2014 maxStudrailDistance"

	''' <summary>
	''' Orthogonal candidate without a steel shear head.
	''' </summary>
	Private Sub CreateOrthogonalManualStudrailPositionsRectangleColumn(ByVal sides As ColumnSideEnum, ByVal EdgeSort As EdgeSortCase, ByVal additionalDiagonals As List(Of AdditionalDiagonals))
		CreateOrthogonalManualStudrailPositionsRectangleColumn(sides, EdgeSort, additionalDiagonals, Nothing)
	End Sub

	''' <summary>
	''' Builds one orthogonal candidate for every diagonal count k from 1 to _maxDiagonalsCount and,
	''' when a maximum rail distance is set, a second one with optimized side spacing; each
	''' candidate adds corner diagonals, then shares the remaining rails among the sides by
	''' weighting.
	''' </summary>
	Private Sub CreateOrthogonalManualStudrailPositionsRectangleColumn(ByVal sides As ColumnSideEnum, ByVal EdgeSort As EdgeSortCase, ByVal additionalDiagonals As List(Of AdditionalDiagonals), ByVal steelShearHead As ISSHProperties)
		Dim n As Integer = 0
		Dim nTemp As Integer = _fixedCount
		SetColumnSides(sides, steelShearHead)
		' Snapshots the side order and weightings because the distribution loop sorts
		' ColumnSideList; restoring both at the start of each candidate keeps the weightings lined
		' up with their sides.
		Dim tempColumnSideList = ColumnSideList.ToList
		Dim weightingList = (From s In ColumnSideList Select s.Weighting).ToList()
		' Pass 1 uses plain spacing and pass 2 optimized spacing; without a positive
		' _maxStudRailDistance only pass 1 runs.
		Dim loopCount As Integer = CInt(IIf(_maxStudRailDistance > 0, 2, 1))
		For k As Integer = 1 To _maxDiagonalsCount
			For l As Integer = 1 To loopCount
				ColumnSideList.Clear()
				For Each s As ColumSide In tempColumnSideList
					ColumnSideList.Add(s)
				Next
				For i As Integer = 0 To ColumnSideList.Count - 1
					ColumnSideList(i).Weighting = weightingList(i)
				Next
				' The trial count restarts at the target for every candidate, so one candidate's
				' failed passes do not enlarge the next.
				nTemp = _fixedCount
				Dim dInfo As String = String.Empty
				' Candidates with more than one diagonal per corner get a suffix such as " (2D)"
				' after the "M" name.
				If k > 1 Then dInfo = $" ({k}D)"
				newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
				Do While newStudrailPositionList.PositionList.Count < _fixedCount And nTemp < 500
					newStudrailPositionList.PositionList.Clear()

					' Set DIAGONALS
					Me.CreateDiagonals(sides, k, steelShearHead)

					' Set Additional Sides
					If additionalDiagonals IsNot Nothing Then
						For Each additional In additionalDiagonals
							' When no main sides are given, the extra corners may take up to nTemp
							' diagonals; otherwise they follow k. With the default
							' MaxDiagonalsCount of 1 both give one diagonal per extra corner.
							If CType(sides, Int16) = 0 Then
								CreateDiagonals(additional.ColumnSides, Math.Min(additional.MaxDiagonalsCount, nTemp), steelShearHead)
							Else
								CreateDiagonals(additional.ColumnSides, Math.Min(additional.MaxDiagonalsCount, k), steelShearHead)
							End If
						Next
					End If

					n = newStudrailPositionList.PositionList.Count

					Dim SumWeighting = 0.0
					For i As Integer = 0 To ColumnSideList.Count - 1
						SumWeighting += ColumnSideList(i).Weighting
					Next

					If SumWeighting > 0 Then
						' Remaining rails are shared by weight and floored; a 400 by 200 column
						' with all sides, target 8 and 4 diagonals leaves 4, so diff = floor(4/3)
						' = 1 and bottom, right, top, left get 1, 0, 1, 0.
						Dim diffStudrailCount As Integer = CInt(Math.Floor((nTemp - n) / SumWeighting))
						For i As Integer = 0 To ColumnSideList.Count - 1
							ColumnSideList(i).ElementCount = CInt(Math.Floor(diffStudrailCount * ColumnSideList(i).Weighting))
							n += ColumnSideList(i).ElementCount
						Next
						' The shortfall goes one rail at a time to the side with the lowest
						' ElementCount/Weighting; in the example right and left each get one,
						' giving 1, 1, 1, 1 and n = 8.
						If n < nTemp Then
							Do
								ColumnSideList.Sort()
								ColumnSideList(0).ElementCount += 1
								n += 1
							Loop While n <> nTemp
						End If
						' l = 2 selects the optimized spacing pass.
						CreateElementsOnSides(l = 2)
					End If

					For i As Integer = newStudrailPositionList.PositionList.Count - 1 To 0 Step -1
						If Not IsRailOnEdgesAllowed(newStudrailPositionList.PositionList(i)) Then newStudrailPositionList.PositionList.Remove(newStudrailPositionList.PositionList(i))
					Next
					If EdgeSort IsNot Nothing Then
						EdgeSort()
					End If

					RemoveStudrailOnOpening(newStudrailPositionList)
					' Raising nTemp makes the next pass place more rails so that filtered ones are
					' made up; the loop ends once the list reaches _fixedCount or nTemp reaches
					' 500.
					nTemp += 1
				Loop
			Next
		Next
	End Sub

#End Region

#Region "Anordungsfälle"

#Region "Anordung Case 1"
	''' <summary>
	''' Interior rectangular column: a blade column is handed to its own layout; otherwise one
	''' orthogonal set over all four sides and one radial set over the full circle are built.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase1()
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase1BladeColumn()
			Exit Sub
		End If

		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase1)
		CreateOrthogonalManualStudrailPositionsRectangleColumn(ColumnSideEnum.Right Or ColumnSideEnum.Left Or ColumnSideEnum.Top Or ColumnSideEnum.Bottom, eScrt, Nothing)
		' The radial set uses evenly spaced rays from 0°, one per rail, in the first pass.
		CreateCircleManualStudrailPositionsRectangleColumn(0, 360 / _fixedCount, eScrt)
	End Sub
	''' <summary>
	''' Sorting relies on StudrailPosition's own ordering.
	''' </summary>
	Private Sub EdgeSortCase1()
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 2"
	''' <summary>
	''' Column with one free edge, laid out with the top side open: rails go on bottom, left and
	''' right, and the layout is mirrored by EdgeSortCase2 when the free edge is below.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase2()
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase2BladeColumn()
			Exit Sub
		End If

		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase2)

		Dim SSides As ColumnSideEnum
		SSides = ColumnSideEnum.Bottom Or ColumnSideEnum.Left Or ColumnSideEnum.Right
		Dim adddia As New List(Of AdditionalDiagonals)
		' When the edge angle reaches 45° in magnitude, two extra corner diagonals are added, on
		' opposite corners chosen by the edge side and the sign of the angle.
		If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) > 44.999 Then
			If (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) > 44.999) Or (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) < -44.999) Then
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Right Or ColumnSideEnum.Top))
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Left Or ColumnSideEnum.Bottom))
			Else
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Left Or ColumnSideEnum.Top))
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Right Or ColumnSideEnum.Bottom))
			End If
		End If
		Me.CreateOrthogonalManualStudrailPositionsRectangleColumn(SSides, eScrt, adddia)
		' The radial set starts at 180° plus the edge angle and, in the first pass, steps
		' 180/(_fixedCount-1) degrees, so with edge angle 0 its first pass runs from 180° to 360°.
		CreateCircleManualStudrailPositionsRectangleColumn(180 + _Position.Geometry.Column.e_Angle(Degree.DEG), 180 / (_fixedCount - 1), eScrt)
	End Sub
	''' <summary>
	''' Layouts are built for a free edge at the top; a free edge below is handled by mirroring
	''' every point and direction about the 0° axis through the origin before sorting.
	''' </summary>
	Private Sub EdgeSortCase2()
		If _Position.Geometry.Column.IsEdgeDown Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 0)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 0)
			Next
		End If
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 3"
	''' <summary>
	''' Column with a free edge to the left or right, laid out with the left side open: rails go on
	''' right, top and bottom, and EdgeSortCase3 mirrors for a right edge.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase3()
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase3BladeColumn()
			Exit Sub
		End If

		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase3)
		Dim SSides = ColumnSideEnum.Right Or ColumnSideEnum.Top Or ColumnSideEnum.Bottom
		Dim adddia As New List(Of AdditionalDiagonals)
		' As in case 2 but driven by the c angle and the left or right edge: at 45° or more two
		' opposite corner diagonals are added.
		If Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) > 44.999 Then
			If (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) > 44.999) Or (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) < -44.999) Then
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Left Or ColumnSideEnum.Top))
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Right Or ColumnSideEnum.Bottom))
			Else
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Right Or ColumnSideEnum.Top))
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Left Or ColumnSideEnum.Bottom))
			End If
		End If
		Me.CreateOrthogonalManualStudrailPositionsRectangleColumn(SSides, eScrt, adddia)
		' The radial set starts at -90° plus the c angle and in its first pass spans 180°.
		CreateCircleManualStudrailPositionsRectangleColumn(-90 + _Position.Geometry.Column.c_Angle(Degree.DEG), 180 / (_fixedCount - 1), eScrt)
	End Sub
	''' <summary>
	''' A right free edge mirrors the left-open layout about the 90° axis through the origin.
	''' </summary>
	Private Sub EdgeSortCase3()
		If _Position.Geometry.Column.IsEdgeRight Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 90)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 90)
			Next
		End If
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 4"
	''' <summary>
	''' Corner column: rails go only on the bottom and right sides, and EdgeSortCase4 mirrors the
	''' result into the actual corner.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase4()
		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase4)
		Dim SSides As ColumnSideEnum = ColumnSideEnum.Bottom Or ColumnSideEnum.Right
		Dim adddia As New List(Of AdditionalDiagonals)
		' An extra bottom-left diagonal is added when the c angle reaches 45° in magnitude and its
		' sign matches the corner orientation tested here.
		If Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) > 44.999 Then
			If (_Position.Geometry.Column.c_Angle(Degree.DEG) < -44.999 AndAlso (_Position.Geometry.Column.IsEdgeLeft And _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeRight And _Position.Geometry.Column.IsEdgeDown)) Or
				(_Position.Geometry.Column.c_Angle(Degree.DEG) > 44.999 AndAlso (_Position.Geometry.Column.IsEdgeRight And _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeLeft And _Position.Geometry.Column.IsEdgeDown)) Then
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Left Or ColumnSideEnum.Bottom))
			End If
		End If
		' An extra top-right diagonal is added under the matching test on the e angle.
		If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) > 44.999 Then
			If (_Position.Geometry.Column.e_Angle(Degree.DEG) > 44.999 AndAlso (_Position.Geometry.Column.IsEdgeLeft And _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeRight And _Position.Geometry.Column.IsEdgeDown)) Or
				(_Position.Geometry.Column.e_Angle(Degree.DEG) < -44.999 AndAlso (_Position.Geometry.Column.IsEdgeRight And _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeLeft And _Position.Geometry.Column.IsEdgeDown)) Then
				adddia.Add(New AdditionalDiagonals(ColumnSideEnum.Right Or ColumnSideEnum.Top))
			End If
		End If
		Me.CreateOrthogonalManualStudrailPositionsRectangleColumn(SSides, eScrt, adddia)
		' The radial span is 90° adjusted by both edge angles; with both angles 0 the first pass
		' runs from -90° to 0° in steps of 90/(_fixedCount-1).
		Dim delta As Double = 90 - _Position.Geometry.Column.c_Angle(Degree.DEG) + _Position.Geometry.Column.e_Angle(Degree.DEG)
		CreateCircleManualStudrailPositionsRectangleColumn(-90 + _Position.Geometry.Column.c_Angle(Degree.DEG), delta / (_fixedCount - 1), eScrt)
	End Sub
	''' <summary>
	''' Both mirrors can apply: an edge below flips about the 0° axis and an edge on the right flips
	''' about the 90° axis, so a bottom-right corner gets both reflections.
	''' </summary>
	Private Sub EdgeSortCase4()
		If _Position.Geometry.Column.IsEdgeDown Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 0)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 0)
			Next
		End If
		If _Position.Geometry.Column.IsEdgeRight Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 90)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 90)
			Next
		End If
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 5"
	''' <summary>
	''' Interior circular column: rails spread evenly over the whole circle from 0°, then sorted.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase5()
		CreateManualStudrailPositionsCircleColumn(0, 360 / _fixedCount)
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 6"
	''' <summary>
	''' Circular column at a straight free edge: rails go on a half circle facing away from the
	''' edge, narrowed by the perimeter's round angle and turned by the edge angle.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase6()
		Dim defaultAngle As Double = 0.0
		Dim defaultRoundAngle As Double = 180
		' The default arc runs from the negative x direction through the negative y direction to
		' the positive x direction; the y components are set slightly above zero.
		Dim startVector As New Vector2D(-10, 0.000001)
		Dim midVector As New Vector2D(0, -10)
		Dim endVector As New Vector2D(10, 0.000001)
		Dim cAngle As New Vector2D()
		' The base arc suits a free edge at the top; left, down and right edges turn it by 90°,
		' -180° and -90°.
		If _Position.Geometry.Column.IsEdgeLeft Then
			defaultAngle = 90
		ElseIf _Position.Geometry.Column.IsEdgeDown Then
			defaultAngle = -180
		ElseIf _Position.Geometry.Column.IsEdgeRight Then
			defaultAngle = -90
		End If
		' The round angle is capped at 180.
		If _PerimeterDimension IsNot Nothing Then
			defaultRoundAngle = Math.Min(180, _PerimeterDimension.roundAngle)
		End If
		' All three vectors turn by the same amount, (180-roundAngle)/2 plus the edge-side angle,
		' so the arc keeps its span and only its orientation changes; a round angle of 120 with a
		' top edge turns it by 30°.
		startVector.Rotate((180 - defaultRoundAngle) / 2 + defaultAngle)
		midVector.Rotate((180 - defaultRoundAngle) / 2 + defaultAngle)
		endVector.Rotate((180 - defaultRoundAngle) / 2 + defaultAngle)
		Dim angleEdge As Double = 0.0
		' Only top or bottom edges apply the e angle, and only when it is at least 0.1° in
		' magnitude.
		If _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeDown Then
			If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) >= 0.1 Then
				angleEdge = _Position.Geometry.Column.e_Angle(Degree.DEG)
				startVector.Rotate(angleEdge)
				midVector.Rotate(angleEdge)
				endVector.Rotate(angleEdge)
			End If
		End If
		' The arc builder adds one candidate list; it is sorted afterwards.
		CreateManualStudrailPositionsCircleColumn(startVector, midVector, endVector)
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 7"
	''' <summary>
	''' Circular column in a corner: rails go on an arc between the two edge directions, shortened
	''' at both ends when the perimeter's round angle is below 90.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase7()
		Dim defaultRoundAngle As Double = 90
		If _PerimeterDimension IsNot Nothing Then
			defaultRoundAngle = Math.Min(90, _PerimeterDimension.roundAngle)
		End If
		Dim centerOfColumn As New Vector2D()
		Dim startVector, midVector As Vector2D
		Dim endVector As Vector2D
		' changeAngle is zero or negative; a round angle of 60 gives -15, so the start turns 15°
		' further and the end 15° less than the plain edge angles.
		Dim changeAngle As Double = -(90 - defaultRoundAngle) / 2
		Dim mumu As Double = 0.000001
		' Each branch picks start and end directions for one corner; the final Else covers the
		' upper-left corner and any other combination of edge flags.
		If _Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.IsEdgeLeft Then
			startVector = New Vector2D(10, -mumu)
			endVector = New Vector2D(-mumu, 10)
			startVector.Rotate(_Position.Geometry.Column.e_Angle(Degree.DEG) - changeAngle)
			endVector.Rotate(_Position.Geometry.Column.c_Angle(Degree.DEG) + changeAngle)
		ElseIf _Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.IsEdgeRight Then
			startVector = New Vector2D(mumu, 10)
			endVector = New Vector2D(-10, -mumu)
			startVector.Rotate(_Position.Geometry.Column.c_Angle(Degree.DEG) - changeAngle)
			endVector.Rotate(_Position.Geometry.Column.e_Angle(Degree.DEG) + changeAngle)
		ElseIf _Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.IsEdgeRight Then
			startVector = New Vector2D(-10, mumu)
			endVector = New Vector2D(mumu, -10)
			startVector.Rotate(_Position.Geometry.Column.e_Angle(Degree.DEG) - changeAngle)
			endVector.Rotate(_Position.Geometry.Column.c_Angle(Degree.DEG) + changeAngle)
		Else
			startVector = New Vector2D(-mumu, -10)
			endVector = New Vector2D(10, mumu)
			startVector.Rotate(_Position.Geometry.Column.c_Angle(Degree.DEG) - changeAngle)
			endVector.Rotate(_Position.Geometry.Column.e_Angle(Degree.DEG) + changeAngle)
		End If
		' The mid vector bisects the start and end directions and is scaled to length 10 to match
		' them before the arc test.
		midVector = VectorGeo.BisectorsOfAnAngle(startVector, endVector)
		midVector.Normalize() : midVector *= 10

		CreateManualStudrailPositionsCircleColumn(startVector, midVector, endVector)
		newStudrailPositionList.PositionList.Sort()
	End Sub

#End Region

#Region "Anordung Case 8"
	''' <summary>
	''' Square corner column: bottom and right sides plus a quarter-circle radial set, mirrored into
	''' the actual corner by EdgeSortCase8.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase8()
		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase8)
		Dim adddia As New List(Of AdditionalDiagonals)
		' An empty extra-diagonal list adds no corner rails beyond the regular ones.
		CreateOrthogonalManualStudrailPositionsRectangleColumn(ColumnSideEnum.Right Or ColumnSideEnum.Bottom, eScrt, adddia)
		' The radial set starts at -90° and in its first pass spans 90°.
		CreateCircleManualStudrailPositionsRectangleColumn(-90, 90 / (_fixedCount - 1), eScrt)
	End Sub
	''' <summary>
	''' Same reflections as EdgeSortCase4: down flips about 0°, right about 90°, both for a
	''' bottom-right corner.
	''' </summary>
	Private Sub EdgeSortCase8()
		If _Position.Geometry.Column.IsEdgeDown Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 0)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 0)
			Next
		End If
		If _Position.Geometry.Column.IsEdgeRight Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 90)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 90)
			Next
		End If
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 9"
	''' <summary>
	''' Rectangular column with one free edge laid out with the top open; a blade column uses the
	''' case 2 blade layout.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase9()
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase2BladeColumn()
			Exit Sub
		End If

		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase9)
		Dim adddia As New List(Of AdditionalDiagonals)
		CreateOrthogonalManualStudrailPositionsRectangleColumn(ColumnSideEnum.Bottom Or ColumnSideEnum.Left Or ColumnSideEnum.Right, eScrt, adddia)

		' The radial set starts at 180° and in its first pass spans 180°, with no edge-angle
		' offset.
		CreateCircleManualStudrailPositionsRectangleColumn(180, 180 / (_fixedCount - 1), eScrt)
	End Sub
	''' <summary>
	''' Only the first matching edge is applied: down mirrors about 0°, left about 135° and right
	''' about 45°; a top edge keeps the layout as built.
	''' </summary>
	Private Sub EdgeSortCase9()
		If _Position.Geometry.Column.IsEdgeDown Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 0)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 0)
			Next
		ElseIf _Position.Geometry.Column.IsEdgeLeft Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 135)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 135)
			Next
		ElseIf _Position.Geometry.Column.IsEdgeRight Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 45)
				VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 45)
			Next
		End If
		newStudrailPositionList.PositionList.Sort()
	End Sub
#End Region

#Region "Anordung Case 10"
	''' <summary>
	''' Elongated column with rounded ends (two half circles joined by straight lines): rails are
	''' spaced evenly by arc length along that contour; a blade column has its own layout.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase10()
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase10BladeColumn()
			Exit Sub
		End If

		Dim maxLengthOfBorder As Double = Math.Max(_Position.Geometry.Column.a(Linear.mm), _Position.Geometry.Column.b(Linear.mm))
		Dim minLengthOfBorder As Double = Math.Min(_Position.Geometry.Column.a(Linear.mm), _Position.Geometry.Column.b(Linear.mm))
		' Equal sides mean a plain circle, so case 5 is used.
		If Math.Abs(maxLengthOfBorder - minLengthOfBorder) < 0.001 Then
			CreateManualStudrailPositionsCase5()
			Exit Sub
		End If
		' radius is half the straight part and gives the centres of the two end arcs on the x
		' axis; radiusMin is the end-arc radius.
		Dim radius As Double = Math.Abs(maxLengthOfBorder - minLengthOfBorder) / 2
		Dim radiusMin As Double = minLengthOfBorder / 2
		' umfang is the contour length: two half circles of diameter min plus two straight parts;
		' 600 by 300 gives 300π + 600, about 1542.
		Dim umfang As Double = minLengthOfBorder * Math.PI + 2 * (maxLengthOfBorder - minLengthOfBorder)
		Dim contourList As New List(Of ConturPoint)
		' The contour is right arc, top line, left arc, bottom line; each segment's first argument
		' is its start position measured along the contour, the previous start plus the previous
		' length.
		Dim cpa1 As New ArcConturPoint(0, radius, -radiusMin, radiusMin, radius, 0, -90, 90.0) : contourList.Add(cpa1)
		Dim cpl1 As New LineConturPoint(cpa1.Length, radius, radiusMin, -radius, radiusMin) : contourList.Add(cpl1)
		Dim cpa2 As New ArcConturPoint(cpl1.x + cpl1.Length, -radius, radiusMin, radiusMin, -radius, 0, 90.0, 270) : contourList.Add(cpa2)
		Dim cpl2 As New LineConturPoint(cpa2.x + cpa2.Length, -radius, -radiusMin, radius, -radiusMin) : contourList.Add(cpl2)
		' Keeps the segment-only list so each pass starts again without the point markers added
		' below.
		Dim contourListComplete As List(Of ConturPoint) = contourList.ToList
		Dim nTemp As Integer = _fixedCount
		' This candidate is named "O" followed by the target count.
		newStudrailPositionList = New StudrailPositions($"{"O"}{_fixedCount.ToString}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
		Do While newStudrailPositionList.PositionList.Count < _fixedCount
			newStudrailPositionList.PositionList.Clear()
			Dim cpArcLast As ArcConturPoint = Nothing
			Dim cpLineLast As LineConturPoint = cpl2
			contourList = contourListComplete.ToList
			' Länge eines Abstand der Nägel
			Dim delta = umfang / nTemp
			' The first rail sits at π*min/4 along the contour, half way along the right arc.
			Dim l0 As Double = Math.PI * minLengthOfBorder / 4
			' Definiton der Näogelanzahl
			For nagelCount As Integer = 0 To nTemp - 1
				contourList.Add(New ConturPoint(l0))
				l0 += delta
				' Mod keeps the positions on the closed contour, so rails past the end wrap to its
				' start.
				l0 = l0 Mod umfang
			Next
			' The walk below needs each plain point to come after the segment marker it falls on,
			' which this sort provides.
			contourList.Sort()

			' Exact type checks separate segment markers (line or arc) from plain ConturPoint rail
			' positions; the last marker seen determines how a following point is placed.
			For i As Integer = 0 To contourList.Count - 1
				If contourList(i).GetType Is GetType(LineConturPoint) Then
					cpArcLast = Nothing : cpLineLast = CType(contourList(i), LineConturPoint)
				ElseIf contourList(i).GetType Is GetType(ArcConturPoint) Then
					cpLineLast = Nothing : cpArcLast = CType(contourList(i), ArcConturPoint)
				ElseIf contourList(i).GetType Is GetType(ConturPoint) Then
					If cpLineLast IsNot Nothing Then
						' Line
						Dim dl As Double = contourList(i).x - cpLineLast.x
						' On a straight part the rail sits dl along the line from its start and
						' points along the line's normal.
						Dim srPos As Vector2D = VectorGeo.GetPointOnLineWithDistance(cpLineLast.Startpoint, cpLineLast.Endpoint, dl)
						Dim srp As New StudrailPosition(srPos, CType((cpLineLast.Endpoint - cpLineLast.Startpoint).Normal, Vector2D))
						newStudrailPositionList.PositionList.Add(srp)
					ElseIf cpArcLast IsNot Nothing Then
						' Arc
						Dim winkel As Double = (contourList(i).x - cpArcLast.x) * 360 / (Math.PI * cpArcLast.Radius * 2)
						' On an arc the contour distance is turned into degrees as dl*360/(2πr); r
						' 150 and dl 75π (about 235.6) give 90°, and the start point is turned
						' that far about the arc centre.
						Dim srPos As Vector2D = cpArcLast.Startpoint - cpArcLast.Midpoint
						srPos.Rotate(winkel)
						srPos += cpArcLast.Midpoint
						Dim dir As New Vector2D(1, 0)
						dir.Rotate(cpArcLast.StartAngleDEG + winkel)
						dir.Normalize()
						Dim srp As New StudrailPosition(srPos, dir)
						newStudrailPositionList.PositionList.Add(srp)
					End If
				End If
			Next

			' The contour is built with its long axis along x; a column taller than wide turns
			' every rail by 90°.
			If _Position.Geometry.Column.a(Linear.mm) < _Position.Geometry.Column.b(Linear.mm) Then
				Dim middle As New PointD()
				For k As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
					newStudrailPositionList.PositionList(k).InsertPoint.Rotate(90)
					newStudrailPositionList.PositionList(k).Direction.Rotate(90)
				Next
			End If
			' Only the opening filter applies here; there is no edge filter, EdgeSort or final
			' trim.
			RemoveStudrailOnOpening(newStudrailPositionList)
			nTemp += 1
		Loop
	End Sub
#End Region

#Region "Anordung Case 10 -> BladeColumn"
	''' <summary>
	''' Elongated blade column at a free edge: rails go on the half of the contour on each side,
	''' with half of _fixedCount on one half and the rest on the other, and no trial loop or
	''' filters.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase10BladeColumn()
		Dim aOut As Double = Me._Position.Geometry.Column.a(Linear.mm)
		Dim bOut As Double = Me._Position.Geometry.Column.b(Linear.mm)
		Dim a1 As Double = Me._BladeColumn.a1
		Dim b1 As Double = Me._BladeColumn.b1
		Dim roundAngle As Double = 180
		If Me._PerimeterDimension IsNot Nothing Then
			' With a perimeter dimension the blade length a1 is capped at 2*a0 + bOut.
			a1 = Math.Min(a1, 2 * _PerimeterDimension.a0 + bOut)
			roundAngle = Me._PerimeterDimension.roundAngle
		End If
		' Dimensions are swapped so the long axis lies along x; the layout is turned back by 90°
		' at the end.
		If Me._Position.Geometry.Column.a(Linear.mm) < Me._Position.Geometry.Column.b(Linear.mm) Then
			aOut = Me._Position.Geometry.Column.b(Linear.mm)
			bOut = Me._Position.Geometry.Column.a(Linear.mm)
			a1 = Me._BladeColumn.b1
			b1 = Me._BladeColumn.a1
			If Me._PerimeterDimension IsNot Nothing Then
				a1 = Math.Min(a1, 2 * _PerimeterDimension.b0 + bOut)
			End If
		End If
		' aInMin is the straight length between the arc centres, bInMin2 the end-arc radius, and
		' bIn the extra length beyond the column given by the blade.
		Dim aInMin As Double = Math.Abs(aOut - bOut)
		Dim aInMin2 As Double = aInMin / 2
		Dim bInMin2 As Double = bOut / 2
		Dim aIn As Double = a1 / 2
		Dim bIn As Double = a1 - bOut
		' A full round angle (180) uses lines plus arcs; a smaller one uses arcs only.
		If roundAngle >= 180 - 0.00001 Then
			' Each half contour is a half circle of diameter bOut plus bIn, split over two
			' straight pieces of bIn/2.
			Dim umfang As Double = bOut * Math.PI / 2 + bIn
			' CInt rounds halves to even, so 5 rails give 2 on the first half and 3 on the second,
			' while 7 give 4 and 3.
			Dim nTemp As Integer = CInt(_fixedCount / 2)
			Dim contourList As New List(Of ConturPoint)
			Dim cp0 As New LineConturPoint(0, (aInMin - bIn) / 2, -bInMin2, aInMin2, -bInMin2) : contourList.Add(cp0)
			Dim cpa1 As New ArcConturPoint(cp0.Length, aInMin2, -bInMin2, bInMin2, aInMin2, 0, -90, 90.0) : contourList.Add(cpa1)
			Dim cpl1 As New LineConturPoint(cpa1.x + cpa1.Length, aInMin2, bInMin2, (aInMin - bIn) / 2, bInMin2) : contourList.Add(cpl1)
			' Länge eines Abstand der Nägel
			Dim delta = umfang / nTemp
			' Starting at half a spacing keeps the rails centred on the half contour, away from
			' its ends.
			Dim l0 As Double = delta / 2
			' Definiton der Näogelanzahl
			For nagelCount As Integer = 0 To nTemp - 1
				contourList.Add(New ConturPoint(l0))
				l0 += delta
				l0 = l0 Mod umfang
			Next
			contourList.Sort()

			Dim cpArcLast As ArcConturPoint = Nothing
			Dim cpLineLast As LineConturPoint = cpl1
			' Both halves are written into this one list; its name carries the first half's count.
			newStudrailPositionList = New StudrailPositions($"{"O"}{nTemp.ToString}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
			For i As Integer = 0 To contourList.Count - 1
				If contourList(i).GetType Is GetType(LineConturPoint) Then
					cpArcLast = Nothing : cpLineLast = CType(contourList(i), LineConturPoint)
				ElseIf contourList(i).GetType Is GetType(ArcConturPoint) Then
					cpLineLast = Nothing : cpArcLast = CType(contourList(i), ArcConturPoint)
				ElseIf contourList(i).GetType Is GetType(ConturPoint) Then
					If cpLineLast IsNot Nothing Then
						' Line
						Dim dl As Double = contourList(i).x - cpLineLast.x
						Dim srPos As Vector2D = VectorGeo.GetPointOnLineWithDistance(cpLineLast.Startpoint, cpLineLast.Endpoint, dl)
						Dim srp As New StudrailPosition(srPos, CType((cpLineLast.Endpoint - cpLineLast.Startpoint).Normal, Vector2D))
						newStudrailPositionList.PositionList.Add(srp)
					ElseIf cpArcLast IsNot Nothing Then
						' Arc
						Dim winkel As Double = (contourList(i).x - cpArcLast.x) * 360 / (Math.PI * cpArcLast.Radius * 2)
						Dim srPos As Vector2D = cpArcLast.Startpoint - cpArcLast.Midpoint
						srPos.Rotate(winkel)
						srPos += cpArcLast.Midpoint
						Dim dir As New Vector2D(1, 0)
						dir.Rotate(cpArcLast.StartAngleDEG + winkel)
						dir.Normalize()
						Dim srp As New StudrailPosition(srPos, dir)
						newStudrailPositionList.PositionList.Add(srp)
					End If
				End If
			Next
			contourList.Clear()

			' Second half contour, mirrored through the origin, taking the remaining rails.
			Dim cp0_2 As New LineConturPoint(0, -(aInMin - bIn) / 2, bInMin2, -aInMin2, bInMin2) : contourList.Add(cp0_2)
			Dim cpa1_2 As New ArcConturPoint(cp0_2.Length, -aInMin2, bInMin2, bInMin2, -aInMin2, 0, 90.0, 270) : contourList.Add(cpa1_2)
			Dim cpl1_2 As New LineConturPoint(cpa1_2.x + cpa1_2.Length, -aInMin2, -bInMin2, -(aInMin - bIn) / 2, -bInMin2) : contourList.Add(cpl1_2)
			' Länge eines Abstand der Nägel
			nTemp = _fixedCount - nTemp
			delta = umfang / nTemp
			l0 = delta / 2
			' Definiton der Näogelanzahl
			For nagelCount As Integer = 0 To nTemp - 1
				contourList.Add(New ConturPoint(l0))
				l0 += delta
				l0 = l0 Mod umfang
			Next
			contourList.Sort()

			cpArcLast = Nothing : cpLineLast = cpl1_2
			For i As Integer = 0 To contourList.Count - 1
				If contourList(i).GetType Is GetType(LineConturPoint) Then
					cpArcLast = Nothing : cpLineLast = CType(contourList(i), LineConturPoint)
				ElseIf contourList(i).GetType Is GetType(ArcConturPoint) Then
					cpLineLast = Nothing : cpArcLast = CType(contourList(i), ArcConturPoint)
				ElseIf contourList(i).GetType Is GetType(ConturPoint) Then
					If cpLineLast IsNot Nothing Then
						' Line
						Dim dl As Double = contourList(i).x - cpLineLast.x
						Dim srPos As Vector2D = VectorGeo.GetPointOnLineWithDistance(cpLineLast.Startpoint, cpLineLast.Endpoint, dl)
						Dim srp As New StudrailPosition(srPos, CType((cpLineLast.Endpoint - cpLineLast.Startpoint).Normal, Vector2D))
						newStudrailPositionList.PositionList.Add(srp)
					ElseIf cpArcLast IsNot Nothing Then
						' Arc
						Dim winkel As Double = (contourList(i).x - cpArcLast.x) * 360 / (Math.PI * cpArcLast.Radius * 2)
						Dim srPos As Vector2D = cpArcLast.Startpoint - cpArcLast.Midpoint
						srPos.Rotate(winkel)
						srPos += cpArcLast.Midpoint
						Dim dir As New Vector2D(1, 0)
						dir.Rotate(cpArcLast.StartAngleDEG + winkel)
						dir.Normalize()
						Dim srp As New StudrailPosition(srPos, dir)
						newStudrailPositionList.PositionList.Add(srp)
					End If
				End If
			Next
		Else
			' Arc-only contour: its length is that of an arc of radius bOut/2 spanning roundAngle
			' degrees.
			Dim umfang As Double = bOut * Math.PI / 2 * roundAngle / 180
			Dim contourList As New List(Of ConturPoint)
			' The first arc spans -roundAngle/2 to roundAngle/2 and its start point is turned
			' (180-roundAngle)/2 about the centre to match; a round angle of 120 gives -60 to 60
			' and a 30° turn.
			Dim cpaStart As New ArcConturPoint(0, aInMin2, -bInMin2, bInMin2, aInMin2, 0, -roundAngle / 2, roundAngle / 2.0)
			cpaStart.Startpoint.RotateAt((180 - roundAngle) / 2, cpaStart.Midpoint)
			contourList.Add(cpaStart)
			' Half the rails go on this arc (halves rounded to even), the rest on the opposite
			' arc.
			Dim n1 As Integer = CInt(_fixedCount / 2)
			' Länge eines Abstand der Nägel
			Dim delta = umfang / n1
			Dim l0 As Double = delta / 2
			' Definiton der Näogelanzahl
			For nagelCount As Integer = 0 To n1 - 1
				contourList.Add(New ConturPoint(l0))
				l0 += delta
				l0 = l0 Mod umfang
			Next
			contourList.Sort()

			Dim cpArcLast As ArcConturPoint = Nothing
			Dim cpLineLast As LineConturPoint = Nothing
			newStudrailPositionList = New StudrailPositions($"{"O"}{n1.ToString}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
			For i As Integer = 0 To contourList.Count - 1
				If contourList(i).GetType Is GetType(LineConturPoint) Then
					cpArcLast = Nothing : cpLineLast = CType(contourList(i), LineConturPoint)
				ElseIf contourList(i).GetType Is GetType(ArcConturPoint) Then
					cpLineLast = Nothing : cpArcLast = CType(contourList(i), ArcConturPoint)
				ElseIf contourList(i).GetType Is GetType(ConturPoint) Then
					If cpLineLast IsNot Nothing Then
						' Line
						Dim dl As Double = contourList(i).x - cpLineLast.x
						Dim srPos As Vector2D = VectorGeo.GetPointOnLineWithDistance(cpLineLast.Startpoint, cpLineLast.Endpoint, dl)
						Dim srp As New StudrailPosition(srPos, CType((cpLineLast.Endpoint - cpLineLast.Startpoint).Normal, Vector2D))
						newStudrailPositionList.PositionList.Add(srp)
					ElseIf cpArcLast IsNot Nothing Then
						' Arc
						Dim winkel As Double = (contourList(i).x - cpArcLast.x) * 360 / (Math.PI * cpArcLast.Radius * 2)
						Dim srPos As Vector2D = cpArcLast.Startpoint - cpArcLast.Midpoint
						srPos.Rotate(winkel)
						srPos += cpArcLast.Midpoint
						Dim dir As New Vector2D(1, 0)
						dir.Rotate(cpArcLast.StartAngleDEG + winkel)
						dir.Normalize()
						Dim srp As New StudrailPosition(srPos, dir)
						newStudrailPositionList.PositionList.Add(srp)
					End If
				End If
			Next
			contourList.Clear()

			' The opposite arc spans 90 plus the half gap to 270 minus it; with a round angle of
			' 120 that is 120 to 240.
			Dim cpaEnd As New ArcConturPoint(0, -aInMin2, bInMin2, bInMin2, -aInMin2, 0, 90 + (180 - roundAngle) / 2, 270 - (180 - roundAngle) / 2)
			cpaEnd.Startpoint.RotateAt((180 - roundAngle) / 2, cpaEnd.Midpoint)
			contourList.Add(cpaEnd)
			' Länge eines Abstand der Nägel
			n1 = _fixedCount - n1
			delta = umfang / n1
			l0 = delta / 2
			' Definiton der Näogelanzahl
			For nagelCount As Integer = 0 To n1 - 1
				contourList.Add(New ConturPoint(l0))
				l0 += delta
				l0 = l0 Mod umfang
			Next
			contourList.Sort()

			cpArcLast = Nothing : cpLineLast = Nothing
			For i As Integer = 0 To contourList.Count - 1
				If contourList(i).GetType Is GetType(LineConturPoint) Then
					cpArcLast = Nothing : cpLineLast = CType(contourList(i), LineConturPoint)
				ElseIf contourList(i).GetType Is GetType(ArcConturPoint) Then
					cpLineLast = Nothing : cpArcLast = CType(contourList(i), ArcConturPoint)
				ElseIf contourList(i).GetType Is GetType(ConturPoint) Then
					If cpLineLast IsNot Nothing Then
						' Line
						Dim dl As Double = contourList(i).x - cpLineLast.x
						Dim srPos As Vector2D = VectorGeo.GetPointOnLineWithDistance(cpLineLast.Startpoint, cpLineLast.Endpoint, dl)
						Dim srp As New StudrailPosition(srPos, CType((cpLineLast.Endpoint - cpLineLast.Startpoint).Normal, Vector2D))
						newStudrailPositionList.PositionList.Add(srp)
					ElseIf cpArcLast IsNot Nothing Then
						' Arc
						Dim winkel As Double = (contourList(i).x - cpArcLast.x) * 360 / (Math.PI * cpArcLast.Radius * 2)
						Dim srPos As Vector2D = cpArcLast.Startpoint - cpArcLast.Midpoint
						srPos.Rotate(winkel)
						srPos += cpArcLast.Midpoint
						Dim dir As New Vector2D(1, 0)
						dir.Rotate(cpArcLast.StartAngleDEG + winkel)
						dir.Normalize()
						Dim srp As New StudrailPosition(srPos, dir)
						newStudrailPositionList.PositionList.Add(srp)
					End If
				End If
			Next
		End If

		' Turns the rails back when the column is taller than wide.
		If Me._Position.Geometry.Column.a(Linear.mm) < Me._Position.Geometry.Column.b(Linear.mm) Then
			Dim middle As New PointD()
			For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
				newStudrailPositionList.PositionList(i).InsertPoint.Rotate(90)
				newStudrailPositionList.PositionList(i).Direction.Rotate(90)
			Next
		End If
	End Sub

#End Region

#End Region

#Region "SteelShearHead"

	''' <summary>
	''' Steel shear head: the same two candidate kinds as case 1 are built over the head's square
	''' size; a blade column uses the shared case 1 blade layout with the head.
	''' </summary>
	Private Sub CreateManualStudrailPositionsSteelShearHead(ByVal steelShearHead As ISSHProperties)
		If _BladeColumn IsNot Nothing AndAlso _BladeColumn.IsBladeColumn() Then
			Me.CreateManualStudrailPositionsCase1andSteelShearHeadBladeColumn(steelShearHead)
			Exit Sub
		End If

		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortSteelShearHead)
		CreateOrthogonalManualStudrailPositionsRectangleColumn(ColumnSideEnum.Right Or ColumnSideEnum.Left Or ColumnSideEnum.Top Or ColumnSideEnum.Bottom, eScrt, Nothing, steelShearHead)
		CreateCircleManualStudrailPositionsRectangleColumn(0, 360 / _fixedCount, eScrt, steelShearHead)
		' Sorts the radial candidate, the last list assigned to newStudrailPositionList, once
		' more.
		If eScrt IsNot Nothing Then eScrt()
	End Sub

	Private Sub EdgeSortSteelShearHead()
		newStudrailPositionList.PositionList.Sort()
	End Sub

#End Region

#Region "BladeColumn"

	''' <summary>
	''' Builds a side set from the edge flags: every side without a free edge is included.
	''' </summary>
	Private Function GetSide() As ColumnSideEnum
		Dim sides As ColumnSideEnum = CType(0, ColumnSideEnum)
		If Not _Position.Geometry.Column.IsEdgeUp Then
			sides = sides Or ColumnSideEnum.Top
		End If
		If Not _Position.Geometry.Column.IsEdgeDown Then
			sides = sides Or ColumnSideEnum.Bottom
		End If
		If Not _Position.Geometry.Column.IsEdgeLeft Then
			sides = sides Or ColumnSideEnum.Left
		End If
		If Not _Position.Geometry.Column.IsEdgeRight Then
			sides = sides Or ColumnSideEnum.Right
		End If
		Return sides
	End Function

	''' <summary>
	''' Deep copy of a side list, nulls kept, including ElementCount, so that distribution can sort
	''' and change counts without affecting the caller's lists, which are reused for every
	''' candidate.
	''' </summary>
	Private Function Clone(ByVal columnSides As List(Of ColumSide)) As List(Of ColumSide)
		Dim result As New List(Of ColumSide)
		For Each side As ColumSide In columnSides
			If side Is Nothing Then
				result.Add(Nothing)
				Continue For
			End If
			Dim pA As PointD = If(side.pA Is Nothing, Nothing, New PointD(side.pA.X, side.pA.Y))
			Dim pE As PointD = If(side.pE Is Nothing, Nothing, New PointD(side.pE.X, side.pE.Y))
			Dim direction As Vector2D = If(side.Direction Is Nothing, Nothing, New Vector2D(side.Direction.X, side.Direction.Y))
			Dim copy As New ColumSide(pA, pE, direction, side.Weighting)
			copy.ElementCount = side.ElementCount
			result.Add(copy)
		Next
		Return result
	End Function

	''' <summary>
	''' Group placement without a steel shear head.
	''' </summary>
	Private Sub CreateStudrailPositions(ByVal currentColumnSideList As List(Of ColumSide), ByVal fixedCount As Integer, ByVal sides As ColumnSideEnum, ByVal DiagonalsCount As Integer, ByVal optimizeArrangement As Boolean)
		CreateStudrailPositions(currentColumnSideList, fixedCount, sides, DiagonalsCount, Nothing, optimizeArrangement)
	End Sub

	''' <summary>
	''' Places fixedCount rails for one group of sides into newStudrailPositionList: diagonals, then
	''' weighted side rails, then edge and opening filters, rebuilding in a scratch list with a
	''' growing count until enough survive; unlike the orthogonal builder there is no 500 cap and no
	''' EdgeSort.
	''' </summary>
	Private Sub CreateStudrailPositions(ByVal currentColumnSideList As List(Of ColumSide), ByVal fixedCount As Integer, ByVal sides As ColumnSideEnum, ByVal DiagonalsCount As Integer, ByVal steelShearHead As ISSHProperties, ByVal optimizeArrangement As Boolean)
		Dim n As Integer = 0
		Dim nTemp As Integer = fixedCount
		Dim tempStudrailPositionList As New StudrailPositions("Tmp")
		' Works on a copy so the sorts and counts below leave the caller's side list unchanged.
		currentColumnSideList = Me.Clone(currentColumnSideList)
		Do While tempStudrailPositionList.PositionList.Count < fixedCount
			tempStudrailPositionList.PositionList.Clear()
			' Diagonals are capped by _fixedCount against the scratch list's count, not by this
			' group's fixedCount.
			CreateDiagonals(sides, DiagonalsCount, tempStudrailPositionList, steelShearHead)
			n = tempStudrailPositionList.PositionList.Count

			Dim SumWeighting As Double = 0.0
			For i As Integer = 0 To currentColumnSideList.Count - 1
				SumWeighting += currentColumnSideList(i).Weighting
			Next
			' Same weighted floor and top-up as the orthogonal builder, applied to this group's
			' sides and trial count.
			Dim diffStudrailCount As Integer = CInt(Math.Floor((nTemp - n) / SumWeighting))
			For i As Integer = 0 To currentColumnSideList.Count - 1
				currentColumnSideList(i).ElementCount = CInt(Math.Floor(diffStudrailCount * currentColumnSideList(i).Weighting))
				n += currentColumnSideList(i).ElementCount
			Next
			If n < nTemp Then
				Do
					currentColumnSideList.Sort()
					currentColumnSideList(0).ElementCount += 1
					n += 1
				Loop While n <> nTemp
			End If
			CreateElementsOnSides(currentColumnSideList, tempStudrailPositionList, optimizeArrangement)

			For i As Integer = tempStudrailPositionList.PositionList.Count - 1 To 0 Step -1
				If Not IsRailOnEdgesAllowed(tempStudrailPositionList.PositionList(i)) Then tempStudrailPositionList.PositionList.Remove(tempStudrailPositionList.PositionList(i))
			Next
			RemoveStudrailOnOpening(tempStudrailPositionList)
			nTemp += 1
		Loop
		' Only the surviving positions are appended; several groups can be written into the same
		' candidate this way.
		For i As Integer = 0 To tempStudrailPositionList.PositionList.Count - 1
			newStudrailPositionList.PositionList.Add(tempStudrailPositionList.PositionList(i))
		Next
	End Sub

	''' <summary>
	''' Blade layout for case 1 without a steel shear head.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase1BladeColumn()
		CreateManualStudrailPositionsCase1andSteelShearHeadBladeColumn(Nothing)
	End Sub

	''' <summary>
	''' Blade column in the interior, optionally with a shear head: the outline is split into groups
	''' (right and left halves, bottom and top halves, or four quadrants, by which blade directions
	''' are set), each filled by CreateStudrailPositions into shared candidate lists.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase1andSteelShearHeadBladeColumn(ByVal steelShearHead As ISSHProperties)
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		If steelShearHead IsNot Nothing Then
			a = steelShearHead.A.Value(Linear.mm)
			b = a
		End If
		Dim a1 As Double = _BladeColumn.a1
		Dim b1 As Double = _BladeColumn.b1
		If _PerimeterDimension IsNot Nothing Then
			' With a perimeter dimension, the blade lengths are capped at a0 and b0.
			a1 = Math.Min(a1, _PerimeterDimension.a0)
			b1 = Math.Min(b1, _PerimeterDimension.b0)
		End If
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2
		Dim a12 As Double = a1 / 2
		Dim b12 As Double = b1 / 2
		Dim p1, p2 As PointD
		Dim maxAB As Double = Math.Max(a, b)
		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase1)

		If _BladeColumn.IsABladeColumn And Not _BladeColumn.IsBBladeColumn Then
			Dim rightSideList As New List(Of ColumSide)
			Dim leftSideList As New List(Of ColumSide)
			' Weightings here are relative to the larger of half the blade length a1 and the
			' column depth b.
			maxAB = Math.Max(a12, b)
			p1 = New PointD((a - a1) / 2, -b2) : p2 = New PointD(a2, -b2)
			rightSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, -b2) : p2 = New PointD(a2, b2)
			rightSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, b2) : p2 = New PointD((a - a1) / 2, b2)
			rightSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, -b2) : p2 = New PointD(-(a - a1) / 2, -b2)
			leftSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, b2) : p2 = New PointD(-a2, -b2)
			leftSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-(a - a1) / 2, b2) : p2 = New PointD(-a2, b2)
			leftSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))

			' Math.Round with 0 digits rounds halves to even, so 5 rails split 2 right and 3 left,
			' while 7 split 4 and 3.
			Dim rightCount As Integer = CInt(Math.Round(_fixedCount / 2, 0))
			Dim leftCount As Integer = _fixedCount - rightCount
			For k As Integer = 1 To _maxDiagonalsCount
				Dim dInfo As String = String.Empty
				If k > 1 Then dInfo = $" ({k}D)"
				' As in the orthogonal builder, one candidate per diagonal count and, with a
				' maximum rail distance, a second one with optimized spacing; each candidate holds
				' both halves.
				For l As Integer = 1 To CInt(IIf(_maxStudRailDistance > 0, 2, 1))
					newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
					CreateStudrailPositions(rightSideList, rightCount, ColumnSideEnum.Right Or ColumnSideEnum.Top Or ColumnSideEnum.Bottom, k, steelShearHead, l = 2)
					CreateStudrailPositions(leftSideList, leftCount, ColumnSideEnum.Left Or ColumnSideEnum.Top Or ColumnSideEnum.Bottom, k, steelShearHead, l = 2)
					If eScrt IsNot Nothing Then eScrt()
				Next
			Next
		ElseIf Not _BladeColumn.IsABladeColumn And _BladeColumn.IsBBladeColumn Then
			' Blade along b only: bottom and top groups share the rails, weighted against the
			' larger of a and half of b1.
			Dim bottomSideList As New List(Of ColumSide)
			Dim topSideList As New List(Of ColumSide)
			maxAB = Math.Max(a, b12)
			p1 = New PointD(-a2, -b2) : p2 = New PointD(a2, -b2)
			bottomSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, -b2) : p2 = New PointD(a2, -(b - b1) / 2)
			bottomSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, -(b - b1) / 2) : p2 = New PointD(-a2, -b2)
			topSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, b2) : p2 = New PointD(-a2, b2)
			topSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, (b - b1) / 2) : p2 = New PointD(a2, b2)
			bottomSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, (b - b1) / 2) : p2 = New PointD(-a2, b2)
			topSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))

			' Same rounding of halves as the a-blade branch.
			Dim bottomCount As Integer = CInt(Math.Round(_fixedCount / 2, 0))
			Dim topCount As Integer = _fixedCount - bottomCount
			For k As Integer = 1 To _maxDiagonalsCount
				Dim dInfo As String = String.Empty
				If k > 1 Then dInfo = $" ({k}D)"
				For l As Integer = 1 To CInt(IIf(_maxStudRailDistance > 0, 2, 1))
					newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
					CreateStudrailPositions(bottomSideList, bottomCount, ColumnSideEnum.Left Or ColumnSideEnum.Right Or ColumnSideEnum.Bottom, k, steelShearHead, l = 2)
					CreateStudrailPositions(topSideList, topCount, ColumnSideEnum.Left Or ColumnSideEnum.Right Or ColumnSideEnum.Top, k, steelShearHead, l = 2)
					If eScrt IsNot Nothing Then eScrt()
				Next
			Next
		Else
			' Both blade directions: four quadrant groups with two sides each, weighted against
			' the larger of half a1 and half b1.
			Dim bottomRightSideList As New List(Of ColumSide)
			Dim bottomLeftSideList As New List(Of ColumSide)
			Dim topRightSideList As New List(Of ColumSide)
			Dim topLeftSideList As New List(Of ColumSide)
			maxAB = Math.Max(a12, b12)
			p1 = New PointD((a - a1) / 2, -b2) : p2 = New PointD(a2, -b2)
			bottomRightSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, -b2) : p2 = New PointD(a2, -(b - b1) / 2)
			bottomRightSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, b2) : p2 = New PointD((a - a1) / 2, b2)
			topRightSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(a2, (b - b1) / 2) : p2 = New PointD(a2, b2)
			topRightSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, b2) : p2 = New PointD(-(a - a1) / 2, b2)
			topLeftSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, (b - b1) / 2) : p2 = New PointD(-a2, b2)
			topLeftSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, -b2) : p2 = New PointD(-(a - a1) / 2, -b2)
			bottomLeftSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
			p1 = New PointD(-a2, -(b - b1) / 2) : p2 = New PointD(-a2, -b2)
			bottomLeftSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))

			' The quadrants take their shares one after another; 10 rails give 2 bottom-right,
			' CInt(8/3) = 3 top-right, CInt(5/2) = 2 top-left with halves rounded to even, and 3
			' bottom-left.
			Dim bottomRightCount As Integer = CInt(Math.Round(_fixedCount / 4, 0))
			Dim topRightCount As Integer = Math.Max(0, CInt((_fixedCount - bottomRightCount) / 3))
			Dim topLeftCount As Integer = Math.Max(0, CInt((_fixedCount - bottomRightCount - topRightCount) / 2))
			Dim bottomLeftCount As Integer = Math.Max(0, _fixedCount - bottomRightCount - topRightCount - topLeftCount)
			For k As Integer = 1 To _maxDiagonalsCount
				Dim dInfo As String = String.Empty
				If k > 1 Then dInfo = $" ({k}D)"
				For l As Integer = 1 To CInt(IIf(_maxStudRailDistance > 0, 2, 1))
					newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
					CreateStudrailPositions(bottomRightSideList, bottomRightCount, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, k, steelShearHead, l = 2)
					CreateStudrailPositions(topRightSideList, topRightCount, ColumnSideEnum.Right Or ColumnSideEnum.Top, k, steelShearHead, l = 2)
					CreateStudrailPositions(topLeftSideList, topLeftCount, ColumnSideEnum.Left Or ColumnSideEnum.Top, k, steelShearHead, l = 2)
					CreateStudrailPositions(bottomLeftSideList, bottomLeftCount, ColumnSideEnum.Left Or ColumnSideEnum.Bottom, k, steelShearHead, l = 2)
					If eScrt IsNot Nothing Then eScrt()
				Next
			Next
		End If
		' Sorts the last candidate once more after all loops.
		If eScrt IsNot Nothing Then eScrt()
	End Sub

	''' <summary>
	''' Blade column with a free edge, laid out with the top open: bottom-right and bottom-left
	''' groups share the rails, one 45° corner rail is added at a top corner when the edge angle
	''' reaches 45°, and the result is mirrored to the actual edge.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase2BladeColumn()
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		Dim a1 As Double = _BladeColumn.a1
		Dim b1 As Double = _BladeColumn.b1
		If _PerimeterDimension IsNot Nothing Then
			' With a perimeter dimension, blade lengths are capped at a0 and b0.
			a1 = Math.Min(a1, _PerimeterDimension.a0)
			b1 = Math.Min(b1, _PerimeterDimension.b0)
		End If
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2
		Dim a12 As Double = a1 / 2
		Dim b12 As Double = b1 / 2
		Dim p1, p2 As PointD
		Dim maxAB As Double = Math.Max(a, b)
		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase1)
		Dim rightSideList As New List(Of ColumSide)
		Dim leftSideList As New List(Of ColumSide)
		' Weightings are relative to the larger of half a1 and b1.
		maxAB = Math.Max(a12, b1)
		p1 = New PointD((a - a1) / 2, -b2) : p2 = New PointD(a2, -b2)
		rightSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(a2, -b2) : p2 = New PointD(a2, -b2 + b1)
		rightSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(-a2, -b2) : p2 = New PointD(-(a - a1) / 2, -b2)
		leftSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(-a2, -b2 + b1) : p2 = New PointD(-a2, -b2)
		leftSideList.Add(New ColumSide(p1, p2, New Vector2D(-1, 0), Geo.Distance(p1, p2) / maxAB))

		' Halves are split with rounding to even: 5 rails give 2 right and 3 left.
		Dim rightCount As Integer = CInt(Math.Round(_fixedCount / 2, 0))
		Dim leftCount As Integer = Math.Max(0, _fixedCount - rightCount)
		For k As Integer = 1 To _maxDiagonalsCount
			Dim dInfo As String = String.Empty
			If k > 1 Then dInfo = $" ({k}D)"
			For l As Integer = 1 To CInt(IIf(_maxStudRailDistance > 0, 2, 1))
				Dim currentRightCount As Integer = rightCount
				Dim currentLeftCount As Integer = leftCount
				newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
				' The extra corner rail comes out of the half on its side of the column, so the
				' candidate's total stays at the two group counts.
				If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) > 44.999 Then
					If (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) > 44.999) Or (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) < -44.999) Then
						Dim srp As New StudrailPosition(New Vector2D(a2, b2), New Vector2D(1, 0)) : srp.Direction.Rotate(45)
						newStudrailPositionList.PositionList.Add(srp)
						currentRightCount = Math.Max(0, currentRightCount - 1)
					Else
						Dim srp As New StudrailPosition(New Vector2D(-a2, b2), New Vector2D(0, 1)) : srp.Direction.Rotate(45)
						newStudrailPositionList.PositionList.Add(srp)
						currentLeftCount = Math.Max(0, currentLeftCount - 1)
					End If
				End If
				CreateStudrailPositions(rightSideList, currentRightCount, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, k, l = 2)
				CreateStudrailPositions(leftSideList, currentLeftCount, ColumnSideEnum.Left Or ColumnSideEnum.Bottom, k, l = 2)
				' Same reflections as EdgeSortCase9, applied directly to the list built in this
				' pass.
				If _Position.Geometry.Column.IsEdgeDown Then
					Dim middle As New PointD()
					For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 0)
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 0)
					Next
				ElseIf _Position.Geometry.Column.IsEdgeLeft Then
					Dim middle As New PointD()
					For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 135)
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 135)
					Next
				ElseIf _Position.Geometry.Column.IsEdgeRight Then
					Dim middle As New PointD()
					For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 45)
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 45)
					Next
				End If
				' Sorts each candidate after mirroring.
				If eScrt IsNot Nothing Then eScrt()
			Next
		Next
		If eScrt IsNot Nothing Then eScrt()
	End Sub

	''' <summary>
	''' Blade column with a free edge to the left or right, laid out with the left side open: bottom
	''' and top groups on the right part of the column, one 45° rail at a left corner when the c
	''' angle reaches 45°, mirrored about 90° for a right edge.
	''' </summary>
	Private Sub CreateManualStudrailPositionsCase3BladeColumn()
		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)
		Dim a1 As Double = _BladeColumn.a1
		Dim b1 As Double = _BladeColumn.b1
		If _Position.Common.UnitCase = 8 Then
			b = a
		End If
		Dim a2 As Double = a / 2
		Dim b2 As Double = b / 2
		Dim a12 As Double = a1 / 2
		Dim b12 As Double = b1 / 2
		Dim p1, p2 As PointD
		Dim maxAB As Double = Math.Max(a, b)
		Dim eScrt As New EdgeSortCase(AddressOf EdgeSortCase1)
		Dim bottomSideList As New List(Of ColumSide)
		Dim topSideList As New List(Of ColumSide)
		maxAB = Math.Max(a12, b12)
		' The horizontal pieces start a1 in from the right corner, so their length is a1 itself.
		p1 = New PointD(a / 2 - a1, -b2) : p2 = New PointD(a2, -b2)
		bottomSideList.Add(New ColumSide(p1, p2, New Vector2D(0, -1), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(a2, -b2) : p2 = New PointD(a2, -(b - b1) / 2)
		bottomSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(a2, b2) : p2 = New PointD(a / 2 - a1, b2)
		topSideList.Add(New ColumSide(p1, p2, New Vector2D(0, 1), Geo.Distance(p1, p2) / maxAB))
		p1 = New PointD(a2, (b - b1) / 2) : p2 = New PointD(a2, b2)
		topSideList.Add(New ColumSide(p1, p2, New Vector2D(1, 0), Geo.Distance(p1, p2) / maxAB))

		' Halves are split with rounding to even, the bottom group taking the rounded share.
		Dim bottomCount As Integer = CInt(Math.Round(_fixedCount / 2, 0))
		Dim topCount As Integer = Math.Max(0, _fixedCount - bottomCount)
		For k As Integer = 1 To _maxDiagonalsCount
			Dim dInfo As String = String.Empty
			If k > 1 Then dInfo = $" ({k}D)"
			For l As Integer = 1 To CInt(IIf(_maxStudRailDistance > 0, 2, 1))
				Dim currentBottomCount As Integer = bottomCount
				Dim currentTopCount As Integer = topCount
				newStudrailPositionList = New StudrailPositions($"{"M"}{_fixedCount}{dInfo}") : _ListOfStudrailPositions.Add(newStudrailPositionList)
				' The extra corner rail, at the top-left or bottom-left corner, is taken from the
				' count of the group on its side.
				If Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) > 44.999 Then
					If (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) > 44.999) Or (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) < -44.999) Then
						Dim srp As New StudrailPosition(New Vector2D(-a2, b2), New Vector2D(0, 1)) : srp.Direction.Rotate(45)
						newStudrailPositionList.PositionList.Add(srp)
						currentTopCount = Math.Max(0, currentTopCount - 1)
					Else
						Dim srp As New StudrailPosition(New Vector2D(-a2, -b2), New Vector2D(-1, 0)) : srp.Direction.Rotate(45)
						newStudrailPositionList.PositionList.Add(srp)
						currentBottomCount = Math.Max(0, currentBottomCount - 1)
					End If
				End If
				CreateStudrailPositions(bottomSideList, currentBottomCount, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, k, l = 2)
				CreateStudrailPositions(topSideList, currentTopCount, ColumnSideEnum.Right Or ColumnSideEnum.Top, k, l = 2)
				' A right free edge flips the left-open layout about the 90° axis through the
				' origin.
				If _Position.Geometry.Column.IsEdgeRight Then
					Dim middle As New PointD()
					For i As Integer = 0 To newStudrailPositionList.PositionList.Count - 1
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).InsertPoint, middle, 90)
						VectorGeo.Mirror(newStudrailPositionList.PositionList(i).Direction, middle, 90)
					Next
				End If
				If eScrt IsNot Nothing Then eScrt()
			Next
		Next
		If eScrt IsNot Nothing Then eScrt()
	End Sub

#End Region

#Region "Column sides allowed"

	''' <summary>
	''' An e angle below 0.1° in magnitude always allows rails on the left side; otherwise allowed
	''' for a top edge with negative angle or a bottom edge with positive angle.
	''' </summary>
	Protected Function RailsOnLeftCulomnSideAllow() As Boolean
		If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) < 0.1 Then Return True
		Return (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) < 0) Or (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) > 0)
	End Function

	''' <summary>
	''' Mirror of the left-side rule: a top edge with positive angle or a bottom edge with negative
	''' angle allows rails on the right.
	''' </summary>
	Protected Function RailsOnRightCulomnSideAllow() As Boolean
		If Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) < 0.1 Then Return True
		Return (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) > 0) Or (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(Degree.DEG) < 0)
	End Function

	''' <summary>
	''' Top side uses the c angle: allowed when near zero, for a left edge with positive angle, or
	''' for a right edge with negative angle.
	''' </summary>
	Protected Function RailsOnTopCulomnSideAllow() As Boolean
		If Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) < 0.1 Then Return True
		Return (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) > 0) Or (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) < 0)
	End Function

	''' <summary>
	''' Bottom side: allowed when the c angle is near zero, for a left edge with negative angle, or
	''' for a right edge with positive angle.
	''' </summary>
	Protected Function RailsOnBottomCulomnSideAllow() As Boolean
		If Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) < 0.1 Then Return True
		Return (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) < 0) Or (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(Degree.DEG) > 0)
	End Function

#End Region

	''' <summary>
	''' Extra corner fan for the orthogonal builder: ColumnSides names the two sides meeting at the
	''' corner and MaxDiagonalsCount limits how many rails it may get, 1 unless set.
	''' </summary>
	Private Class AdditionalDiagonals
		Public Property ColumnSides As ColumnSideEnum
		Public Property MaxDiagonalsCount As Integer = 1
		Public Sub New(ByVal columnSides As ColumnSideEnum)
			Me.ColumnSides = columnSides
		End Sub
	End Class

	''' <summary>
	''' One column side for weighted rail distribution: pA to pE along the outline, Direction the
	''' outward normal given to its rails, Weighting its share factor and ElementCount the rails
	''' assigned to it.
	''' </summary>
	<Serializable()>
	Private Class ColumSide
		Implements IComparable(Of ColumSide)
		Public Property pA() As PointD
			Get
				Return m_pA
			End Get
			Set(value As PointD)
				m_pA = value
			End Set
		End Property
		Private m_pA As PointD
		Public Property pE() As PointD
			Get
				Return m_pE
			End Get
			Set(value As PointD)
				m_pE = value
			End Set
		End Property
		Private m_pE As PointD
		Public Property Direction() As Vector2D
			Get
				Return m_Direction
			End Get
			Set(value As Vector2D)
				m_Direction = value
			End Set
		End Property
		Private m_Direction As Vector2D
		Public Property Weighting() As Double
			Get
				Return m_Weighting
			End Get
			Set(value As Double)
				m_Weighting = value
			End Set
		End Property
		Private m_Weighting As Double
		Public Property ElementCount() As Integer
			Get
				Return m_ElementCount
			End Get
			Set(value As Integer)
				m_ElementCount = value
			End Set
		End Property
		Private m_ElementCount As Integer
		Public ReadOnly Property Length() As Double
			Get
				Return m_Length
			End Get
		End Property
		Private m_Length As Double
		Public Sub New(ByVal pA As PointD, ByVal pE As PointD, ByVal direction As Vector2D, ByVal weighting As Double)
			m_pA = pA
			m_pE = pE
			m_Direction = direction
			m_Weighting = weighting
			' Length is computed once here; later changes to pA or pE through the setters do not
			' update it.
			m_Length = Geo.Distance(m_pA, m_pE)
		End Sub
		''' <summary>
		''' Orders sides by rails per unit of weight, ascending, so after Sort the entry at index 0
		''' is the side most in need of another rail.
		''' </summary>
		Public Function CompareTo(ByVal other As ColumSide) As Integer Implements IComparable(Of ColumSide).CompareTo
			If other Is Me Then Return 0
			' Example: a side with 1 rail and weight 0.5 gives 2, one with 1 rail and weight 1
			' gives 1, so the second sorts first; a weight of 0 makes the ratio infinite or not a
			' number.
			Dim v As Double = Me.ElementCount / Me.Weighting
			Dim v1 As Double = other.ElementCount / other.Weighting
			Return v.CompareTo(v1)
		End Function
	End Class

End Class
