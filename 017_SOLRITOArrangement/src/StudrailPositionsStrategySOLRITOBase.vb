' Serves as the abstract base for strategies that fill a caller-supplied list of studrail position
' groups for one HDBPosition. Callers first run one of the Init overloads, which store the
' position, rail length and limits. They then call a public CreatePositions, which clears the
' caller's list and hands control to the abstract overload a subclass implements. The subclass
' adds groups to that same list object. Protected helpers then trim that list: they remove rails
' whose segment crosses the tangent lines from the origin to an opening, and they reject rails
' whose outline lies beyond a slanted column edge.
Imports ASFrame.Extensions
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Math
Imports SellaVia.Measurement


Public MustInherit Class StudrailPositionsStrategySOLRITOBase
	Implements IStudrailPositionsStrategySOLRITO

#Region "Fields"

       Protected _Position As HDBPosition = Nothing
       ''' <summary>
       ''' Stays True unless the Init overload that takes an arrangement name sets it.
       ''' </summary>
       Protected _isAuto As Boolean = True
	''' <summary>
	''' Holds the caller's own list, stored by CreatePositions. Subclasses and helpers add to it and
	''' remove from it directly.
	''' </summary>
	Protected _ListOfStudrailPositions As List(Of IStudrailPositions)
	''' <summary>
	''' Only the Init overload that takes fixedCount assigns this field.
	''' </summary>
	Protected _fixedCount As Integer
	Protected _StudrailLength As Double
	Protected _BladeColumn As IBladeColumn = Nothing
	Protected _maxDiagonalsCount As Integer
	Protected _PerimeterDimension As IPerimeterDimensions
	Protected m_serviceContainer As IApplicationService
	Protected _maxStudRailDistance As Double

