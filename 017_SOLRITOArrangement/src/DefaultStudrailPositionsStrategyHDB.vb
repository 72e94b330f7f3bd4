' Builds the alternative stud-rail layouts for one column position. Each layout is a named
' StudrailPositions group of rails: an insert point on the column outline and a direction pointing
' away from it. Each group is appended to _ListOfStudrailPositions. CreatePositions calls
' GetBladeColumn first, then either dispatches on _Position.Common.UnitCase to one of ten
' builders, or, when a steel shear head is given, runs the Case 1 builder with the head's size.
' Rectangular builders loop over the number of extra corner diagonals, grow the per-face rail
' counts row by row, and, when _maxStudRailDistance is positive, add a second spacing-limited
' variant for each count; round and oval builders step polar angles instead. Layouts for columns
' at an edge or corner are built in one fixed orientation and then mirrored or rotated to match
' IsEdgeUp/Down/Left/Right, blade columns are assembled from halves or quarters by
' GetPositionList, and both entry points finish with RemoveStudrailOnOpening.
Imports SOLRITO.Contracts
Imports SellaVia.Math
Imports SellaVia.Measurement

''' <summary>
''' All builders read the shared state of StudrailPositionsStrategySOLRITOBase (_Position geometry,
''' _BladeColumn, _PerimeterDimension, _isAuto, _maxDiagonalsCount, _maxStudRailDistance) and only
''' append to _ListOfStudrailPositions; nothing in this class clears that list, so each call adds
''' its groups to whatever is already there.
''' </summary>
Public Class DefaultStudrailPositionsStrategyHDB
    Inherits StudrailPositionsStrategySOLRITOBase

    ''' <summary>
    ''' Lower bound, in millimetres like every a and b read with Linear.mm, for the distance from a
    ''' face end to the first rail in the spacing-limited variants; e.g. a = 200, three rails and
    ''' spacing 150 give (200 − 2·150)/2 = −50, which is raised to 50, so the three rails end up 50
    ''' apart instead of 150.
    ''' </summary>
    Private minEdgeDistance As Double = 50

    Public Sub New(serviceContainer As Contracts.IApplicationService)
        MyBase.New(serviceContainer)
    End Sub

    ''' <summary>
    ''' GetBladeColumn runs before the dispatch because most rectangular and oval builders test
    ''' _BladeColumn as their very first step and switch to the blade assembly when it reports a
    ''' blade column.
    ''' </summary>
    Protected Overrides Sub CreatePositions()
        GetBladeColumn()
        CreateDefaultStudrailPositions()
    End Sub

    ''' <summary>
    ''' With a steel shear head the UnitCase is not consulted at all: the Case 1 ring/mesh builder
    ''' always runs, with the head's side A standing in for both column sides.
    ''' </summary>
    Protected Overrides Sub CreatePositions(steelShearHead As ISSHProperties)
        GetBladeColumn()
        CreateDefaultStudrailPositionsSteelShearHead(steelShearHead)
    End Sub

    Private Sub CreateDefaultStudrailPositions()
        ' UnitCase values outside 1 to 10 match no branch, so no group is added by this call, but
        ' RemoveStudrailOnOpening below still runs over the list as it stands.
        Select Case _Position.Common.UnitCase
            Case 1
                CreateDefaultStudrailPositionsCase1()
            Case 2
                CreateDefaultStudrailPositionsCase2()
            Case 3
                CreateDefaultStudrailPositionsCase3()
            Case 4
                CreateDefaultStudrailPositionsCase4()
            Case 5
                CreateDefaultStudrailPositionsCase5()
            Case 6
                CreateDefaultStudrailPositionsCase6()
            Case 7
                CreateDefaultStudrailPositionsCase7()
            Case 8
                CreateDefaultStudrailPositionsCase8()
            Case 9
                CreateDefaultStudrailPositionsCase9()
            Case 10
                CreateDefaultStudrailPositionsCase10()
        End Select
        ' Runs after the builder, so every group just added is already in _ListOfStudrailPositions
        ' when openings are taken into account.
        RemoveStudrailOnOpening()
    End Sub

    ''' <summary>
    ''' Case 1 and the steel-shear-head entry share one builder; passing Nothing keeps the column's
    ''' own A and B as the outline.
    ''' </summary>
    Private Sub CreateDefaultStudrailPositionsCase1()
        CreateDefaultStudrailPositionsCase1andSteelShearHead(Nothing)
    End Sub

    '$A$1S
    '1. Ring from two diagonal branches for rectangular column
    '2. Ring from three diagonal branches
    '  ï for regular polygonal column
    '    For Rectangular column with sides ratio less 1.6 returns ring from two and three diagonal branches 
    '  ï for single-edge column                                      
    '  ï for any column with width over 2000 mm.

    Private Sub CreateDefaultStudrailPositionsCase1andSteelShearHead(steelShearHead As ISSHProperties)

        'Blade column --------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' A blade column takes the half/quarter assembly instead and returns at once, so none
            ' of the plain rectangle logic below runs for it.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase1andSteelShearHeadBladeColumn(steelShearHead)
                Exit Sub
            End If
        End If
        '---------------------------------------------------------------------------


        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        ' Half sides a2 and b2 put the origin at the column centre: faces lie at x = ±a2 and y =
        ' ±b2, and every rail below is placed relative to that centre.
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        ' A steel shear head turns the outline into a square of side A. With a = b the ratio test
        ' below always selects the 'A' family, and the 'B' family runs only when _isAuto is False.
        If steelShearHead IsNot Nothing Then
            a = steelShearHead.A.Value(SellaVia.Measurement.Linear.mm)
            b = a
        End If

        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        ' Sides within a ratio of 1.6 of each other, either way round, get the 'A' family; when
        ' _isAuto is False both families are generated regardless of ratio. E.g. 500×350: 500 <
        ' 560, so 'A' only; 600×350: 600 ≥ 560, so 'B' only.
        If (a >= b And a < 1.6 * b) Or (a < b And b < 1.6 * a) Or Not _isAuto Then

            ' d is the number of diagonal rails per corner. For d > 1 the name gets the suffix
            ' '+4(d−1)', the corner rails added beyond the first four, so 'A12+4' holds 12 + 4 =
            ' 16 rails.
            For d As Integer = 1 To _maxDiagonalsCount

                Dim strDName As String = String.Empty
                If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 4)
                ' With a spacing limit, every rail count yields two layouts: pass 1 splits each
                ' face into equal parts, pass 2 packs the rails at most _maxStudRailDistance apart
                ' around the face centre. Without a limit only pass 1 is made.
                Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

                Dim nx, ny As Integer

                ' nRow is the number of rails on each of the four faces, from 1 to 6; nx and ny
                ' both take this value, so the 'A' family is a ring with the same count on every
                ' face.
                For nRow As Integer = 1 To 6
                    For ii As Integer = 1 To nRows
                        ' With one rail per face both passes would put it at the face centre, and
                        ' the spacing formula would divide by nx − 1 = 0, so the second pass of
                        ' row 1 is skipped.
                        If Not (ii = 2 And nRow = 1) Then
                            Dim strDirection As String = "A"
                            Dim myCode As String = "{0}{1}{2}"

                            ' Name number = face rails plus the first diagonal at each corner:
                            ' 4·nRow + 4, e.g. nRow = 2 gives 'A12'. Both passes of one row
                            ' produce groups with the same name.
                            Dim nDC As Integer = 8 + (nRow - 1) * 4
                            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                            _ListOfStudrailPositions.Add(myPositions)

                            nx = nRow
                            ' Spacing-limited pass: the rails form a block (nx − 1)·spacing wide
                            ' centred on the face, and half of the remaining length is the edge
                            ' distance, floored at minEdgeDistance and then passed through
                            ' RoundUpCommonFactor with 5. E.g. a = 400, spacing 150, nx = 2: (400
                            ' − 150)/2 = 125, rails at x = −75 and 75.
                            Dim xEdgeDistance As Double = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                            xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                            Dim x As Double

                            For c As Integer = 1 To nx
                                If ii = 1 Then
                                    ' Equal-parts pass: rail c sits at the middle of the c-th of
                                    ' nx equal segments of the face, shifted by −a2 to the centre
                                    ' origin. E.g. a = 400, nx = 2 gives x = −100 and 100; nx = 3
                                    ' gives about −133, 0 and 133.
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                ElseIf ii = 2 Then
                                    ' Rails run evenly from one edge distance to the other; when
                                    ' the 50 mm floor applies the actual spacing drops below
                                    ' _maxStudRailDistance rather than pushing rails past the face
                                    ' ends.
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                                ' Each x yields a pair of rails: one on the bottom face y = −b2
                                ' pointing −y, and one on the top face y = +b2 pointing +y.
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPositions.PositionList.Add(myPosition)
                            Next

                            ny = nRow

                            ' Same two distributions along the side faces, using b, ny and the y
                            ' edge distance; each y yields one rail on the left face pointing −x
                            ' and one on the right face pointing +x.
                            Dim yEdgeDistance As Double = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                            yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                            Dim y As Double
                            For c As Integer = 1 To ny
                                If ii = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                ElseIf ii = 2 Then
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, y), New SellaVia.Math.Vector2D(-1, 0))
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, y), New SellaVia.Math.Vector2D(1, 0))
                                myPositions.PositionList.Add(myPosition)
                            Next


                            ' The diagonals at a corner split the 90° between its two face normals
                            ' into d + 1 equal steps: d = 1 gives a single 45° rail, d = 2 gives
                            ' rails at 30° and 60°.
                            Dim basicPositionAngle As Double = 90 / (d + 1)

                            For c As Integer = 1 To d
                                ' At each corner the start direction is the normal of one face
                                ' meeting there (bottom-right −y, top-right +x, top-left +y,
                                ' bottom-left −x); the four starts follow one another round the
                                ' outline, so the same rotation sweeps every corner the same way.
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, +b2), New SellaVia.Math.Vector2D(+1, 0))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, +1))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)
                            Next
                            ' Sorting happens only after face rails and diagonals are all in the
                            ' group.
                            myPositions.PositionList.Sort()
                        End If
                    Next
                Next
            Next
        End If


        ' Ratios of 1.6 or more get the 'B' family; for a square steel shear head this block runs
        ' only when _isAuto is False.
        If Not ((a >= b And a < 1.6 * b) Or (a < b And b < 1.6 * a)) Or Not _isAuto Then

            For d As Integer = 1 To _maxDiagonalsCount

                Dim strDName As String = String.Empty
                If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 4)
                Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

                Dim nx, ny As Integer
                ' The long face starts at two rails and the short face at none. Row 1 adds one
                ' rail to the short face, after which odd rows grow the short face and even rows
                ' the long one: for a ≥ b, (nx, ny) runs (2,1), (3,1), (3,2), (4,2) … up to (7,5)
                ' at row 10.
                If a >= b Then
                    nx = 2
                    ny = 0
                Else
                    nx = 0
                    ny = 2
                End If

                For nRow As Integer = 1 To 10
                    For i As Integer = 1 To nRows
                        ' Counts change only on the first pass of a row, so the second,
                        ' spacing-limited pass reuses exactly the same counts.
                        If i = 1 Then
                            If nRow Mod 2 = 1 Then
                                If a >= b Then
                                    ny += 1
                                Else
                                    nx += 1
                                End If
                            Else
                                If a >= b Then
                                    nx += 1
                                Else
                                    ny += 1
                                End If
                            End If
                        End If
                        ' A group is skipped only when i = 2 and both counts are 1; in this block
                        ' the long face always has at least two rails, so every row yields both
                        ' passes when nRows is 2.
                        If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                            Dim strDirection As String = "B"
                            Dim myCode As String = "{0}{1}{2}"

                            ' Name number = 2·(nx + ny) + 4 for d = 1: row 1 gives 2·3 + 4 = 10,
                            ' and since each row adds one rail to a pair of opposite faces, each
                            ' row adds 2.
                            Dim nDC As Integer = 10 + (nRow - 1) * 2
                            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                            _ListOfStudrailPositions.Add(myPositions)

                            Dim xEdgeDistance As Double = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                            xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                            Dim x As Double
                            For c As Integer = 1 To nx
                                If i = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                ElseIf i = 2 Then
                                    ' A single rail on a face has no spacing to keep, so in the
                                    ' second pass it stays centred; this also keeps the division
                                    ' by nx − 1 from seeing zero.
                                    If nx = 1 Then
                                        x = (0.5 / nx + (c - 1) / nx) * a - a2
                                    Else
                                        x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                    End If
                                End If
                                ' As in the 'A' family, each x yields a bottom-face and a top-face
                                ' rail, so nx counts rails on each of those two faces.
                                Dim myPosition As New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPositions.PositionList.Add(myPosition)
                            Next

                            Dim yEdgeDistance As Double = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                            yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                            Dim y As Double
                            For c As Integer = 1 To ny
                                If i = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                ElseIf i = 2 Then
                                    If ny = 1 Then
                                        y = (0.5 / ny + (c - 1) / ny) * b - b2
                                    Else
                                        y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                    End If
                                End If
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, y), New SellaVia.Math.Vector2D(-1, 0))
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, y), New SellaVia.Math.Vector2D(1, 0))
                                myPositions.PositionList.Add(myPosition)
                            Next

                            Dim basicPositionAngle As Double = 90 / (d + 1)

                            For c As Integer = 1 To d
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, +b2), New SellaVia.Math.Vector2D(+1, 0))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, +1))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)

                                myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                                myPosition.Direction.Rotate(basicPositionAngle * c)
                                myPositions.PositionList.Add(myPosition)
                            Next
                            myPositions.PositionList.Sort()
                        End If
                    Next
                Next
            Next
        End If
    End Sub

    '$A$1S
    '  For Rectangular column with sides ratio above 1.6 generates the rectangular mesh

    Private Sub CreateDefaultStudrailPositionsCase2()

        'Blade column -----------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' Blade columns use the bottom-quarter assembly instead.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase2BladeColumn()
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------------------

        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        ' Layout with rails on the bottom face and both side faces but none on the top face;
        ' IsEdgeDown flips it afterwards.
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        ' a2 and b2 are fixed before b is clamped below, so rails stay on the real faces; only the
        ' stretch over which side rails are spread shrinks. The y formulas start at −b2 and cover
        ' b from there, e.g. b = 800, b0 = 500 puts side rails between y = −400 and y = 100.
        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        Dim xEdgeDistance As Double
        Dim yEdgeDistance As Double

        ' Only the side span is limited by _PerimeterDimension.b0 when that object exists; a keeps
        ' the full face width.
        If _PerimeterDimension IsNot Nothing Then
            b = Math.Min(b, _PerimeterDimension.b0)
        End If


        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            ' The suffix counts the extra diagonals at the two bottom corners, two per additional
            ' step of d.
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 2)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            ' Rows give (nx, ny) = (1,1), (2,1), (1,2), (2,2): nx rails on the bottom face and ny
            ' on each side face. Name number = nx + 2·ny + 2 for d = 1, i.e. D5 to D8.
            For nRow As Integer = 1 To 4
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 OrElse nRow = 4 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            nx -= 1
                            ny += 1
                        End If
                    End If
                    ' Skips only the second pass of row 1, where both passes would coincide; row 3
                    ' (nx = 1, ny = 2) still gets its spacing-limited pass.
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "D"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 5 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        xEdgeDistance = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                        xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                        Dim x As Double
                        For c As Integer = 1 To nx
                            If i = 1 Then
                                x = (0.5 / nx + (c - 1) / nx) * a - a2
                            ElseIf i = 2 Then
                                If nx = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                Else
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                            End If
                            ' Only the bottom face receives face rails here; no rail is placed on
                            ' y = +b2 apart from the optional 45° diagonal further down.
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPositions.PositionList.Add(myPosition)
                        Next

                        yEdgeDistance = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                        yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                        Dim y As Double
                        For c As Integer = 1 To ny
                            If i = 1 Then
                                y = (0.5 / ny + (c - 1) / ny) * b - b2
                            ElseIf i = 2 Then
                                If ny = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                Else
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                            End If
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, y), New SellaVia.Math.Vector2D(-1, 0))
                            ' Side rails are kept only where IsRailOnEdgesAllowed accepts them, so
                            ' a group can end up with fewer rails than its name number.
                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, y), New SellaVia.Math.Vector2D(1, 0))
                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If
                        Next

                        Dim basicPositionAngle As Double = 90 / (d + 1)

                        ' Diagonals only at the two bottom corners: turned from −y at bottom-right
                        ' and from −x at bottom-left.
                        For c As Integer = 1 To d
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)
                        Next

                        ' When |e_Angle| exceeds 44.999° (the margin absorbs rounding at exactly
                        ' 45°), one 45° diagonal is added at a top corner. It goes to the
                        ' top-right for IsEdgeUp with a positive angle or IsEdgeDown with a
                        ' negative one, and to the top-left otherwise.
                        If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            If (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) > 44.999) Or _
                               (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) < -44.999) Then
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, +b2), New SellaVia.Math.Vector2D(1, 0))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            Else
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            End If
                        End If

                        ' For IsEdgeDown the whole group is mirrored about the 0° line through the
                        ' origin, i.e. the x axis, so the bottom-face rails move to the top face.
                        ' Insert points and directions are mirrored together, so the directions
                        ' still point away from the faces.
                        If _Position.Geometry.Column.IsEdgeDown Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 0)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 0)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub

    '$A$1S
    ' For Rectangular column with sides ratio above 1.6 truncated mesh  

    Private Sub CreateDefaultStudrailPositionsCase3()

        'Blade column -----------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' Blade columns use the right-quarter assembly instead.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase3BladeColumn()
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------------------

        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        ' a2 and b2 are taken before a is clamped to a0, so the top and bottom rails spread over
        ' at most a0 starting from the left end x = −a2, while staying on the real faces.
        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        Dim xEdgeDistance As Double
        Dim yEdgeDistance As Double

        If _PerimeterDimension IsNot Nothing Then
            a = Math.Min(a, _PerimeterDimension.a0)
        End If

        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 2)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            ' Rows give (nx, ny) = (1,1), (1,2), (2,1), (2,2): nx rails on both the bottom and the
            ' top face and ny on the right face only. This is the transpose of Case 2; name number
            ' = 2·nx + ny + 2.
            For nRow As Integer = 1 To 4
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 OrElse nRow = 4 Then
                            ny += 1
                        ElseIf nRow = 3 Then
                            nx += 1
                            ny -= 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "D"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 5 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        xEdgeDistance = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                        xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                        Dim x As Double
                        For c As Integer = 1 To nx
                            If i = 1 Then
                                x = (0.5 / nx + (c - 1) / nx) * a - a2
                            ElseIf i = 2 Then
                                If nx = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                Else
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                            End If
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))

                            ' Top and bottom face rails pass through IsRailOnEdgesAllowed; the
                            ' right-face rails below are added without that check.
                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, b2), New SellaVia.Math.Vector2D(0, 1))

                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If

                        Next

                        yEdgeDistance = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                        yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                        Dim y As Double
                        For c As Integer = 1 To ny
                            If i = 1 Then
                                y = (0.5 / ny + (c - 1) / ny) * b - b2
                            ElseIf i = 2 Then
                                If ny = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                Else
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                            End If

                            ' Only the right face x = +a2 gets side rails; the left face is kept
                            ' free in this default orientation.
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, y), New SellaVia.Math.Vector2D(1, 0))
                            myPositions.PositionList.Add(myPosition)

                        Next

                        Dim basicPositionAngle As Double = 90 / (d + 1)

                        ' Diagonals at the two right corners: turned from −y at bottom-right and
                        ' from +x at top-right.
                        For c As Integer = 1 To d
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, +b2), New SellaVia.Math.Vector2D(+1, 0))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)
                        Next

                        ' Uses c_Angle for the left side. When |c_Angle| > 44.999°, one 45°
                        ' diagonal goes to the top-left (IsEdgeLeft with a positive angle, or
                        ' IsEdgeRight with a negative one), and to the bottom-left otherwise.
                        If Math.Abs(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            If (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) > 44.999) Or _
                               (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) < -44.999) Then
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            Else
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            End If
                        End If

                        ' IsEdgeRight mirrors the group about the 90° line through the origin,
                        ' moving the right-face rails and right-corner diagonals to the left side.
                        If _Position.Geometry.Column.IsEdgeRight Then

                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 90)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 90)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub

    '$A$1S
    ' Ring is generated for Rectangular column: from two diagonal branches for rectangular column with ratio of sides less 1.6,
    '                                           from three diagonal branches for rectangular column with ratio of side above 1.6.
    ' The truncated mesh is created for Rectangular column with the ratio of sides above 1.6.
    ' Mesh is created for Rectangular column with the ratio of sides below 1.6.

    Private Sub CreateDefaultStudrailPositionsCase4()

        ' Corner layout: rails on the bottom face and the right face only, diagonals at the
        ' bottom-right corner. The mirrors below move that corner to the quadrant chosen by
        ' IsEdgeDown and IsEdgeRight.
        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        Dim xEdgeDistance As Double
        Dim yEdgeDistance As Double

        ' Both spans are clamped, while a2 and b2 keep the full size. Bottom rails spread over at
        ' most a0 from x = −a2, and right-face rails over at most b0 from y = −b2.
        If _PerimeterDimension IsNot Nothing Then
            a = Math.Min(a, _PerimeterDimension.a0)
            b = Math.Min(b, _PerimeterDimension.b0)
        End If

        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 1)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            ' Rows give (1,1), (2,1), (2,2), so the names for d = 1 are F3, F4 and F5 (nx + ny +
            ' 1). The suffix counts the extra diagonals at the single corner, one per step of d.
            For nRow As Integer = 1 To 3
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            ny += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "F"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 3 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        xEdgeDistance = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                        xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                        Dim x As Double
                        For c As Integer = 1 To nx
                            If i = 1 Then
                                x = (0.5 / nx + (c - 1) / nx) * a - a2
                            ElseIf i = 2 Then
                                If nx = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                Else
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                            End If
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))

                            ' Both face directions pass through IsRailOnEdgesAllowed in this case,
                            ' so any face rail may be dropped.
                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If

                        Next

                        yEdgeDistance = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                        yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                        Dim y As Double
                        For c As Integer = 1 To ny
                            If i = 1 Then
                                y = (0.5 / ny + (c - 1) / ny) * b - b2
                            ElseIf i = 2 Then
                                If ny = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                Else
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                            End If

                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, y), New SellaVia.Math.Vector2D(1, 0))

                            If IsRailOnEdgesAllowed(myPosition) Then
                                myPositions.PositionList.Add(myPosition)
                            End If
                        Next

                        Dim basicPositionAngle As Double = 90 / (d + 1)

                        For c As Integer = 1 To d
                            ' All d diagonals start at the bottom-right corner from −y.
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)
                        Next

                        ' Each angle beyond 44.999° in either sign adds its own 45° diagonal:
                        ' e_Angle at the top-right corner, c_Angle at the bottom-left. Unlike
                        ' Cases 2 and 3, the sign does not choose the corner.
                        If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, b2), New SellaVia.Math.Vector2D(1, 0))
                            myPosition.Direction.Rotate(45)
                            myPositions.PositionList.Add(myPosition)
                        End If

                        If Math.Abs(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                            myPosition.Direction.Rotate(45)
                            myPositions.PositionList.Add(myPosition)
                        End If

                        ' The two mirrors are applied independently. A column reporting both
                        ' IsEdgeDown and IsEdgeRight is flipped about both axes, which moves the
                        ' bottom-right corner pattern to the top-left.
                        If _Position.Geometry.Column.IsEdgeDown Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 0)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 0)

                            Next
                        End If

                        If _Position.Geometry.Column.IsEdgeRight Then

                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 90)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 90)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub

    '$A$1S
    ' For circular column generates a ring from number of diagonal branches: 8, 10, 12, 14, 16

    Private Sub CreateDefaultStudrailPositionsCase5()

        ' d here is a radius, half of the diameter A. Case 5 ignores _maxDiagonalsCount and the
        ' spacing limit.
        Dim d As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) / 2

        ' Five rings of 8, 10, 12, 14 and 16 equally spaced rails, named C8 to C16; e.g. 10 rails
        ' are 36° apart.
        For n As Integer = 0 To 4

            Dim angle_0 As Double = 360 / (8 + n * 2)
            ' angle_i is always 0, so the first rail of every ring lies on the +x axis.
            Dim angle_i As Integer = 0

            Dim strDirection As String = "C"
            Dim myCode As String = "{0}{1}"

            Dim mypositions = New StudrailPositions(String.Format(myCode, strDirection, (8 + n * 2).ToString))
            _ListOfStudrailPositions.Add(mypositions)

            For i As Integer = 0 To 7 + n * 2
                ' Each rail starts at (d, 0) pointing +x, and point and direction are turned by
                ' the same angle, so every direction is radial.
                Dim myPosition As StudrailPosition = New StudrailPosition(New SellaVia.Math.Vector2D(d, 0), New SellaVia.Math.Vector2D(1, 0))
                myPosition.InsertPoint.Rotate(angle_i + angle_0 * i)
                myPosition.Direction.Rotate(angle_i + angle_0 * i)

                mypositions.PositionList.Add(myPosition)
            Next
            mypositions.PositionList.Sort()
        Next
    End Sub

    '$A$1S
    ' For oval column generates a ring from number of diagonal branches: 4, 6 ... 18

    Private Sub CreateDefaultStudrailPositionsCase6()

        ' Round column at one edge: directions around the full circle are tested against an arc,
        ' and only those on it get a radial rail at radius d.
        Dim d As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) / 2

        Dim startAngleRotate As Double = 0

        ' The three points trace the lower half-circle from −x through −y to +x around the origin
        ' vecArc_Second_2. The 0.000001 offsets lift both ends slightly above the x axis, so the
        ' arc reaches a hair beyond 0° and 180°.
        Dim vecArc_First_1 As New SellaVia.Math.Vector2D(-10, 0.000001)
        Dim vecArc_First_2 As New SellaVia.Math.Vector2D(0, -10)
        Dim vecArc_Second_1 As New SellaVia.Math.Vector2D(10, 0.000001)
        Dim vecArc_Second_2 As New SellaVia.Math.Vector2D

        ' The arc is turned by 90° for IsEdgeLeft, −180° for IsEdgeDown and −90° for IsEdgeRight;
        ' IsEdgeUp, or no edge flag, keeps the lower half.
        If _Position.Geometry.Column.IsEdgeLeft Then
            startAngleRotate = 90
        ElseIf _Position.Geometry.Column.IsEdgeDown Then
            startAngleRotate = -180
        ElseIf _Position.Geometry.Column.IsEdgeRight Then
            startAngleRotate = -90
        End If

        vecArc_First_1.Rotate(startAngleRotate)
        vecArc_First_2.Rotate(startAngleRotate)
        vecArc_Second_1.Rotate(startAngleRotate)


        Dim angleEV As Double = 0.0

        ' For top or bottom edges, an e_Angle of at least 0.1° turns the arc further by that
        ' angle; left and right edges ignore e_Angle here.
        If _Position.Geometry.Column.IsEdgeUp Or _Position.Geometry.Column.IsEdgeDown Then
            If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) >= 0.1 Then
                angleEV = _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)
                vecArc_First_1.Rotate(angleEV)
                vecArc_First_2.Rotate(angleEV)
                vecArc_Second_1.Rotate(angleEV)
            End If
        End If


        ' Four layouts with angular steps of 45°, 36°, 30° and about 25.7°. The tested directions
        ' cover the full circle, and a half-circle that includes both ends holds 4 + n + 1 of
        ' them, hence the names E5 to E8.
        For n As Integer = 0 To 3

            Dim angle_0 As Double = 180 / (4 + n)

            Dim strDirection As String = "E"
            Dim myCode As String = "{0}{1}"

            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, (5 + n).ToString))
            _ListOfStudrailPositions.Add(myPositions)

            For i As Integer = 0 To 2 * (4 + n) - 1
                ' Rounding to four decimals removes floating noise from angle_0·i, e.g. (180/7)·7,
                ' before the arc test and the rotations.
                Dim angle As Double = Math.Round(angle_0 * i, 4)

                Dim vecArcEnd As New SellaVia.Math.Vector2D(1, 0)
                vecArcEnd.Rotate(angle)

                ' Only directions that IsPointInArc places on the arc produce a rail; the rest of
                ' the circle stays empty.
                If VectorGeo.IsPointInArc(vecArc_Second_2, vecArc_First_1, vecArc_First_2, vecArc_Second_1, vecArcEnd) Then
                    Dim myPosition As StudrailPosition = New StudrailPosition(New SellaVia.Math.Vector2D(d, 0), New SellaVia.Math.Vector2D(1, 0))
                    myPosition.InsertPoint.Rotate(angle)
                    myPosition.Direction.Rotate(angle)

                    myPositions.PositionList.Add(myPosition)
                End If
            Next
            myPositions.PositionList.Sort()
        Next
    End Sub

    '$A$1S
    '  For any corner column generates a ring from number of diagonal branches: 3, 4, 5, 6, 7

    Private Sub CreateDefaultStudrailPositionsCase7()

        ' Round column at a corner: same scheme as Case 6, but the arc is the quarter between two
        ' end directions set by the two edges.
        Dim d As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) / 2

        Dim vecArc_First_1 As SellaVia.Math.Vector2D
        Dim vecArc_First_2 As SellaVia.Math.Vector2D
        Dim vecArc_Second_1 As SellaVia.Math.Vector2D
        Dim vecArc_Second_2 As New SellaVia.Math.Vector2D

        ' Each branch picks the two end directions for one pair of edge flags and turns them by
        ' e_Angle and c_Angle. E.g. IsEdgeDown with IsEdgeLeft uses +x and +y. The final Else
        ' covers IsEdgeUp with IsEdgeLeft and every pairing not listed.
        If _Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.IsEdgeLeft Then
            vecArc_First_1 = New SellaVia.Math.Vector2D(10, -0.000001)
            vecArc_Second_1 = New SellaVia.Math.Vector2D(-0.000001, 10)


            vecArc_First_1.Rotate(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG))
            vecArc_Second_1.Rotate(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG))

        ElseIf _Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.IsEdgeRight Then
            vecArc_First_1 = New SellaVia.Math.Vector2D(0.000001, 10)
            vecArc_Second_1 = New SellaVia.Math.Vector2D(-10, -0.000001)


            vecArc_First_1.Rotate(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG))
            vecArc_Second_1.Rotate(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG))

        ElseIf _Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.IsEdgeRight Then
            vecArc_First_1 = New SellaVia.Math.Vector2D(-10, 0.000001)
            vecArc_Second_1 = New SellaVia.Math.Vector2D(0.000001, -10)


            vecArc_First_1.Rotate(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG))
            vecArc_Second_1.Rotate(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG))

        Else
            vecArc_First_1 = New SellaVia.Math.Vector2D(-0.000001, -10)
            vecArc_Second_1 = New SellaVia.Math.Vector2D(10, 0.000001)

            vecArc_First_1.Rotate(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG))
            vecArc_Second_1.Rotate(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG))
        End If


        ' The middle point of the arc is the bisector of the two ends, normalized and scaled back
        ' to length 10 like the end vectors.
        vecArc_First_2 = SellaVia.Math.VectorGeo.BisectorsOfAnAngle(vecArc_First_1, vecArc_Second_1)
        vecArc_First_2.Normalize()
        vecArc_First_2 *= 10

        ' Angular steps of 45°, 30° and 22.5° around the full circle; a quarter that includes both
        ' ends holds 2 + n + 1 of them, hence G3, G4 and G5.
        For n As Integer = 0 To 2

            Dim angle_0 As Double = 90 / (2 + n)

            Dim strDirection As String = "G"
            Dim myCode As String = "{0}{1}"

            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, (3 + n).ToString))
            _ListOfStudrailPositions.Add(myPositions)

            For i As Integer = 0 To 4 * (2 + n) - 1

                Dim angle As Double = Math.Round(angle_0 * i, 4)

                Dim vecArcEnd As New SellaVia.Math.Vector2D(1, 0)
                vecArcEnd.Rotate(angle)

                If VectorGeo.IsPointInArc(vecArc_Second_2, vecArc_First_1, vecArc_First_2, vecArc_Second_1, vecArcEnd) Then
                    Dim myPosition As StudrailPosition = New StudrailPosition(New SellaVia.Math.Vector2D(d, 0), New SellaVia.Math.Vector2D(1, 0))
                    myPosition.InsertPoint.Rotate(angle)
                    myPosition.Direction.Rotate(angle)

                    myPositions.PositionList.Add(myPosition)
                End If
            Next

            myPositions.PositionList.Sort()
        Next
    End Sub

    '$A$1S
    ' For Rectangular column given not in Edge ratio of the sides more than 1,2 generates ring from two diagonal branches.

    Private Sub CreateDefaultStudrailPositionsCase8()

        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        ' Square outline of side A: B is never read, and b follows a both here and after the a0
        ' clamp.
        Dim b As Double = a

        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        Dim xEdgeDistance As Double
        Dim yEdgeDistance As Double

        ' The clamp shortens both spans together, while a2 and b2 keep the unclamped half side, so
        ' rails start at the face ends −a2 and −b2.
        If _PerimeterDimension IsNot Nothing Then
            a = Math.Min(a, _PerimeterDimension.a0)
            b = a
        End If

        ' Same corner arrangement and names as Case 4, with rows (1,1), (2,1), (2,2), but without
        ' the IsRailOnEdgesAllowed filter and without extra 45° diagonals.
        For d As Integer = 1 To _maxDiagonalsCount

            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 1)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            For nRow As Integer = 1 To 3
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            ny += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "F"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 3 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        xEdgeDistance = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                        xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                        Dim x As Double
                        For c As Integer = 1 To nx
                            If i = 1 Then
                                x = (0.5 / nx + (c - 1) / nx) * a - a2
                            ElseIf i = 2 Then
                                If nx = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                Else
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                            End If

                            ' Every bottom and right-face rail is kept; only the mirrors below
                            ' change where they end up.
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPositions.PositionList.Add(myPosition)

                        Next

                        yEdgeDistance = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                        yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                        Dim y As Double
                        For c As Integer = 1 To ny
                            If i = 1 Then
                                y = (0.5 / ny + (c - 1) / ny) * b - b2
                            ElseIf i = 2 Then
                                If ny = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                Else
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                            End If

                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, y), New SellaVia.Math.Vector2D(1, 0))
                            myPositions.PositionList.Add(myPosition)

                        Next

                        Dim basicPositionAngle As Double = 90 / (d + 1)

                        For c As Integer = 1 To d
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)
                        Next

                        If _Position.Geometry.Column.IsEdgeDown Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 0)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 0)

                            Next
                        End If

                        If _Position.Geometry.Column.IsEdgeRight Then

                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 90)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 90)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub

    '$A$1S
    '  For Rectangular column with sides ratio above 1.6 generates the rectangular mesh

    Private Sub CreateDefaultStudrailPositionsCase9()

        'Blade column -----------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' Blade columns reuse the Case 2 blade assembly.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase2BladeColumn()
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------------------

        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        ' Same rows, names and b0 clamping as Case 2, but the side rails are not filtered and no
        ' 45° diagonal is added.
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        Dim a2 As Double = a / 2
        Dim b2 As Double = b / 2

        Dim xEdgeDistance As Double
        Dim yEdgeDistance As Double

        ' As in Case 2, b2 is already fixed, so the clamp shortens only the stretch of the side
        ' rails measured up from y = −b2.
        If _PerimeterDimension IsNot Nothing Then
            b = Math.Min(b, _PerimeterDimension.b0)
        End If

        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 2)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            For nRow As Integer = 1 To 4
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 OrElse nRow = 4 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            nx -= 1
                            ny += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "D"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 5 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        xEdgeDistance = Math.Max(minEdgeDistance, (a - (nx - 1) * _maxStudRailDistance) / 2)
                        xEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(xEdgeDistance, 5)
                        Dim x As Double
                        For c As Integer = 1 To nx
                            If i = 1 Then
                                x = (0.5 / nx + (c - 1) / nx) * a - a2
                            ElseIf i = 2 Then
                                If nx = 1 Then
                                    x = (0.5 / nx + (c - 1) / nx) * a - a2
                                Else
                                    x = xEdgeDistance + (c - 1) / (nx - 1) * (a - 2 * xEdgeDistance) - a2
                                End If
                            End If
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPositions.PositionList.Add(myPosition)
                        Next

                        yEdgeDistance = Math.Max(minEdgeDistance, (b - (ny - 1) * _maxStudRailDistance) / 2)
                        yEdgeDistance = SellaVia.Math.MathPlus.RoundUpCommonFactor(yEdgeDistance, 5)
                        Dim y As Double
                        For c As Integer = 1 To ny
                            If i = 1 Then
                                y = (0.5 / ny + (c - 1) / ny) * b - b2
                            ElseIf i = 2 Then
                                If ny = 1 Then
                                    y = (0.5 / ny + (c - 1) / ny) * b - b2
                                Else
                                    y = yEdgeDistance + (c - 1) / (ny - 1) * (b - 2 * yEdgeDistance) - b2
                                End If
                            End If
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, y), New SellaVia.Math.Vector2D(-1, 0))
                            myPositions.PositionList.Add(myPosition)

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, y), New SellaVia.Math.Vector2D(1, 0))
                            myPositions.PositionList.Add(myPosition)
                        Next

                        Dim basicPositionAngle As Double = 90 / (d + 1)
                        For c As Integer = 1 To d
                            Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, -b2), New SellaVia.Math.Vector2D(0, -1))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)

                            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                            myPosition.Direction.Rotate(basicPositionAngle * c)
                            myPositions.PositionList.Add(myPosition)
                        Next

                        ' Orientation by mirroring. IsEdgeDown mirrors about the 0° line.
                        ' IsEdgeLeft mirrors about the 135° line and IsEdgeRight about the 45°
                        ' line; these exchange the roles of x and y, so the rail-free top face
                        ' turns into the left or right face. Only the first matching flag applies.
                        If _Position.Geometry.Column.IsEdgeDown Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 0)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 0)

                            Next
                        ElseIf _Position.Geometry.Column.IsEdgeLeft Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 135)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 135)

                            Next
                        ElseIf _Position.Geometry.Column.IsEdgeRight Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 45)
                                VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 45)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub

    '$A$1S
    ' For circular column oval column generates two rings like circularly like that in Case6 with the ratio b/a=(Max(a,b))/(Min(a,b)).
    '  positioning the set of the points with steps between the polar angles of the points which satisfy the formula
    '  with Step. =(Pi*b/4)/c  where C  is number of diagonal branches: 8, 10, 12, 14, 16.

    Private Sub CreateDefaultStudrailPositionsCase10()

        'Blade column -----------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' Blade oval columns use the blade ring builder instead.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase10BladeColumn()
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------------------

        Dim a As Double = Math.Max(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))
        Dim b As Double = Math.Min(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))

        ' a is the longer and b the shorter side. The outline is treated as two semicircles of
        ' radius b/2, centred at (±d, 0), joined by straight faces, with d = (a − b)/2. E.g.
        ' 700×300 gives d = 200 and radius 150.
        Dim d As Double = Math.Abs(a - b) / 2
        Dim b2 As Double = b / 2

        'With the next primitive analog of the Case (circularly)
        'For column with an oval section of diameter 
        'b  and height
        'a-b  you can put two semi-rings with radius
        'b/2 , the distance
        '(a-b)/2  and deviate by
        '90ï :
        'automatic positioning of the set of the points on them with steps between the polar angles of the points which satisfy the formula
        'Con.Step= (Pi*b/4)/(Cn/2-1)  where Cn are
        'numbers of diagonal branches from series: 8, 10, 12, 14, 16. 

        Dim nn As Integer() = {8, 10, 12, 14, 16}

        ' 'O' rings with cn = 8 to 16 rails: two rails at the middle of the straight faces and (cn
        ' − 2)/2 on each semicircle.
        For n As Integer = 0 To nn.GetUpperBound(0)

            Dim cn As Integer = nn(n)

            Dim myPositions = New StudrailPositions(String.Format("{0}{1}", "O", cn.ToString))
            _ListOfStudrailPositions.Add(myPositions)

            Dim myPosition As StudrailPosition
            Dim x As Double = 0
            ' These two rails sit at x = 0 on the straight faces y = ±b/2, pointing ±y.
            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, b2), New SellaVia.Math.Vector2D(0, 1))
            myPositions.PositionList.Add(myPosition)
            myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -b2), New SellaVia.Math.Vector2D(0, -1))
            myPositions.PositionList.Add(myPosition)

            Dim vecArcStart2, vecArcEnd2 As SellaVia.Math.Vector2D
            Dim vecCircleCenter As New SellaVia.Math.Vector2D(0, 0)
            Dim vecCircleRadius As New SellaVia.Math.Vector2D(1, 0)
            ' The line direction passed to IntersectionLineCircle is +x scaled by a² + b². When
            ' the result is not Nothing, it is the reference point from which the rails on the
            ' right semicircle are turned.
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd2 = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(d, 0), b2, vecCircleCenter, vecCircleRadius, -90, 90, True)

            If vecArcEnd2 IsNot Nothing Then
                vecArcStart2 = New SellaVia.Math.Vector2D(d, 0)
                ' Each rail turns the reference point −90° about the semicircle centre, then
                ' forward by index0·180/(cn/2). For cn = 8 the step is 45°, and index0 = 1 to 3
                ' gives −45°, 0° and 45°; the ±90° ends get no rail. Directions follow the same
                ' turns from +x, so they stay radial.
                For index0 As Integer = 1 To CInt((cn - 2) / 2)
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd2.X, vecArcEnd2.Y)
                    newVecArc.RotateAt(-90, vecArcStart2)
                    Dim angle As Double = 180 / (cn / 2)
                    newVecArc.RotateAt(index0 * angle, vecArcStart2)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            ' Left semicircle: same construction around (−d, 0), with the −x direction and the
            ' range 90° to 270°; the direction starts from −x so it also stays radial.
            vecCircleRadius.X = -1
            vecCircleRadius.Y = 0
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd2 = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(-d, 0), b2, vecCircleCenter, vecCircleRadius, 90, 270, True)

            If vecArcEnd2 IsNot Nothing Then
                vecArcStart2 = New SellaVia.Math.Vector2D(-d, 0)
                For index0 As Integer = 1 To CInt((cn - 2) / 2)
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd2.X, vecArcEnd2.Y)
                    newVecArc.RotateAt(-90, vecArcStart2)
                    Dim angle As Double = 180 / (cn / 2)
                    newVecArc.RotateAt(index0 * angle, vecArcStart2)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(-1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            ' When A < B the long axis lies along y, so the finished group is rotated 90° about
            ' the origin, points and directions alike.
            If _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) < _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm) Then
                Dim center = New SellaVia.Math.PointD
                For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                    myPositions.PositionList(index0).InsertPoint.Rotate(90)
                    myPositions.PositionList(index0).Direction.Rotate(90)

                Next
            End If

            myPositions.PositionList.Sort()

        Next

        ' 'Q' rings with cn = 10 to 18: no middle rails, and each semicircle gets cn/2 rails
        ' including both ends, 180/(cn/2 − 1) apart. E.g. cn = 10 gives 45° steps at −90°, −45°,
        ' 0°, 45° and 90°, so the end rails sit where the semicircle meets the straight faces.
        Dim nnn As Integer() = {10, 12, 14, 16, 18}

        For n As Integer = 0 To nnn.GetUpperBound(0)

            Dim cn As Integer = nnn(n)

            Dim myPositions = New StudrailPositions(String.Format("{0}{1}", "Q", cn.ToString))
            _ListOfStudrailPositions.Add(myPositions)

            Dim myPosition As StudrailPosition

            Dim vecArcEnd As SellaVia.Math.Vector2D
            Dim vecArcStart As SellaVia.Math.Vector2D
            Dim vecCircleCenter As New SellaVia.Math.Vector2D(0, 0)
            Dim vecCircleRadius As New SellaVia.Math.Vector2D(1, 0)
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(d, 0), b2, vecCircleCenter, vecCircleRadius, -90, 90, True)

            If vecArcEnd IsNot Nothing Then
                vecArcStart = New SellaVia.Math.Vector2D(d, 0)
                For index0 As Integer = 0 To CInt(cn / 2) - 1
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd.X, vecArcEnd.Y)
                    newVecArc.RotateAt(-90, vecArcStart)
                    Dim angle As Double = 180 / (cn / 2 - 1)
                    newVecArc.RotateAt(index0 * angle, vecArcStart)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            vecCircleRadius.X = -1
            vecCircleRadius.Y = 0
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(-d, 0), b2, vecCircleCenter, vecCircleRadius, 90, 270, True)

            If vecArcEnd IsNot Nothing Then
                vecArcStart = New SellaVia.Math.Vector2D(-d, 0)
                For index0 As Integer = 0 To CInt(cn / 2) - 1
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd.X, vecArcEnd.Y)
                    newVecArc.RotateAt(-90, vecArcStart)
                    Dim angle As Double = 180 / (cn / 2 - 1)
                    newVecArc.RotateAt(index0 * angle, vecArcStart)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(-1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            If _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) < _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm) Then
                Dim center = New SellaVia.Math.PointD
                For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                    myPositions.PositionList(index0).InsertPoint.Rotate(90)
                    myPositions.PositionList(index0).Direction.Rotate(90)

                Next
            End If

            myPositions.PositionList.Sort()

        Next

    End Sub

    '$A$1S
    ' For circular column oval column generates two rings like circularly like that in Case6 with the ratio b/a=(Max(a,b))/(Min(a,b)).
    '  Types of Bar - free ring for circular column are made  the points for which the ring segments are equal to the circumference radius :
    '   ·for Con.= 8, 10, 12, 14, 16, 18 - for an ellipse with а = max a, b, b = min a, b generates from circumference radius.
    '  ·In addition, for an ellipse, the number of branches 
    '   The segment of the ellipse should be located in the direction of minor semi-axis
    Private Sub CreateDefaultStudrailPositionsCase10_FREE()

        'Blade column -----------------------------------------------------------------
        If _BladeColumn IsNot Nothing Then
            ' Blade columns take the blade ring builder instead, as in Case 10.
            If _BladeColumn.IsBladeColumn Then
                CreateDefaultStudrailPositionsCase10BladeColumn()
                Exit Sub
            End If
        End If
        '-----------------------------------------------------------------------------

        Dim a As Double = Math.Max(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))
        Dim b As Double = Math.Min(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))

        ' Same stadium outline as Case 10: semicircles of radius b2 centred at (±d, 0).
        Dim d As Double = Math.Abs(a - b) / 2
        Dim b2 As Double = b / 2

        Dim nn As Integer() = {8, 10, 12, 14, 16, 18}

        ' length is the outline's perimeter: the two semicircles give π·b and the two straight
        ' faces 2·(a − b). E.g. a = 600, b = 400 gives 400π + 400 ≈ 1656.6.
        Dim length As Double = b * Math.PI + 2 * (a - b)

        'positioning the set of the points with steps between the polar angles of the points which satisfy the formula
        'Con.Step= Length/(Cn-8+1)  where Cn are
        'numbers of diagonal branches From series: 8, 10, 12, 14, 16, 18.

        For n As Integer = 0 To nn.GetUpperBound(0)

            Dim conturPointList As New List(Of ConturPoint)

            ' The outline is walked by arc length x: right semicircle from 0 around (d, 0) over
            ' −90° to 90°, then the top face from (d, b2) to (−d, b2), the left semicircle over
            ' 90° to 270°, and the bottom face back to (d, −b2). Each marker stores the x where
            ' its piece starts.
            Dim arcD1 As New ArcConturPoint(0, d, -b2, b2, d, 0, -90, 90)
            conturPointList.Add(arcD1)

            Dim lineD1 As New LineConturPoint(arcD1.Length, d, b2, -d, b2)
            conturPointList.Add(lineD1)

            Dim arcD2 As New ArcConturPoint(lineD1.x + lineD1.Length, -d, b2, b2, -d, 0, 90, 270)
            conturPointList.Add(arcD2)

            Dim lineD2 As New LineConturPoint(arcD2.x + arcD2.Length, -d, -b2, d, -b2)
            conturPointList.Add(lineD2)


            Dim cn As Integer = nn(n)

            ' cn rail points are spaced evenly along the outline, length/cn apart; e.g. about
            ' 207.1 for the example above with cn = 8.
            Dim step1 As Double = length / cn

            ' The first point, π·b/4, is half of the right semicircle's length π·b/2, i.e. its +x
            ' extreme. Mod wraps later points back past 0, so all cn points stay within one lap.
            Dim x As Double = Math.PI * b / 4
            For index0 As Integer = 0 To cn - 1
                conturPointList.Add(New ConturPoint(x))
                x += step1
                x = x Mod length
            Next

            ' After sorting, each rail point must come after the marker of the piece it lies on;
            ' the walk below relies on that order to know which piece it is on.
            conturPointList.Sort()

            Dim currentArc As ArcConturPoint = Nothing
            ' currentLine starts as the bottom face, so a point ordered before every marker is
            ' measured from that face.
            Dim currentLine As LineConturPoint = lineD2

            Dim myPositions = New StudrailPositions(String.Format("{0}{1}", "O", cn.ToString))
            _ListOfStudrailPositions.Add(myPositions)

            Dim myPosition As StudrailPosition

            For index0 As Integer = 0 To conturPointList.Count - 1
                ' GetType Is GetType(...) matches the exact runtime type only, so markers and
                ' plain ConturPoint entries are told apart even if the marker types derive from
                ' ConturPoint.
                If conturPointList(index0).GetType Is GetType(LineConturPoint) Then
                    currentArc = Nothing
                    currentLine = conturPointList(index0)
                ElseIf conturPointList(index0).GetType Is GetType(ArcConturPoint) Then
                    currentLine = Nothing
                    currentArc = conturPointList(index0)
                ElseIf conturPointList(index0).GetType Is GetType(ConturPoint) Then
                    If currentLine IsNot Nothing Then
                        ' On a straight face the rail lies dist along it from its start point, and
                        ' its direction is the Normal of the face vector.
                        Dim dist As Double = conturPointList(index0).x - currentLine.x
                        Dim vectorP As SellaVia.Math.Vector2D = VectorGeo.GetPointOnLineWithDistance(currentLine.Startpoint, currentLine.Endpoint, dist)
                        myPosition = New StudrailPosition(vectorP, CType((currentLine.Endpoint - currentLine.Startpoint).Normal, SellaVia.Math.Vector2D))
                        myPositions.PositionList.Add(myPosition)
                    ElseIf currentArc IsNot Nothing Then
                        ' On a semicircle the arc length past the marker becomes degrees through
                        ' 360/(2πR). The start radius vector is turned by that angle about the
                        ' centre, and the direction is +x turned by the start angle plus the same
                        ' amount, i.e. radial. E.g. R = 200 and 314.2 past the start give 90°,
                        ' which takes −90° to 0°.
                        Dim angleDEG As Double = (conturPointList(index0).x - currentArc.x) * 360 / (Math.PI * currentArc.Radius * 2)
                        Dim vetorPoint As SellaVia.Math.Vector2D = currentArc.Startpoint - currentArc.Midpoint
                        vetorPoint.Rotate(angleDEG)
                        vetorPoint = vetorPoint + currentArc.Midpoint
                        Dim vetorDirection As New SellaVia.Math.Vector2D(1, 0)
                        vetorDirection.Rotate(currentArc.StartAngleDEG + angleDEG)

                        vetorDirection.Normalize()

                        myPosition = New StudrailPosition(vetorPoint, vetorDirection)
                        myPositions.PositionList.Add(myPosition)
                    End If
                End If
            Next

            ' As in Case 10, A < B rotates the finished group 90° about the origin.
            If _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) < _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm) Then
                Dim center = New SellaVia.Math.PointD
                For index0 As Integer = 0 To myPositions.PositionList.Count - 1
                    myPositions.PositionList(index0).InsertPoint.Rotate(90)
                    myPositions.PositionList(index0).Direction.Rotate(90)
                Next
            End If

        Next
    End Sub

    'Blade column -------------------------------------------------------------------
    ''' <summary>
    ''' Проверка: могут ли располагаться шпильки от левой грани колонны
    ''' </summary>
    Protected Function RailsOnLeftCulomnSideAllow() As Boolean

        ' An e_Angle within 0.1° of zero allows every side. Otherwise the left side is allowed
        ' only for IsEdgeUp with a negative angle, or IsEdgeDown with a positive one.
        If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) >= 0.1 Then
            Return (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) < 0) Or
                   (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) > 0)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Проверка: могут ли располагаться шпильки от правой грани колонны
    ''' </summary>
    Protected Function RailsOnRightCulomnSideAllow() As Boolean

        ' Mirror of the left test: a nonzero e_Angle allows the right side for IsEdgeUp with a
        ' positive angle, or IsEdgeDown with a negative one.
        If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) >= 0.1 Then
            Return (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) > 0) Or
                   (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) < 0)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Проверка: могут ли располагаться шпильки от верхней грани колонны
    ''' </summary>
    Protected Function RailsOnTopCulomnSideAllow() As Boolean

        ' Same pattern on c_Angle: beyond 0.1° the top side is allowed for IsEdgeLeft with a
        ' positive angle, or IsEdgeRight with a negative one.
        If Math.Abs(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG)) >= 0.1 Then
            Return (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) > 0) Or
                   (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) < 0)
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Проверка: могут ли располагаться шпильки от нижней грани колонны
    ''' </summary>
    Protected Function RailsOnBottomCulomnSideAllow() As Boolean

        ' The bottom side takes the opposite signs of the top test: IsEdgeLeft with a negative
        ' c_Angle, or IsEdgeRight with a positive one.
        If Math.Abs(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG)) >= 0.1 Then
            Return (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) < 0) Or
                   (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) > 0)
        Else
            Return True
        End If

    End Function

    '    Выполняется проверка шпильки в слоте и затем
    'в слоте должны размещаться шпильки во всех комплексах арматуры
    'верхнего и нижнего рядов где 
    'отсутствует отверстия в полках прокатного двутавра.
    'При этом должна цепная кривая верёвка 
    'в этих комплексах арматуры с отверстиями иметь ординаты 
    'не больше половины и с интервальных зон между отверстиями комплексе.

    '$A$1S 
    'Remove rings positions after hole in Profile 1-4 for blade column
    'With the optimization housings are to be removed all of the studrails rings in the open zone of the flange studrail
    '     If the steel shear head is installed the study on the steel shear head is not installing.

    Private Sub CreateDefaultStudrailPositionsSteelShearHead(steelShearHead As ISSHProperties)

        ' Same builder as UnitCase 1, followed by the same opening removal as the UnitCase
        ' dispatch, so both entry points finish with RemoveStudrailOnOpening.
        CreateDefaultStudrailPositionsCase1andSteelShearHead(steelShearHead)
        RemoveStudrailOnOpening()

    End Sub

    '$A$1S
    ' For Rectangular/oval column with blade given full ring made from two diagonal branches is generated.
    ' Profile 1-3
    Private Sub CreateDefaultStudrailPositionsCase1andSteelShearHeadBladeColumn(steelShearHead As ISSHProperties)

        ' a and b are the full column sides. aD and bD come from the blade and are clamped to the
        ' perimeter sizes when _PerimeterDimension exists.
        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        Dim aD As Double = _BladeColumn.a1
        Dim bD As Double = _BladeColumn.b1

        If _PerimeterDimension IsNot Nothing Then
            aD = Math.Min(aD, _PerimeterDimension.a0)
            bD = Math.Min(bD, _PerimeterDimension.b0)
        End If


        ' A steel shear head replaces the column sides by its square size A, but leaves the blade
        ' sizes aD and bD unchanged.
        If steelShearHead IsNot Nothing Then
            a = steelShearHead.A.Value(SellaVia.Measurement.Linear.mm)
            b = a
        End If

        Dim nRows As Integer

        ' IsABladeColumn alone builds a right half and a mirrored left half; IsBBladeColumn alone
        ' builds a bottom and a mirrored top half. Both flags or neither fall through to the
        ' four-quarter assembly after these branches.
        If _BladeColumn.IsABladeColumn And Not _BladeColumn.IsBBladeColumn Then
            For d As Integer = 1 To _maxDiagonalsCount

                Dim strDName As String = String.Empty
                If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 2)
                nRows = IIf(_maxStudRailDistance > 0, 2, 1)

                Dim nx As Integer = 1
                Dim ny As Integer = 1

                ' Rows give (nx, ny) = (1,1), (1,2), (2,1), (2,2). For a Left/Right half,
                ' GetPositionList puts nx rails on each of its top and bottom faces and ny on its
                ' outer side face.
                For nRow As Integer = 1 To 4
                    For i As Integer = 1 To nRows
                        If i = 1 Then
                            If nRow = 1 Then
                                nx = 1
                                ny = 1
                            ElseIf nRow = 2 OrElse nRow = 4 Then
                                ny += 1
                            ElseIf nRow = 3 Then
                                nx += 1
                                ny -= 1
                            End If
                        End If
                        If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                            Dim strDirection As String = "D"
                            Dim myCode As String = "{0}{1}{2}"

                            Dim nDC As Integer = 5 + (nRow - 1) * 1
                            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                            _ListOfStudrailPositions.Add(myPositions)

                            ' i = 2 asks GetPositionList for the spacing-limited spread; the two
                            ' halves' rails are copied into one group.
                            Dim myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Left, i = 2)

                            For x As Integer = 0 To myPositionList.Count - 1
                                myPositions.PositionList.Add(myPositionList(x))
                            Next

                            myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Right, i = 2)


                            For x As Integer = 0 To myPositionList.Count - 1
                                myPositions.PositionList.Add(myPositionList(x))
                            Next

                            myPositions.PositionList.Sort()
                        End If
                    Next
                Next
            Next

            Exit Sub

        ElseIf Not _BladeColumn.IsABladeColumn And _BladeColumn.IsBBladeColumn Then

            For d As Integer = 1 To _maxDiagonalsCount

                Dim strDName As String = String.Empty
                If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 2)
                nRows = IIf(_maxStudRailDistance > 0, 2, 1)

                Dim nx As Integer = 1
                Dim ny As Integer = 1

                ' Rows give (1,1), (2,1), (1,2), (2,2). For a Top/Bottom half, nx counts rails
                ' along the long face and ny rails on each side face.
                For nRow As Integer = 1 To 4
                    For i As Integer = 1 To nRows
                        If i = 1 Then
                            If nRow = 1 Then
                                nx = 1
                                ny = 1
                            ElseIf nRow = 2 OrElse nRow = 4 Then
                                nx += 1
                            ElseIf nRow = 3 Then
                                nx -= 1
                                ny += 1
                            End If
                        End If
                        If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                            Dim strDirection As String = "D"
                            Dim myCode As String = "{0}{1}{2}"

                            Dim nDC As Integer = 5 + (nRow - 1) * 1
                            Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                            _ListOfStudrailPositions.Add(myPositions)


                            Dim myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Top, i = 2)

                            For x As Integer = 0 To myPositionList.Count - 1
                                myPositions.PositionList.Add(myPositionList(x))
                            Next

                            myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Bottom, i = 2)

                            For x As Integer = 0 To myPositionList.Count - 1
                                myPositions.PositionList.Add(myPositionList(x))
                            Next

                            myPositions.PositionList.Sort()
                        End If
                    Next
                Next
            Next

            Exit Sub

        End If

        ' Quarter assembly with rows (1,1), (2,1), (2,2). Each combined side flag selects one
        ' quarter, so every group holds four copies of the corner pattern, one per corner.
        For d As Integer = 1 To _maxDiagonalsCount

            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 1)
            nRows = IIf(_maxStudRailDistance > 0, 2, 1)

            Dim nx As Integer = 1
            Dim ny As Integer = 1

            For nRow As Integer = 1 To 3
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            ny += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "F"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 3 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        ' Combining the flags with Or sends GetPositionList to its quarter branch,
                        ' which mirrors by the Top and Left bits.
                        Dim myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Right Or ColumnSideEnum.Top, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Left Or ColumnSideEnum.Bottom, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositionList = GetPositionList(nx, ny, d, a, aD, b, bD, ColumnSideEnum.Left Or ColumnSideEnum.Top, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Для прямоугольной/овальной колонны с пояском задается полное кольцо из двух ветвей
    ''' Для прямоугольной/овальной колонны с пояском задается полное кольцо из трёх ветвей
    ''' Для овальной колонны с пояском задается 1 ветвь
    ''' </summary>
    Private Sub CreateDefaultStudrailPositionsCase2BladeColumn()

        ' Blade version of Cases 2 and 9: only the two bottom quarters are built, then the 45°
        ' rule, filtering and mirroring follow.
        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        ' Only the blade side b1 is clamped to b0; a1 is passed to GetPositionList unclamped.
        Dim bD As Double = _BladeColumn.b1
        If _PerimeterDimension IsNot Nothing Then
            bD = Math.Min(bD, _PerimeterDimension.b0)
        End If

        Dim nx As Integer
        Dim ny As Integer

        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 1)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            nx = 1
            ny = 1

            For nRow As Integer = 1 To 3
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 Then
                            nx += 1
                        ElseIf nRow = 3 Then
                            ny += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "F"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 3 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        ' bD·2 is passed as the blade side, so inside GetPositionList b1/2 = bD
                        ' and the side rails spread over bD up from the bottom face. E.g. b = 400,
                        ' bD = 300: sD = 150, dy = 50, side rails between y = −200 and y = 100.
                        Dim myPositionList = GetPositionList(nx, ny, d, a, _BladeColumn.a1, b, bD * 2, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositionList = GetPositionList(nx, ny, d, a, _BladeColumn.a1, b, bD * 2, ColumnSideEnum.Left Or ColumnSideEnum.Bottom, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        ' Same 45° top-corner rule as Case 2, applied before the filter so this
                        ' diagonal is filtered too.
                        If Math.Abs(_Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            Dim a2 As Double = a / 2
                            Dim b2 As Double = b / 2
                            If (_Position.Geometry.Column.IsEdgeUp AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) > 44.999) Or
                               (_Position.Geometry.Column.IsEdgeDown AndAlso _Position.Geometry.Column.e_Angle(SellaVia.Measurement.Degree.DEG) < -44.999) Then
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+a2, +b2), New SellaVia.Math.Vector2D(1, 0))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            Else
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            End If
                        End If


                        ' Walks backwards so removing a rail does not shift the indices still to
                        ' be checked; unlike Case 2, every rail in the group is filtered here, not
                        ' only the side rails.
                        For z As Integer = myPositions.PositionList.Count - 1 To 0 Step -1
                            If Not (IsRailOnEdgesAllowed(myPositions.PositionList(z))) Then
                                myPositions.PositionList.Remove(myPositions.PositionList(z))
                            End If
                        Next

                        ' Same orientation mirrors as Case 9: 0° for IsEdgeDown, 135° for
                        ' IsEdgeLeft, 45° for IsEdgeRight, first match only.
                        If _Position.Geometry.Column.IsEdgeDown Then

                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 0)
                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 0)

                            Next
                        ElseIf _Position.Geometry.Column.IsEdgeLeft Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 135)
                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 135)

                            Next
                        ElseIf _Position.Geometry.Column.IsEdgeRight Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 45)
                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 45)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Строится полное кольцо из двух веток для прямоугольной колонны при наличии пояска 
    ''' Строится полное кольцо из трёх веток для прямоугольной колонны при наличии пояска
    ''' Одна ветвь для овальной колонны при наличии пояска
    ''' </summary>
    Private Sub CreateDefaultStudrailPositionsCase3BladeColumn()

        ' Blade version of Case 3: only the two right quarters are built.
        Dim a As Double = _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm)
        Dim b As Double = _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm)

        Dim nx As Integer
        Dim ny As Integer

        ' Only the blade side a1 is clamped to a0; b1 is passed unclamped.
        Dim aD As Double = _BladeColumn.a1
        If _PerimeterDimension IsNot Nothing Then
            aD = Math.Min(aD, _PerimeterDimension.a0)
        End If

        For d As Integer = 1 To _maxDiagonalsCount
            Dim strDName As String = String.Empty
            If d > 1 Then strDName = String.Format("+{0}", (d - 1) * 1)
            Dim nRows As Integer = IIf(_maxStudRailDistance > 0, 2, 1)

            nx = 1
            ny = 1

            For nRow As Integer = 1 To 3
                For i As Integer = 1 To nRows
                    If i = 1 Then
                        If nRow = 1 Then
                            nx = 1
                            ny = 1
                        ElseIf nRow = 2 Then
                            ny += 1
                        ElseIf nRow = 3 Then
                            nx += 1
                        End If
                    End If
                    If Not (i = 2 And nx = 1) OrElse ny <> 1 Then
                        Dim strDirection As String = "F"
                        Dim myCode As String = "{0}{1}{2}"

                        Dim nDC As Integer = 3 + (nRow - 1) * 1
                        Dim myPositions = New StudrailPositions(String.Format(myCode, strDirection, nDC.ToString, strDName))
                        _ListOfStudrailPositions.Add(myPositions)

                        ' aD·2 makes a1/2 = aD inside GetPositionList, so the top and bottom rails
                        ' of each right quarter spread over aD, ending at the right face x = a/2.
                        Dim myPositionList = GetPositionList(nx, ny, d, a, aD * 2, b, _BladeColumn.b1, ColumnSideEnum.Right Or ColumnSideEnum.Bottom, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        myPositionList = GetPositionList(nx, ny, d, a, aD * 2, b, _BladeColumn.b1, ColumnSideEnum.Right Or ColumnSideEnum.Top, i = 2)

                        For x As Integer = 0 To myPositionList.Count - 1
                            myPositions.PositionList.Add(myPositionList(x))
                        Next

                        ' Same 45° left-corner rule on c_Angle as Case 3, placed before the
                        ' filter.
                        If Math.Abs(_Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG)) > 44.999 Then
                            Dim a2 As Double = a / 2
                            Dim b2 As Double = b / 2
                            If (_Position.Geometry.Column.IsEdgeLeft AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) > 44.999) Or
                               (_Position.Geometry.Column.IsEdgeRight AndAlso _Position.Geometry.Column.c_Angle(SellaVia.Measurement.Degree.DEG) < -44.999) Then
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, +b2), New SellaVia.Math.Vector2D(0, 1))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            Else
                                Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-a2, -b2), New SellaVia.Math.Vector2D(-1, 0))
                                myPosition.Direction.Rotate(45)
                                myPositions.PositionList.Add(myPosition)
                            End If
                        End If

                        For z As Integer = myPositions.PositionList.Count - 1 To 0 Step -1
                            If Not (IsRailOnEdgesAllowed(myPositions.PositionList(z))) Then
                                myPositions.PositionList.Remove(myPositions.PositionList(z))
                            End If
                        Next

                        ' IsEdgeRight mirrors about the 90° line, as in Case 3, moving the
                        ' quarters to the left side.
                        If _Position.Geometry.Column.IsEdgeRight Then
                            Dim center = New SellaVia.Math.PointD
                            For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).InsertPoint, center, 90)
                                SellaVia.Math.VectorGeo.Mirror(myPositions.PositionList(index0).Direction, center, 90)

                            Next
                        End If

                        myPositions.PositionList.Sort()
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Для овальной колонны с пояском задается кольца, аналогичные Case10
    ''' </summary>
    Private Sub CreateDefaultStudrailPositionsCase10BladeColumn()

        ' Builds only the 'Q'-style ring of Case 10, with rails at both ends of each semicircle
        ' 180/(cn/2 − 1) apart, for cn = 10 to 18.
        Dim a As Double = Math.Max(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))
        Dim b As Double = Math.Min(_Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm), _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm))

        Dim d As Double = Math.Abs(a - b) / 2
        Dim b2 As Double = b / 2

        Dim nn As Integer() = {10, 12, 14, 16, 18}

        For n As Integer = 0 To nn.GetUpperBound(0)

            Dim cn As Integer = nn(n)

            ' cn / 2 is floating division in Visual Basic, so the value is a Double; for the even
            ' counts used it prints as 5 to 9, giving names U5 to U9.
            Dim myPositions = New StudrailPositions(String.Format("{0}{1:0}", "U", (cn / 2).ToString))
            _ListOfStudrailPositions.Add(myPositions)


            Dim myPosition As StudrailPosition

            Dim vecArcEnd As SellaVia.Math.Vector2D
            Dim vecArcStart As SellaVia.Math.Vector2D
            Dim vecCircleCenter As New SellaVia.Math.Vector2D(0, 0)
            Dim vecCircleRadius As New SellaVia.Math.Vector2D(1, 0)
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(d, 0), b2, vecCircleCenter, vecCircleRadius, -90, 90, True)

            If vecArcEnd IsNot Nothing Then
                vecArcStart = New SellaVia.Math.Vector2D(d, 0)
                For index0 As Integer = 0 To CInt(cn / 2) - 1
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd.X, vecArcEnd.Y)
                    newVecArc.RotateAt(-90, vecArcStart)
                    Dim angle As Double = 180 / (cn / 2 - 1)
                    newVecArc.RotateAt(index0 * angle, vecArcStart)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            vecCircleRadius.X = -1
            vecCircleRadius.Y = 0
            vecCircleRadius *= (a ^ 2 + b ^ 2)

            vecArcEnd = VectorGeo.IntersectionLineCircle(New SellaVia.Math.Vector2D(-d, 0), b2, vecCircleCenter, vecCircleRadius, 90, 270, True)

            If vecArcEnd IsNot Nothing Then
                vecArcStart = New SellaVia.Math.Vector2D(-d, 0)
                For index0 As Integer = 0 To CInt(cn / 2) - 1
                    Dim newVecArc As New SellaVia.Math.Vector2D(vecArcEnd.X, vecArcEnd.Y)
                    newVecArc.RotateAt(-90, vecArcStart)
                    Dim angle As Double = 180 / (cn / 2 - 1)
                    newVecArc.RotateAt(index0 * angle, vecArcStart)

                    Dim newvecDircetion As New SellaVia.Math.Vector2D(-1, 0)
                    newvecDircetion.Rotate(-90)
                    newvecDircetion.Rotate(index0 * angle)

                    myPosition = New StudrailPosition(newVecArc, newvecDircetion)
                    myPositions.PositionList.Add(myPosition)
                Next
            End If

            If _Position.Geometry.Column.A(SellaVia.Measurement.Linear.mm) < _Position.Geometry.Column.B(SellaVia.Measurement.Linear.mm) Then
                Dim center = New SellaVia.Math.PointD
                For index0 As Integer = 0 To myPositions.PositionList.Count - 1

                    myPositions.PositionList(index0).InsertPoint.Rotate(90)
                    myPositions.PositionList(index0).Direction.Rotate(90)

                Next
            End If

            myPositions.PositionList.Sort()

        Next

    End Sub

    ''' <summary>
    ''' Builds the rails for one half or quarter of a blade column. The piece is first centred on
    ''' the origin, then shifted so its outer faces land on the column faces ±a/2, ±b/2. na and nb
    ''' count rails along x and y, nd counts diagonals per corner, a1 and b1 are blade sizes, and
    ''' optimizeArrangement selects the spacing-limited spread.
    ''' </summary>
    Private Function GetPositionList(na As Integer, nb As Integer, nd As Integer,
                                     a As Double, a1 As Double, b As Double, b1 As Double,
                                     columnSide As ColumnSideEnum,
                                     ByVal optimizeArrangement As Boolean) As List(Of SOLRITO.Contracts.IStudrailPosition)

        Dim positions As New List(Of SOLRITO.Contracts.IStudrailPosition)

        ' s and sD are a quarter of the blade sizes, s2 and sD2 half of the column sides. A half
        ' piece spans a1/2 (or b1/2), so before the shift its ends lie at ±s (or ±sD).
        Dim s = a1 / 4
        Dim sD = b1 / 4
        Dim s2 = a / 2
        Dim sD2 = b / 2

        Select Case columnSide

            Case ColumnSideEnum.Left, ColumnSideEnum.Right

                ' The spread covers a1/2, the half's length. Unlike the builders above, edge
                ' distances here are not passed through RoundUpCommonFactor.
                Dim xEdgeDistance = Math.Max(minEdgeDistance, (a1 / 2 - (na - 1) * _maxStudRailDistance) / 2)

                Dim x As Double
                For c As Integer = 1 To na
                    ' The na > 1 guard keeps the spacing formula from dividing by zero. A single
                    ' rail, or the equal-parts choice, centres rails in na equal segments.
                    If optimizeArrangement AndAlso na > 1 Then
                        x = xEdgeDistance + (c - 1) / (na - 1) * (a1 / 2 - 2 * xEdgeDistance) - s
                    Else
                        x = (0.5 / na + (c - 1) / na) * a1 / 2 - s
                    End If

                    ' Top and bottom rails sit on y = ±b/2, the full column faces, pointing away
                    ' from them.
                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -sD2), New SellaVia.Math.Vector2D(0, -1))
                    positions.Add(myPosition)

                    myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, +sD2), New SellaVia.Math.Vector2D(0, 1))
                    positions.Add(myPosition)

                Next

                'Y
                Dim yEdgeDistance = Math.Max(minEdgeDistance, (b - (nb - 1) * _maxStudRailDistance) / 2)
                Dim y As Double
                For c As Integer = 1 To nb
                    If optimizeArrangement AndAlso nb > 1 Then
                        y = yEdgeDistance + (c - 1) / (nb - 1) * (b - 2 * yEdgeDistance) - sD2
                    Else
                        y = (0.5 / nb + (c - 1) / nb) * b - sD2
                    End If

                    ' Side rails only on the outer end x = s of the half, spread over the full
                    ' column side b.
                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(s, y), New SellaVia.Math.Vector2D(1, 0))
                    positions.Add(myPosition)

                Next


                'Edges
                Dim basicPositionAngle As Double = 90 / (nd + 1)

                ' Diagonals at the two outer corners: the bottom one turned from −y, the top one
                ' turned from +x.
                For c As Integer = 1 To nd
                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(s, -sD2), New SellaVia.Math.Vector2D(0, -1))
                    myPosition.Direction.Rotate(basicPositionAngle * c)
                    positions.Add(myPosition)

                    myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(s, +sD2), New SellaVia.Math.Vector2D(+1, 0))
                    myPosition.Direction.Rotate(basicPositionAngle * c)
                    positions.Add(myPosition)
                Next

                'Edges
                Dim dx As Double = a / 2 - a1 / 4
                ' dx = a/2 − a1/4 moves the outer end x = s onto the right face x = a/2; only
                ' insert points move, directions stay. E.g. a = 400, a1 = 600: s = 150, dx = 50,
                ' so the half spans −100 to 200. The 0.0001 tolerance skips a zero shift.
                If Math.Abs(dx) > 0.0001 Then
                    For i As Integer = 0 To positions.Count - 1
                        positions(i).InsertPoint.X += dx
                    Next
                End If

                ' The left half is produced as the mirror of the right half about the 90° line
                ' through the origin.
                If columnSide = ColumnSideEnum.Left Then
                    Dim center = New SellaVia.Math.PointD
                    For index0 As Integer = 0 To positions.Count - 1

                        SellaVia.Math.VectorGeo.Mirror(positions(index0).InsertPoint, center, 90)
                        SellaVia.Math.VectorGeo.Mirror(positions(index0).Direction, center, 90)

                    Next
                End If

            ' Same idea along y: rails on the bottom face across the full a, side rails on both
            ' side faces across b1/2, and diagonals at both bottom corners. Lowering by dy = b/2 −
            ' b1/4 lands y = −sD on −b/2, and Top is the mirror about the 0° line.
            Case ColumnSideEnum.Top, ColumnSideEnum.Bottom

                'X

                Dim xEdgeDistance = Math.Max(minEdgeDistance, (a - (na - 1) * _maxStudRailDistance) / 2)
                Dim x As Double
                For c As Integer = 1 To na
                    If optimizeArrangement AndAlso na > 1 Then
                        x = xEdgeDistance + (c - 1) / (na - 1) * (a - 2 * xEdgeDistance) - s2
                    Else
                        x = (0.5 / na + (c - 1) / na) * a - s2
                    End If

                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(x, -sD), New SellaVia.Math.Vector2D(0, -1))
                    positions.Add(myPosition)

                Next

                'Y
                Dim yEdgeDistance = Math.Max(minEdgeDistance, (b1 / 2 - (nb - 1) * _maxStudRailDistance) / 2)

                Dim y As Double
                For c As Integer = 1 To nb
                    If optimizeArrangement AndAlso nb > 1 Then
                        y = yEdgeDistance + (c - 1) / (nb - 1) * (b1 / 2 - 2 * yEdgeDistance) - sD
                    Else
                        y = (0.5 / nb + (c - 1) / nb) * b1 / 2 - sD
                    End If

                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-s2, y), New SellaVia.Math.Vector2D(-1, 0))
                    positions.Add(myPosition)

                    myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+s2, y), New SellaVia.Math.Vector2D(1, 0))
                    positions.Add(myPosition)

                Next

                'Edges
                Dim basicPositionAngle As Double = 90 / (nd + 1)

                For c As Integer = 1 To nd
                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(+s2, -sD), New SellaVia.Math.Vector2D(0, -1))
                    myPosition.Direction.Rotate(basicPositionAngle * c)
                    positions.Add(myPosition)

                    myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(-s2, -sD), New SellaVia.Math.Vector2D(-1, 0))
                    myPosition.Direction.Rotate(basicPositionAngle * c)
                    positions.Add(myPosition)
                Next

                'Edges
                Dim dy As Double = b / 2 - b1 / 4
                ' Only insert points are shifted down; directions stay as built.
                If Math.Abs(dy) > 0.0001 Then
                    For i As Integer = 0 To positions.Count - 1
                        positions(i).InsertPoint.Y -= dy
                    Next
                End If

                If columnSide = ColumnSideEnum.Top Then
                    Dim center = New SellaVia.Math.PointD
                    For index0 As Integer = 0 To positions.Count - 1

                        SellaVia.Math.VectorGeo.Mirror(positions(index0).InsertPoint, center, 0)
                        SellaVia.Math.VectorGeo.Mirror(positions(index0).Direction, center, 0)

                    Next
                End If

            ' Combined flags: one quarter with na rails on the bottom face across a1/2, nb on the
            ' right face across b1/2, and nd diagonals at the corner (s, −sD).
            Case Else

                Dim xEdgeDistance = Math.Max(minEdgeDistance, (a1 / 2 - (na - 1) * _maxStudRailDistance) / 2)
                Dim yEdgeDistance As Double

                For c As Integer = 1 To na
                    If optimizeArrangement AndAlso na > 1 Then
                        ' In this branch yEdgeDistance holds the x coordinate of each bottom rail,
                        ' and xEdgeDistance holds the edge distance; the next loop reuses the pair
                        ' for the y direction.
                        yEdgeDistance = xEdgeDistance + (c - 1) / (na - 1) * (a1 / 2 - 2 * xEdgeDistance) - s
                    Else
                        yEdgeDistance = (0.5 / na + (c - 1) / na) * a1 / 2 - s
                    End If

                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(yEdgeDistance, -sD), New SellaVia.Math.Vector2D(0, -1))
                    positions.Add(myPosition)

                Next

                ' Edge distance for the right-face rails, measured over the quarter's side length
                ' b1/2.
                xEdgeDistance = Math.Max(minEdgeDistance, (b1 / 2 - (nb - 1) * _maxStudRailDistance) / 2)

                For c As Integer = 1 To nb
                    If optimizeArrangement AndAlso nb > 1 Then
                        yEdgeDistance = xEdgeDistance + (c - 1) / (nb - 1) * (b1 / 2 - 2 * xEdgeDistance) - sD
                    Else
                        yEdgeDistance = (0.5 / nb + (c - 1) / nb) * b1 / 2 - sD
                    End If

                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(s, yEdgeDistance), New SellaVia.Math.Vector2D(1, 0))
                    positions.Add(myPosition)
                Next

                'Edges
                Dim basicPositionAngle As Double = 90 / (nd + 1)

                For c As Integer = 1 To nd
                    Dim myPosition = New StudrailPosition(New SellaVia.Math.Vector2D(s, -sD), New SellaVia.Math.Vector2D(0, -1))
                    myPosition.Direction.Rotate(basicPositionAngle * c)
                    positions.Add(myPosition)
                Next

                'Edges
                Dim dx As Double = a / 2 - a1 / 4
                Dim dy As Double = b / 2 - b1 / 4

                ' Both shifts together move the corner (s, −sD) onto (a/2, −b/2), so the quarter
                ' always starts at the bottom-right corner of the column.
                If Math.Abs(dx) > 0.0001 Or Math.Abs(dy) > 0.0001 Then
                    For i As Integer = 0 To positions.Count - 1
                        positions(i).InsertPoint.X += dx
                        positions(i).InsertPoint.Y -= dy
                    Next
                End If

                ' The Top and Left bits mirror independently, so Left Or Top ends at the top-left
                ' corner and Right Or Bottom stays where it was built.
                If (columnSide And ColumnSideEnum.Top) <> 0 Then
                    Dim center = New SellaVia.Math.PointD
                    For index0 As Integer = 0 To positions.Count - 1

                        SellaVia.Math.VectorGeo.Mirror(positions(index0).InsertPoint, center, 0)
                        SellaVia.Math.VectorGeo.Mirror(positions(index0).Direction, center, 0)

                    Next
                End If

                If (columnSide And ColumnSideEnum.Left) <> 0 Then
                    Dim center = New SellaVia.Math.PointD
                    For index0 As Integer = 0 To positions.Count - 1

                        SellaVia.Math.VectorGeo.Mirror(positions(index0).InsertPoint, center, 90)
                        SellaVia.Math.VectorGeo.Mirror(positions(index0).Direction, center, 90)

                    Next
                End If

        End Select

        ' Returns a new list on each call; the callers copy its rails into their group and sort
        ' the group there.
        Return positions

    End Function

End Class