#End Region  ' Fields

	Protected Sub New(serviceContainer As IApplicationService)
		m_serviceContainer = serviceContainer
	End Sub

	Protected MustOverride Sub CreatePositions()
	Protected MustOverride Sub CreatePositions(steelShearHead As ISSHProperties)

	Public Sub Init(position As HDBPosition, studrailLength As Double, maxDiagonalsCount As Integer, maxStudRailDistance As Double) Implements IStudrailPositionsStrategySOLRITO.Init
		_Position = position
		_StudrailLength = studrailLength
		_maxDiagonalsCount = maxDiagonalsCount
		_maxStudRailDistance = maxStudRailDistance
	End Sub

	Public Sub Init(position As HDBPosition, arrangementName As String, studrailLength As Double, maxDiagonalsCount As Integer, maxStudRailDistance As Double) Implements IStudrailPositionsStrategySOLRITO.Init
		Init(position, studrailLength, maxDiagonalsCount, maxStudRailDistance)
		' The Contains test is case-sensitive. An empty name or "auto-4" gives True, while "Auto"
		' gives False.
		_isAuto = arrangementName.Length = 0 Or arrangementName.Contains("auto")
	End Sub

	Public Sub Init(position As HDBPosition, fixedCount As Integer, studrailLength As Double, maxDiagonalsCount As Integer, maxStudRailDistance As Double) Implements IStudrailPositionsStrategySOLRITO.Init
		Init(position, studrailLength, maxDiagonalsCount, maxStudRailDistance)
		_fixedCount = fixedCount
	End Sub

	Public Sub CreatePositions(listOfStudrailPositions As List(Of IStudrailPositions)) Implements IStudrailPositionsStrategySOLRITO.CreatePositions
		_ListOfStudrailPositions = listOfStudrailPositions
		' Any earlier content of the caller's list is discarded before the subclass refills it.
		_ListOfStudrailPositions.Clear()
		CreatePositions()
	End Sub

	Public Sub CreatePositions(listOfStudrailPositions As List(Of IStudrailPositions), steelShearHead As ISSHProperties) Implements IStudrailPositionsStrategySOLRITO.CreatePositions
		_ListOfStudrailPositions = listOfStudrailPositions
		_ListOfStudrailPositions.Clear()
		CreatePositions(steelShearHead)
	End Sub

	Protected Function GetBladeColumn() As IBladeColumn

		' When the service is missing, the value cached in _BladeColumn is returned unchanged.
		' CType throws if the strategy does not implement IBladeColumn. _PerimeterDimension is set
		' only when the strategy also implements IPerimeterDimensions.
		Dim service = m_serviceContainer.GetService(Of ICalculationService)
		If service IsNot Nothing Then
			_BladeColumn = CType(service.CalculationStrategy, IBladeColumn)
			If TypeOf service.CalculationStrategy Is IPerimeterDimensions Then
				_PerimeterDimension = CType(service.CalculationStrategy, IPerimeterDimensions)
			Else
				_PerimeterDimension = Nothing
			End If
		End If
		Return _BladeColumn

	End Function

	Protected Sub RemoveStudrailOnOpening()

		' With no openings, or a rail length under 0.0001, there is no segment to test, so the
		' list stays untouched.
		If _Position.Geometry.OpeningsList.Count = 0 Or _StudrailLength < 0.0001 Then Exit Sub

		For i As Integer = 0 To _ListOfStudrailPositions.Count - 1

			RemoveStudrailOnOpening(_ListOfStudrailPositions(i))

		Next

	End Sub

	Protected Sub RemoveStudrailOnOpening(studrailPositions As IStudrailPositions)

		If _Position.Geometry.OpeningsList.Count = 0 Or _StudrailLength < 0.0001 Then Exit Sub

		Dim nP1 As PointD = Nothing : Dim nP2 As PointD = Nothing
		Dim center As New PointD
		' For each opening, the two tangent points are taken from the origin. The rail segment is
		' then checked against the lines from the origin to those points.
		For i As Integer = 0 To _Position.Geometry.OpeningsList.Count - 1

			GetTangenteToOpening(_Position.Geometry.OpeningsList(i), nP1, nP2)

			If nP1 IsNot Nothing And nP2 IsNot Nothing Then
				' The loop walks backwards so that Remove does not shift entries that have not
				' been visited yet.
				For n As Integer = studrailPositions.PositionList.Count - 1 To 0 Step -1

					Dim p1 As New PointD(studrailPositions.PositionList(n).InsertPoint.X, studrailPositions.PositionList(n).InsertPoint.Y)
					' The end point is the insert point plus the unit direction times the rail
					' length. Direction (3,4) with length 200 gives an offset of (120,160).
					Dim vec As Vector2D = studrailPositions.PositionList(n).InsertPoint + (_StudrailLength * studrailPositions.PositionList(n).Direction / studrailPositions.PositionList(n).Direction.Abs)
					Dim p2 As New PointD(vec.X, vec.Y)

					' The rail is dropped when Mathe.CutSection reports more than 0.001 of cut
					' length against the opening's two tangent lines.
					If Mathe.CutSection.getCutSectionLength(p1, p2, center, nP1, center, nP2) > 0.001 Then
						studrailPositions.PositionList.Remove(studrailPositions.PositionList(n))

					End If

				Next

			End If

		Next

	End Sub

	Private Sub GetTangenteToOpening(opening As Opening, ByRef b1 As PointD, ByRef b2 As PointD)

		Dim nP0 As New PointD

		' An opening with a dy below 0.0001 is treated as a circle of diameter dx centred at (xs,
		' ys).
		If opening.dy(Linear.mm) < 0.0001 Then
			Geo.TangentToCircle(nP0, New PointD(opening.xs(Linear.mm), opening.ys(Linear.mm)), opening.dx(Linear.mm) / 2, b1, b2)
			Exit Sub

		End If

           Select Case _Position.Common.DesignCode

			Case "ETA", "ETAD", "ETANOR", "ETAA", "ETASWE", "ETAFR", "ETAIT", "ETANL", "ETAPL", "ETAES"
				'20211021 Grenzwinkel anpassen (Punkte werden anders bestimmt)
				Calculation_TangentToRectangleOpening(opening, b1, b2)

			' Rectangle tangents use the lower-left corner (xs − dx/2, ys − dy/2) and the size dx
			' × dy.
			Case Else
				Geo.TangentToRectangle(nP0, opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2, opening.dx(Linear.mm), opening.dy(Linear.mm), b1, b2)

		End Select

	End Sub

	''' <summary>
	''' Returns the rail whose end vector forms the smallest angle with either tangent vector. The
	''' angle resets to 180 for each opening, so a match in a later opening replaces one found in an
	''' earlier opening. Returns Nothing when there are no openings or no tangent points.
	''' </summary>
	Protected Function GetNearbyStudrailOnOpening(studrailPositions As IStudrailPositions) As IStudrailPosition

		If _Position.Geometry.OpeningsList.Count = 0 Then Return Nothing

		Dim nStudrailPosition As IStudrailPosition = Nothing
		Dim nP1 As PointD = Nothing : Dim nP2 As PointD = Nothing
		Dim center As New PointD
		For i As Integer = 0 To _Position.Geometry.OpeningsList.Count - 1

			Dim angle As Double = 180

			GetTangenteToOpening(_Position.Geometry.OpeningsList(i), nP1, nP2)
			If nP1 Is Nothing Or nP2 Is Nothing Then Continue For

			Dim v1 As New Vector2D(nP1)
			Dim v2 As New Vector2D(nP2)

			For n As Integer = studrailPositions.PositionList.Count - 1 To 0 Step -1

				Dim p1 As New PointD(studrailPositions.PositionList(n).InsertPoint.X, studrailPositions.PositionList(n).InsertPoint.Y)
				Dim vec As Vector2D = studrailPositions.PositionList(n).InsertPoint + (_StudrailLength * studrailPositions.PositionList(n).Direction / studrailPositions.PositionList(n).Direction.Abs)

				Dim currenntAngle As Double = VectorGeo.GetAngleBetweenTwoVectors(vec, v1)
				If currenntAngle < angle Then
					nStudrailPosition = studrailPositions.PositionList(n)
					angle = currenntAngle
				End If

				currenntAngle = VectorGeo.GetAngleBetweenTwoVectors(vec, v2)
				If currenntAngle < angle Then
					nStudrailPosition = studrailPositions.PositionList(n)
					angle = currenntAngle
				End If

			Next

		Next

		Return nStudrailPosition

	End Function

	''' <summary>
	''' Removes at most one rail per call.
	''' </summary>
	Protected Sub RemoveNearbyStudrailOnOpening(studrailPositions As IStudrailPositions)
		Dim studrail As IStudrailPosition = GetNearbyStudrailOnOpening(studrailPositions)
		If studrail IsNot Nothing Then studrailPositions.PositionList.Remove(studrail)
	End Sub

	''' <summary>
	''' Starts from the plain rectangle tangent points. It then takes the chord that crosses both
	''' tangent lines through the second-nearest corner, perpendicular to the bisector. If this
	''' chord is shorter than √(dx·dy), the endpoints are pushed apart. For example, a 400×100
	''' opening gives √40000 = 200. A chord of 150 gives a diff of 25 per side.
	''' </summary>
	Protected Overridable Sub Calculation_TangentToRectangleOpening(opening As Opening, ByRef nP1 As PointD, ByRef nP2 As PointD)

		Geo.TangentToRectangle(New PointD(0, 0), opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2, opening.dx(Linear.mm), opening.dy(Linear.mm), nP1, nP2)

		If nP1 Is Nothing Or nP2 Is Nothing Then Exit Sub

		Dim v1 As New Vector2D(nP1)
		Dim v2 As New Vector2D(nP2)

		Dim v3 As Vector2D = VectorGeo.BisectorsOfAnAngle(v1, v2)

		Dim listOfVectors As New List(Of Vector2D)
		listOfVectors.Add(New Vector2D(opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2))
		listOfVectors.Add(New Vector2D(opening.xs(Linear.mm) + opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) - opening.dy(Linear.mm) / 2))
		listOfVectors.Add(New Vector2D(opening.xs(Linear.mm) - opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) + opening.dy(Linear.mm) / 2))
		listOfVectors.Add(New Vector2D(opening.xs(Linear.mm) + opening.dx(Linear.mm) / 2, opening.ys(Linear.mm) + opening.dy(Linear.mm) / 2))

           ' The four corners are sorted by distance from the origin, and index 1 picks the
           ' second-nearest.
           Dim pInt1 As Vector2D = listOfVectors.OrderBy(Function(v) v.Length).ToList()(1)
           Dim normal As Vector2D = v3.Normal
           Dim pInt2 As Vector2D = pInt1 + normal

           ' vec03 lies on v1's tangent line and vec04 on v2's, both on the line through pInt1
           ' perpendicular to the bisector.
           Dim vec03 = VectorGeo.IntersectionLineLine(New Vector2D, v1, pInt1, pInt2)
		Dim vec04 = VectorGeo.IntersectionLineLine(New Vector2D, v2, pInt1, pInt2)

		Dim length1 = (vec04 - vec03).Length
		Dim length2 = System.Math.Sqrt(opening.dx(Linear.mm) * opening.dy(Linear.mm))

		If length1 < length2 Then

			Dim diff = (length2 - length1) / 2

			Dim vecDiff As New Vector2D(normal)
			' The sign of diff follows the side on which v2 lies relative to the line from the
			' origin to v1, so that the shift direction follows the orientation of the tangent
			' pair.
			If Not VectorGeo.IsPointOnRightSide(New Vector2D, v1, v2) Then
				diff *= -1
			End If

			vecDiff *= diff

			Dim vec05 = vec04 + vecDiff
			vecDiff.Negate()
			Dim vec06 = vec03 + vecDiff

			' The new coordinates are written into the existing ByRef PointD objects. nP1 takes
			' the point derived from vec03 and nP2 the one from vec04.
			nP1.X = vec06.X : nP1.Y = vec06.Y
			nP2.X = vec05.X : nP2.Y = vec05.Y
		End If

	End Sub

	''' <summary>
	''' Returns False as soon as any of the rail's four contour corners falls left of a slanted
	''' column edge line. Slopes of 0.01° or less are ignored.
	''' </summary>
	Protected Function IsRailOnEdgesAllowed(studrailPosition As IStudrailPosition) As Boolean

		Dim a As Double = _Position.Geometry.Column.a(Linear.mm)
		Dim b As Double = _Position.Geometry.Column.b(Linear.mm)

		' Unit cases 5, 6 and 7 set b equal to a.
		Select Case _Position.Common.UnitCase
			Case 5, 6, 7

				b = a

		End Select

		If System.Math.Abs(_Position.Geometry.Column.e_Angle(Degree.DEG)) > 0.01 Then
			If _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeDown Then
				' The edge line passes through (0, b/2 + e) with direction (1,0) rotated by
				' e_Angle. The sign flips once for IsEdgeDown and once for IsEdgeRight, so when
				' both are set the flips cancel.
				Dim pRef1 As New Vector2D(0, b / 2 + _Position.Geometry.Column.e(Linear.mm))
				Dim pRef2 As New Vector2D(1, 0)
				Dim angle As Double = _Position.Geometry.Column.e_Angle(Degree.DEG)
				If _Position.Geometry.Column.IsEdgeDown Then angle *= -1
				If _Position.Geometry.Column.IsEdgeRight Then angle *= -1
				pRef2.Rotate(angle)
				pRef2 += pRef1

				Dim contour As Vector2D() = CreateRailContourPoints(studrailPosition)

				For i As Integer = 0 To 3

					If Not VectorGeo.IsPointOnRightSide(pRef1, pRef2, contour(i)) Then Return False

				Next

			End If

		End If

		If System.Math.Abs(_Position.Geometry.Column.c_Angle(Degree.DEG)) > 0.01 Then
			If _Position.Geometry.Column.IsEdgeLeft Or _Position.Geometry.Column.IsEdgeRight Then
				' The left or right edge uses the same test, with a line through (−(a/2 + c), 0)
				' and direction (0,1) rotated by c_Angle.
				Dim pRef1 As New Vector2D(-(a / 2 + _Position.Geometry.Column.c(Linear.mm)), 0)
				Dim pRef2 As New Vector2D(0, 1)
				Dim angle As Double = _Position.Geometry.Column.c_Angle(Degree.DEG)
				If _Position.Geometry.Column.IsEdgeRight Then angle *= -1
				If _Position.Geometry.Column.IsEdgeDown Then angle *= -1
				pRef2.Rotate(angle)
				pRef2 += pRef1

				Dim contour As Vector2D() = CreateRailContourPoints(studrailPosition)

				For i As Integer = 0 To 3

					If Not VectorGeo.IsPointOnRightSide(pRef1, pRef2, contour(i)) Then Return False

				Next

			End If

		End If

		Return True

	End Function

	''' <summary>
	''' Builds a rectangle 30 wide and _StudrailLength long, centred on the rail axis along +X. It
	''' is then rotated about the insert point by the angle of the rail direction.
	''' </summary>
	Private Function CreateRailContourPoints(studrailPosition As IStudrailPosition) As Vector2D()

		Dim contour(3) As Vector2D
		Dim h As Double = 30

		contour(0) = studrailPosition.InsertPoint - New Vector2D(0, h / 2)
		contour(1) = contour(0) + New Vector2D(_StudrailLength, 0)
		contour(2) = contour(1) + New Vector2D(0, h)
		contour(3) = contour(2) + New Vector2D(-(_StudrailLength), 0)

		For i As Integer = 0 To 3

			contour(i).RotateAt(studrailPosition.Direction.Angle, studrailPosition.InsertPoint)

		Next

		Return contour

	End Function

End Class
