' Draws a 2D cross-section of a slab meeting a column, then lays reinforcement and dimension lines
' over it. initPolygon builds a six-point outline, its edge lines, a strip rectangle and a
' penetration polyline once, and on later calls only moves them. Init and Modify reset the print
' overrides ls and hmMultiplicator to 0 and 6, and InitPrinting may replace them before it redraws
' the outline. MoveBar, SetHdbZDimesnionLines and SetLatticeGirderDimLines each call ClearDimLines
' before adding their own lines, so only one set of dimension lines exists at a time.
' CreateInputDimensionLines and every dimension setter read outline points, so the outline must
' exist before they run.
Imports Pririra.Graphic2D
Imports HdbZ.Graphic2D
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia.Clipping
Imports SellaVia.Data
Imports SellaVia.Math
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Keeps each child it adds with Me.Add in a field, so later calls can move the children without
''' searching the collection.
''' </summary>
Public Class SlabCut
    Inherits ASlabCutGraphicBase

#Region "Fields"
    ''' <summary>
    ''' Nothing until initPolygon runs; initPolygon also treats Nothing as the signal to recreate
    ''' every child object.
    ''' </summary>
    Private polygon As vp_Polygon = Nothing
    Private slab As Slab
    Private column As Column
    ''' <summary>
    ''' Copied from UnitCase in Init and passed to initPolygon by InitPrinting. initPolygon still
    ''' reads UnitCase directly for its column-width condition.
    ''' </summary>
    Private geoCase As Integer
    ''' <summary>
    ''' Vertical length of the column stub drawn beyond the slab, fixed at 0.5 m and converted to
    ''' measurementUnit wherever it is used.
    ''' </summary>
    Private support As Linear = Linear.Create(0.5, Linear.m)
    Private rectangle As vp_Rectangle
    Private LineLeft As vp_Line
    Private LineRight As vp_Line
    Private LineUp As vp_Line
    Private LineBottom As vp_Line
    Private LineEnd As vp_Line
    ''' <summary>
    ''' A three-point path: down or up the penetration depth from the stub corner, then back across
    ''' the column width.
    ''' </summary>
    Private m_penetrationLine As vp_PolyLine
    ''' <summary>
    ''' Multiplies slab.dm to give how far the slab part reaches past the column: 6 by default, 1 or
    ''' 2 after InitPrinting.
    ''' </summary>
    Private hmMultiplicator As Integer = 6
    ''' <summary>
    ''' Extra slab length in cm added after the column. It is non-zero only after InitPrinting finds
    ''' a positive LsAvailable.
    ''' </summary>
    Private ls As Double = 0
    ''' <summary>
    ''' Passed on to SteelShearHead2DFactory whenever setDimLines builds a steel shear head cut.
    ''' </summary>
    Private m_withEventHandling As Boolean
#End Region 'Fields

    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(_Viewport, serviceContainer)

        m_withEventHandling = withEventHandling
    End Sub


#Region "Properties"
    ''' <summary>
    ''' Returns Nothing until initPolygon has created the polyline.
    ''' </summary>
    Public ReadOnly Property PenetrationLine() As vp_PolyLine
        Get
            Return m_penetrationLine
        End Get
    End Property

#End Region

#Region "OverridedMethodes"
    ''' <summary>
    ''' Init Slab
    ''' </summary>
    ''' <param name="position"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Init(ByRef position As HDBPosition)
        ' Clear sets polygon to Nothing, which forces the next initPolygon to build fresh children
        ' instead of reusing old ones.
        Clear()
        ls = 0
        hmMultiplicator = 6
        Me.slab = position.Geometry.Slab
        Me.column = position.Geometry.Column
        geoCase = position.Common.UnitCase
        ' initPolygon, IsPenetrationLineVisible and the dimension methods all read their inputs
        ' from m_position, not from the argument.
        m_position = position
        MyBase.Init(position)
        ' Reads points 3 and 4 of the outline, so the outline must already be built when this line
        ' runs.
        CreateInputDimensionLines()
        SetBounds()
    End Sub

    ''' <summary>
    ''' Reads Results.OuterPerimeter.LsAvailable by reflection, so any Results type with those
    ''' property names works. If a property or value along the path is missing, ls and
    ''' hmMultiplicator keep their values from Init or Modify. Example: with slab.dm 20 and
    ''' LsAvailable converted to 35 cm, the slab extends 20*1+35 = 55 past the column instead of the
    ''' default 20*6 = 120.
    ''' </summary>
    Public Overrides Sub InitPrinting(specification As String)
        If m_position.Results IsNot Nothing Then
            Dim propInfoOuterPerimeter = m_position.Results.GetType().GetProperty("OuterPerimeter")
            If propInfoOuterPerimeter IsNot Nothing Then
                Dim outerPerimeter = propInfoOuterPerimeter.GetValue(m_position.Results)
                If outerPerimeter IsNot Nothing Then
                    propInfoOuterPerimeter = outerPerimeter.GetType().GetProperty("LsAvailable")
                    If propInfoOuterPerimeter IsNot Nothing Then
                        Dim lsAvailable As Double = propInfoOuterPerimeter.GetValue(outerPerimeter)
                        If lsAvailable > 0 Then
                            ' LsAvailable is taken to be in the main linear unit and stored in cm.
                            ls = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).Convert(lsAvailable, m_measurementService.MainLinearUnit, Linear.cm)
                            hmMultiplicator = 1
                        Else
                            hmMultiplicator = 2
                        End If
                    End If
                End If
            End If
        End If
        ' Redraws the outline so the new length takes effect. This runs even when the reflection
        ' path found nothing.
        initPolygon(geoCase)
    End Sub

    ''' <summary>
    ''' Drops any print-time lengthening, so after a property change the editor shows the default
    ''' slab length again.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        ls = 0
        hmMultiplicator = 6
        MyBase.Modify(changedProperty)
        ' Removes the previous input dimension lines first; otherwise CreateInputDimensionLines
        ' would add a second set beside them.
        ClearDimLines()
        CreateInputDimensionLines()
        SetBounds()
    End Sub
    ''' <summary>
    ''' Initialize all GraphicObjects of the Slab
    ''' </summary>
    ''' <param name="geoCase">Cases of Column Cross-Section defined in SellaVia.Math.Polygon</param>
    ''' <remarks></remarks>
    Protected Overrides Sub initPolygon(geoCase As Integer)
        ' Creates the children only once and keeps them in this object's collection. Every later
        ' call just repositions them.
        If polygon Is Nothing Then
            polygon = New vp_Polygon()
            polygon.CreatePoints(6)
            LineLeft = New vp_Line()
            LineLeft.LineStyle = DashStyle.DashDot
            LineRight = New vp_Line()
            LineEnd = New vp_Line()
            LineUp = New vp_Line()
            LineBottom = New vp_Line()
            m_penetrationLine = New vp_PolyLine()
            m_penetrationLine.CreatePoints(3)
            rectangle = New vp_Rectangle()
            Me.Add(polygon)
            Me.Add(LineLeft)
            Me.Add(LineRight)
            Me.Add(LineEnd)
            Me.Add(LineUp)
            Me.Add(LineBottom)
            Me.Add(rectangle)
            Me.Add(m_penetrationLine)
            ' Gives the polygon no outline colour of its own. Its visible edges come from the
            ' separate lines, which can be styled one by one, as LineLeft is dash-dot.
            polygon.LineColor = polygon.FillColor

        End If
        ' With the stub on top, the points run: top of stub, stub right side, slab face, far end,
        ' opposite face and back to x = 0. Example: h 30, support 50, a 40, dm 20, multiplier 6,
        ' ls 0 gives (0,65) (40,65) (40,15) (160,15) (160,-15) (0,-15).
        If SupportIsTop Then
            ' For a single foundation, point 3 ends at a/2 + SingleFoundationLX/2, half of that
            ' length measured from the column's centre line. Point 5 returns to x = 0.
            If slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
                polygon.SetPoint(0, 0, slab.h.Value(measurementUnit) / 2 + support.Value(measurementUnit))
                polygon.SetPointDelta(1, column.a(measurementUnit), 0)
                polygon.SetPointDelta(2, 0, -support.Value(measurementUnit))
                polygon.SetPointDelta(3, slab.SingleFoundationLX(measurementUnit) / 2 - column.a(measurementUnit) / 2, 0)
                polygon.SetPointDelta(4, 0, -slab.h.Value(measurementUnit))
                polygon.SetPointDelta(5, -column.a(measurementUnit) / 2 - slab.SingleFoundationLX(measurementUnit) / 2, 0)
            Else
                polygon.SetPoint(0, 0, slab.h.Value(measurementUnit) / 2 + support.Value(measurementUnit))
                polygon.SetPointDelta(1, column.a(measurementUnit), 0)
                polygon.SetPointDelta(2, 0, -support.Value(measurementUnit))
                polygon.SetPointDelta(3, slab.dm.Value(measurementUnit) * hmMultiplicator + ls, 0)
                polygon.SetPointDelta(4, 0, -slab.h.Value(measurementUnit))
                polygon.SetPointDelta(5, -column.a(measurementUnit) - slab.dm.Value(measurementUnit) * hmMultiplicator - ls, 0)
            End If


            ' Starts at point 2, where the stub meets the slab. It goes into the slab by
            ' PenetrationDepth, then runs back to x = 0 across the column.
            m_penetrationLine.SetPoint(0, polygon.Point(2).X, polygon.Point(2).Y)
            m_penetrationLine.SetPointDelta(1, 0, -column.PenetrationDepth(measurementUnit))
            m_penetrationLine.SetPointDelta(2, -column.a(measurementUnit), 0)
        Else
            ' Mirror of the case above: the stub hangs below, so the vertical deltas change sign
            ' and point 4 climbs by slab.h.
            polygon.SetPoint(0, 0, -slab.h.Value(measurementUnit) / 2 - support.Value(measurementUnit))
            ' Uses column.b instead of column.a as the drawn column width. All three operands are
            ' evaluated (And, not AndAlso), so m_position.Pririra is read even when the product is
            ' not HDB.
            Dim condition = m_position.Common.Product = EProduct.HDB And
                           m_position.Pririra.DirectionOfFDB.Equals(ELatticeGirderDirection.PerpendicularToEdgeOfSlab) And
                           (m_position.Common.UnitCase < 5 Or m_position.Common.UnitCase > 7)
            If condition Then
                polygon.SetPointDelta(1, column.b(measurementUnit), 0)
            Else
                polygon.SetPointDelta(1, column.a(measurementUnit), 0)
            End If
            polygon.SetPointDelta(2, 0, support.Value(measurementUnit))
            polygon.SetPointDelta(3, slab.dm.Value(measurementUnit) * hmMultiplicator + ls, 0)
            polygon.SetPointDelta(4, 0, slab.h.Value(measurementUnit))
            If condition Then
                polygon.SetPointDelta(5, -column.b(measurementUnit) - slab.dm.Value(measurementUnit) * hmMultiplicator - ls, 0)
            Else
                polygon.SetPointDelta(5, -column.a(measurementUnit) - slab.dm.Value(measurementUnit) * hmMultiplicator - ls, 0)
            End If


            m_penetrationLine.SetPoint(0, polygon.Point(2).X, polygon.Point(2).Y)
            m_penetrationLine.SetPointDelta(1, 0, column.PenetrationDepth(measurementUnit))
            ' Crosses the same width, b or a, that the outline used for the stub.
            m_penetrationLine.SetPointDelta(2, -If(condition, column.b(measurementUnit), column.a(measurementUnit)), 0)
        End If

        ' The line names fit the stub-below case. With the stub on top, LineBottom (points 2 to 3)
        ' lies on the upper face y = h/2, and LineUp (points 4 to 5) lies on the lower face.
        LineLeft.SetValue(polygon.Point(0), polygon.Point(5))
        LineRight.SetValue(polygon.Point(1), polygon.Point(2))
        LineBottom.SetValue(polygon.Point(2), polygon.Point(3))
        ' Only single foundations close the slab end. Other slabs stay open as a cut.
        LineEnd.Visible = slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation
        ' When hidden, LineEnd keeps its previous coordinates.
        If LineEnd.Visible Then
            LineEnd.SetValue(polygon.Point(3), polygon.Point(4))
        End If

        LineUp.SetValue(polygon.Point(4), polygon.Point(5))

        ' Visibility depends on the design code and on a positive penetration depth; see
        ' IsPenetrationLineVisible.
        m_penetrationLine.Visible = IsPenetrationLineVisible()
        ' The strip runs along LineUp for HDB with upward load and along LineBottom otherwise. Its
        ' height is Max(4, 2.9 + Cu in cm), above the line's start point. Example: Cu 2 cm gives
        ' 4.9, Cu 0.5 cm gives 4. The offset is in cm whatever measurementUnit is.
        If m_position.Common.Product = EProduct.HDB And m_position.Pririra.DirectionOfLoad = EDirectionOfLoad.UpwardLoad Then
            rectangle.SetValue(LineUp.StartPoint.X, LineUp.StartPoint.Y + Math.Max(4, 2.9 + m_position.Geometry.Slab.Cu.Value(Linear.cm)), LineUp.EndPoint.X, LineUp.EndPoint.Y)
        Else
            rectangle.SetValue(LineBottom.StartPoint.X, LineBottom.StartPoint.Y + Math.Max(4, 2.9 + m_position.Geometry.Slab.Cu.Value(Linear.cm)), LineBottom.EndPoint.X, LineBottom.EndPoint.Y)
        End If
        ' The strip appears only for prefabricated (element) slabs: it is the precast plate.
        rectangle.Visible = slab.SlabType = EnumDictionary.SlabTyp.PrefabricatedSlab
    End Sub

    ''' <summary>
    ''' Move reinforcement
    ''' </summary>
    ''' <param name="bar">BarCollection</param>
    ''' <remarks></remarks>
    Public Overrides Sub MoveBar(ByRef bar As BarCutCollection)
        Reset()
        bar.Reset()
        ' c and curmH are the offsets from the upper and lower faces. For HDBArt m_130 the first
        ' bar's BarHeight, given in cm, is added to both. Example: Co 3, Cu 3 and BarHeight 2 give
        ' 5 and 5.
        Dim c = slab.Co.Value(measurementUnit)
        Dim curmH = slab.Cu.Value(measurementUnit)
        If m_position.Arrangement.Art = EnumDictionary.HDBArt.m_130 Then
            If bar.Count > 0 Then
                Dim value = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)) _
                .Convert(bar(0).BarHeight, Linear.cm, measurementUnit)
                c += value
                curmH += value
            End If
        End If

        ' Bars are placed at the column face x (point 1). Lower bars sit curmH above the lower
        ' face, upper bars c below the upper face. The lower face is point 4 with the stub on top
        ' and point 3 otherwise.
        If SupportIsTop Then
            If bar.isDown Then
                bar.MoveTo(polygon.Point(1).X, polygon.Point(4).Y + curmH)
            Else
                bar.MoveTo(polygon.Point(1).X, polygon.Point(3).Y - c)
            End If
        Else
            If bar.isDown Then
                bar.MoveTo(polygon.Point(1).X, polygon.Point(3).Y + curmH)
            Else
                bar.MoveTo(polygon.Point(1).X, polygon.Point(4).Y - c)
            End If
        End If
        ' Dimension lines are built from the bars' new positions. Bounds are recomputed afterwards
        ' so the legend point uses the final extent.
        setDimLines(bar)
        SetBounds()
        ' The legend goes under the lower end of LineLeft, at the lower of Bounds.Bottom and
        ' Bounds.Top minus 65 (stub on top) or 15.
        Me.LegendInsertPoint = New vp_Point(LineLeft.EndPoint.X, Math.Min(Bounds.Bottom, Bounds.Top - IIf(SupportIsTop, 65, 15)))
    End Sub

    ''' <summary>
    ''' Because polygon becomes Nothing, the next initPolygon recreates every child, including those
    ''' whose fields are not reset here.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()
        polygon = Nothing
        LineLeft = Nothing
        LineRight = Nothing
        LineUp = Nothing
        LineBottom = Nothing
    End Sub
#End Region 'OverridedMethodes

#Region "Methods"

    ''' <summary>
    ''' Builds a horizontal chain of gaps from the column face to each item's Distance, then one
    ''' overall line below it. Example: a 40 and distances 60, 90, 150 give parts (40,20) (60,30)
    ''' (90,60), with an overall part (40,110).
    ''' </summary>
    Public Overrides Sub SetHdbZDimesnionLines(ByRef HdbZ As HDBZCutCollection)
        ClearDimLines()

        Dim dimlines As New DimensionLines(Viewport, ServiceContainer)
        Dim elements As New List(Of DimensionLinePart)
        Dim dimelines As New DimensionLines(Viewport, ServiceContainer)
        Dim dimeelements As New List(Of DimensionLinePart)

        Dim distance As Double = 0
        Dim breite As Double = 0

        For Each item As HDBZCut In HdbZ.Collection
            ' An index of 0 marks the first item, whose gap is measured from the column face
            ' rather than from a previous item.
            If HdbZ.Collection.IndexOf(item) = 0 Then
                Dim width = item.Distance - m_position.Geometry.Column.a(measurementUnit)
                breite += width
                elements.Add(New DimensionLinePart(m_position.Geometry.Column.a(measurementUnit), width, String.Empty, True, ""))
                distance = item.Distance
            Else
                Dim width = item.Distance - distance
                breite += width
                elements.Add(New DimensionLinePart(distance, width, String.Empty, True, ""))
                distance = item.Distance
            End If
        Next
        ' Both chains hang at y = -h/2, and the overall chain is offset by the first chain's
        ' ElementHeigth.
        dimlines.setValues(0, -slab.h.Value(measurementUnit) / 2, elements, False)
        Add(dimlines)

        dimeelements.Add(New DimensionLinePart(m_position.Geometry.Column.a(measurementUnit), breite, String.Empty, True, ""))
        dimelines.setValues(0, -slab.h.Value(measurementUnit) / 2 - dimlines.ElementHeigth, dimeelements, False)
        Add(dimelines)

        Dim heigth = HdbZ.Bounds.Height

        Dim co_cu As New DimensionLines(Viewport, ServiceContainer)
        Dim dmy_h As New DimensionLines(Viewport, ServiceContainer)
        ' A zero or negative height skips the vertical chains. The chain of Co, heigth - Cu and Cu
        ' then covers Co + heigth, starting at y = h/2 at the slab end.
        If heigth > 0 Then
            Dim d_h As New List(Of DimensionLinePart)

            d_h.Add(New DimensionLinePart(0, slab.Co.Value(measurementUnit), String.Empty, False, ""))
            d_h.Add(New DimensionLinePart(slab.Co.Value(measurementUnit), heigth - slab.Cu.Value(measurementUnit), String.Empty, False, ""))
            d_h.Add(New DimensionLinePart(slab.Co.Value(measurementUnit) + heigth - slab.Cu.Value(measurementUnit), slab.Cu.Value(measurementUnit), String.Empty, False, ""))

            co_cu.setValues(LineBottom.EndPoint.X, slab.h.Value(measurementUnit) / 2, d_h, False)
            Add(co_cu)

            Dim zHeigth As New List(Of DimensionLinePart)
            zHeigth.Add(New DimensionLinePart(0, slab.h.Value(measurementUnit), String.Empty, False, ""))
            dmy_h.setValues(LineBottom.EndPoint.X + co_cu.ElementHeigth, slab.h.Value(measurementUnit) / 2, zHeigth, False)
            Add(dmy_h)
        End If
        SetBounds()
        ' co_cu and dmy_h are created outside the If, so their ElementHeigth can be read even when
        ' they were never added.
        Me.LegendInsertPoint = New vp_Point(LineLeft.EndPoint.X, Bounds.Top - slab.h.Value(measurementUnit) / 2 - co_cu.ElementHeigth - dmy_h.ElementHeigth)

    End Sub
    ''' <summary>
    ''' All needed dimensional lines are created used.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setDimLines(ByRef bars As BarCutCollection)
        ClearDimLines()

        Dim positionLines As New DimensionLines(Viewport, ServiceContainer)
        Dim positionDiameters As New DimensionLines(Viewport, ServiceContainer)
        Dim posList As New List(Of DimensionLinePart)
        Dim positionListD As New List(Of DimensionLinePart)
        Dim distance = 0.0
        Dim coHDimeLines As New List(Of DimensionLinePart)
        Dim coHDwidthLines As New DimensionLines(Viewport, ServiceContainer)
        Dim coHDwZLines As New List(Of DimensionLinePart)
        Dim zHeigth As New DimensionLines(Viewport, ServiceContainer)

        Dim steelShearHeads As ASteelShearHeadCut = Nothing

        ' A shear head cut is created only when Results implements ISteelShearHeadResults. It is
        ' used for its bounds and ColumnSupernatant, not added here.
        If m_position.Results IsNot Nothing AndAlso TypeOf m_position.Results Is Calculation.ISteelShearHeadResults Then
            steelShearHeads = New SteelShearHead2DFactory(ServiceContainer, m_withEventHandling) _
                .createSteelShearHeadCut(Viewport, DirectCast(m_position.Results, Calculation.ISteelShearHeadResults), m_position)
        End If

        Dim li = New vp_Dimensional_Line(Viewport), distl = New vp_Dimensional_Line(Viewport), distr = New vp_Dimensional_Line(Viewport)
        Dim widthOfColums = 0.0
        If steelShearHeads IsNot Nothing Then
            widthOfColums += steelShearHeads.ColumnSupernatant()
        End If

        ' The first spacing of group 0 also covers widthOfColums, and the first spacing of each
        ' later group also covers the previous group's LastDistance. Example: no shear head, group
        ' 0 with Distance 10 and spacings 10 and 15, LastDistance 5, then group 1 with spacing 12,
        ' gives parts (0,20) (20,15) (35,17).
        For i = 0 To bars.Count - 1
            Dim BarCut = bars.Item(i)
            If i = 0 Then
                widthOfColums += BarCut.Distance
            End If
            For j = 0 To BarCut.Count - 1
                Dim width = BarCut.Item(j).Distance
                If i = 0 AndAlso j = 0 Then
                    width = widthOfColums + width
                ElseIf j = 0 AndAlso i > 0 Then
                    width = width + bars.Item(i - 1).LastDistance
                End If
                positionListD.Add(New DimensionLinePart(distance, width, String.Empty, True, ""))
                distance += width
            Next
        Next
        ' Takes group 0's Distance back out, so with a shear head widthOfColums again holds only
        ' ColumnSupernatant.
        If steelShearHeads IsNot Nothing AndAlso bars.Count > 0 Then
            widthOfColums = widthOfColums - bars(0).Distance
        End If

        'The breadth and the height of the column
        Dim index As Integer = bars.Count - 1
        If index >= 0 Then
            Dim BarCut = bars.Item(index)
            ' Adds a closing part of the last group's LastDistance for every arrangement except
            ' HDBArt m_110.
            If (Not m_position.Arrangement.Art = EnumDictionary.HDBArt.m_110) Then
                positionListD.Add(New DimensionLinePart(distance, BarCut.LastDistance, String.Empty, True, ""))
            End If
            If widthOfColums > 0 Then
                posList.Add(New DimensionLinePart(0.0, widthOfColums, String.Empty, True, ""))
            End If
            ' A negative width is drawn as a part from that negative start back to 0, followed by
            ' the column part starting at 0.
            If widthOfColums < 0 Then
                posList.Add(New DimensionLinePart(widthOfColums, Math.Abs(widthOfColums), String.Empty, True, ""))
                posList.Add(New DimensionLinePart(0.0, widthOfColums + BarCut.Width - BarCut.LastDistance, String.Empty, True, ""))
            Else
                If Not steelShearHeads Is Nothing Then
                    posList.Add(New DimensionLinePart(widthOfColums, BarCut.Distance + BarCut.Width - BarCut.LastDistance, String.Empty, True, ""))
                Else
                    posList.Add(New DimensionLinePart(bars(0).Distance + widthOfColums, BarCut.Distance + BarCut.Width - BarCut.LastDistance, String.Empty, True, ""))
                End If
            End If

            ' Uses the last bar group. Lower bars build the chain upward from slab.h - Cu -
            ' AnchorHeigth (less BarHeight for m_130), so the parts end at slab.h. Example: h 30,
            ' Cu 3 and anchor 20 give (7,20) (27,3).
            Dim h As Double = 0
            If BarCut.isDown Then
                h = slab.h.Value(measurementUnit) - (slab.Cu.Value(measurementUnit) + BarCut.AnchorHeigth)
                If m_position.Arrangement.Art = EnumDictionary.HDBArt.m_130 Then
                    h = h - BarCut.BarHeight
                End If
                coHDimeLines.Add(New DimensionLinePart(h, BarCut.AnchorHeigth, String.Empty, False, ""))
                h = h + BarCut.AnchorHeigth
                If m_position.Arrangement.Art = EnumDictionary.HDBArt.m_130 Then
                    coHDimeLines.Add(New DimensionLinePart(h, BarCut.BarHeight, String.Empty, False, ""))
                    h = h + BarCut.BarHeight
                End If
                coHDimeLines.Add(New DimensionLinePart(h, slab.Cu.Value(measurementUnit), String.Empty, False, ""))
            Else
                coHDimeLines.Add(New DimensionLinePart(h, slab.Co.Value(measurementUnit), String.Empty, False, ""))
                h += slab.Co.Value(measurementUnit)
                If m_position.Arrangement.Art = EnumDictionary.HDBArt.m_130 Then
                    coHDimeLines.Add(New DimensionLinePart(h, BarCut.BarHeight, String.Empty, False, ""))
                    h += BarCut.BarHeight
                End If
                coHDimeLines.Add(New DimensionLinePart(h, BarCut.AnchorHeigth, String.Empty, False, ""))
            End If

        End If


        ' With the stub on top, point 3 is at y = h/2, so subtracting slab.h puts both horizontal
        ' chains on the lower face, the same as in the other case.
        Dim ypos As Double = LineBottom.EndPoint.Y, xpos As Double = LineRight.StartPoint.X
        If SupportIsTop Then
            ypos = ypos - slab.h.Value(measurementUnit)
        End If
        '1.
        positionLines.setValues(xpos, ypos, positionListD, False)
        Add(positionLines)
        '2.
        ypos = LineBottom.EndPoint.Y - positionDiameters.ElementHeigth
        If SupportIsTop Then
            ypos = ypos - slab.h.Value(measurementUnit)
        End If
        positionDiameters.setValues(xpos, ypos, posList, False)
        Add(positionDiameters)

        '3.
        If SupportIsTop Then
            ypos = LineBottom.EndPoint.Y
            xpos = LineBottom.EndPoint.X
        Else
            ypos = LineUp.StartPoint.Y
            xpos = LineUp.StartPoint.X
        End If

        coHDwidthLines.setValues(xpos, ypos, coHDimeLines, False)
        Add(coHDwidthLines)

        '4.
        If SupportIsTop Then
            ypos = LineBottom.EndPoint.Y
            xpos = LineBottom.EndPoint.X
        Else
            ypos = LineUp.StartPoint.Y
            xpos = LineUp.StartPoint.X
        End If
        ' When a cover chain exists, the total-height line is stepped outward by one element
        ' height so the two do not overlap.
        If coHDimeLines.Count > 0 Then
            xpos = xpos + zHeigth.ElementHeigth
        End If
        coHDwZLines.Add(New DimensionLinePart(ypos, slab.h.Value(measurementUnit), String.Empty, False, ""))
        zHeigth.setValues(xpos, ypos, coHDwZLines, False, False)
        Add(zHeigth)

        ' li runs along the head's left edge to the polygon's far side. distl is added only when
        ' the head does not end on the slab face at point 3, more than Double.Epsilon away.
        If steelShearHeads IsNot Nothing Then
            Add(li)
            If SupportIsTop Then
                li.SetValue(steelShearHeads.Bounds().Left, steelShearHeads.Bounds().Top, steelShearHeads.Bounds().Left, polygon.Bounds.Top, String.Empty)
                If Math.Abs(steelShearHeads.Bounds.Bottom - polygon.Point(3).Y) > Double.Epsilon Then
                    Add(distl)
                    distl.SetValue(steelShearHeads.Bounds().Left, polygon.Point(3).Y, steelShearHeads.Bounds().Left, steelShearHeads.Bounds().Bottom, String.Empty)
                End If

            Else
                li.SetValue(steelShearHeads.Bounds().Left, polygon.Bounds.Bottom, steelShearHeads.Bounds().Left, steelShearHeads.Bounds().Bottom, String.Empty)
                If Math.Abs(steelShearHeads.Bounds.Top - polygon.Point(3).Y) > Double.Epsilon Then
                    Add(distl)
                    distl.SetValue(steelShearHeads.Bounds().Left, steelShearHeads.Bounds.Top, steelShearHeads.Bounds().Left, polygon.Point(3).Y, String.Empty)
                End If
            End If

        End If

        If Not m_penetrationLine Is Nothing Then
            If m_penetrationLine.Visible AndAlso m_penetrationLine.Count >= 2 Then
                Add(distr)
                ' The point order makes the depth line run upward in both cases: points 1 to 0
                ' with the stub on top, points 0 to 1 otherwise.
                Dim point1 = m_penetrationLine.Point(IIf(SupportIsTop, 1, 0))
                Dim point2 = m_penetrationLine.Point(IIf(SupportIsTop, 0, 1))
                distr.SetValue(point1.X, point1.Y, point2.X, point2.Y, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds lines only for HDB. Chains go right of the wider of LineBottom and the girder, shifted
    ''' by column a (parallel direction) or b, in cm. Several values are read in Linear.cm, others
    ''' in measurementUnit.
    ''' </summary>
    Public Overrides Sub SetLatticeGirderDimLines(ByRef latticeGirder As Pririra.Graphic2D.LatticeGirderCut, status As Boolean)
        ClearDimLines()

        Dim dimProfile As New List(Of DimensionLinePart)
        Dim dimeProfile As New DimensionLines(Viewport, ServiceContainer)
        Dim elements As New List(Of DimensionLinePart)
        Dim positionLines As New DimensionLines(Viewport, ServiceContainer)
        Dim coHDwZLines As New List(Of DimensionLinePart)
        Dim coHDwidthLines As New DimensionLines(Viewport, ServiceContainer)
        Dim distance As New List(Of DimensionLinePart)
        Dim dimeDistance As New DimensionLines(Viewport, ServiceContainer)
        Dim ypos As Double = IIf(m_position.Pririra.DirectionOfLoad = EDirectionOfLoad.DownwardLoad, LineUp.EndPoint.Y, LineBottom.EndPoint.Y)
        Dim xpos As Double = IIf(m_position.Pririra.DirectionOfFDB.Equals(ELatticeGirderDirection.ParallelToEdgeOfSlab),
                                 m_position.Geometry.Column.a(Linear.cm), m_position.Geometry.Column.b(Linear.cm))
        Dim deltax = Math.Max(LineBottom.Bounds.Width + xpos, latticeGirder.Bounds.Width + xpos)
        If m_position.Common.Product = EProduct.HDB Then


            If Not m_penetrationLine Is Nothing Then
                If m_penetrationLine.Visible AndAlso m_penetrationLine.Count >= 2 Then
                    Dim li = New vp_Dimensional_Line(Viewport)
                    Add(li)
                    Dim point1 = m_penetrationLine.Point(IIf(SupportIsTop, 1, 0))
                    Dim point2 = m_penetrationLine.Point(IIf(SupportIsTop, 0, 1))
                    li.SetValue(point1.X, point1.Y, point2.X, point2.Y, String.Empty)
                End If
            End If

            ' With status False, only the total slab height is drawn, and the method returns
            ' before the girder chain.
            If status = False Then
                dimProfile.Add(New DimensionLinePart(0, slab.h.Value(Linear.cm), String.Empty, False, ""))
                dimeProfile.setValues(deltax, LineUp.EndPoint.Y, dimProfile, False)
                Add(dimeProfile)
                Return
            End If

            Dim width = 0.0
            elements.Add(New DimensionLinePart(width, slab.Co.Value(measurementUnit), String.Empty, False, ""))
            width += slab.Co.Value(measurementUnit)
            ' The length is negative, so the part runs from Co + loop back to Co. Example: Co 3
            ' and loop 2 give a part covering 3 to 5.
            coHDwZLines.Add(New DimensionLinePart(slab.Co.Value(measurementUnit) + m_position.Pririra.UpperLoopOfDiagonals.Value(Linear.cm), -m_position.Pririra.UpperLoopOfDiagonals.Value(Linear.cm), String.Empty, False, ""))
            coHDwidthLines.setValues(latticeGirder.Bounds.Left + 10, ypos, coHDwZLines, False)
            ' The vertical chain is Co, the girder's bounding height, then Cu.
            elements.Add(New DimensionLinePart(width, latticeGirder.Bounds.Height, String.Empty, False, ""))
            width += latticeGirder.Bounds.Height
            elements.Add(New DimensionLinePart(width, slab.Cu.Value(measurementUnit), String.Empty, False, ""))
            positionLines.setValues(deltax, ypos, elements, False)
            Add(positionLines)

            Add(coHDwidthLines)
            dimProfile.Add(New DimensionLinePart(0, slab.h.Value(Linear.cm), String.Empty, False, ""))
            If m_position.Pririra.DirectionOfLoad = EDirectionOfLoad.DownwardLoad Then
                dimeProfile.setValues(deltax + positionLines.ElementHeigth,
                                      LineUp.EndPoint.Y, dimProfile, False)
            Else
                dimeProfile.setValues(deltax + positionLines.ElementHeigth,
                                      LineBottom.EndPoint.Y, dimProfile, False)
            End If
            Add(dimeProfile)

            ' Measures DistanceToFaceOfColumn from the start of LineBottom, the corner where the
            ' stub meets the slab.
            distance.Add(New DimensionLinePart(0, m_position.Pririra.DistanceToFaceOfColumn.Value(Linear.cm), String.Empty, True, ""))

            dimeDistance.setValues(LineBottom.StartPoint.X, LineBottom.StartPoint.Y, distance, False)
            Add(dimeDistance)

        End If

    End Sub

    ''' <summary>
    ''' True only when the design code contains "SIA 262", equals "EC2SWE", or contains "ETA" but is
    ''' not exactly "ETAD", and the penetration depth is above 0. Example: "ETAD" gives False
    ''' whatever the depth.
    ''' </summary>
    Private Function IsPenetrationLineVisible() As Boolean
        If Not m_position Is Nothing Then
            If m_position.Common.DesignCode.Contains("SIA 262") _
            OrElse String.Equals(m_position.Common.DesignCode, "EC2SWE") _
            OrElse (m_position.Common.DesignCode.Contains("ETA") AndAlso Not m_position.Common.DesignCode.Equals("ETAD")) Then
                Return m_position.Geometry.Column.PenetrationDepth(measurementUnit) > 0
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Removes every DimensionLines and vp_Dimensional_Line child, including the editable input
    ''' lines from CreateInputDimensionLines. Mouse handling is switched off before each is cleared.
    ''' </summary>
    Public Sub ClearDimLines()
        Dim index As Integer = 0
        Do While index < Collection.Count
            If (TypeOf Collection.Item(index) Is DimensionLines) OrElse
                (TypeOf Collection.Item(index) Is vp_Dimensional_Line) Then
                If TypeOf Collection.Item(index) Is IMouseClick Then
                    Dim dimeLines = DirectCast(Collection.Item(index), IMouseClick)
                    dimeLines.allowMouseOver = False
                    dimeLines.allowMouseClick = False
                End If

                Collection.Item(index).Clear()
                Collection.RemoveAt(index)
                ' After RemoveAt the next element has shifted into this index, and the decrement
                ' stops the loop from skipping it.
                index = index - 1
            End If
            index = index + 1
        Loop
    End Sub
#End Region 'Methods

#Region "Private Methods"
    ''' <summary>
    ''' p1 is always the lower and p2 the upper corner of the slab end, whichever side the stub is
    ''' on. The lines co, cu, dmX, optional dmY and h are stepped right by each previous line's
    ''' Height.
    ''' </summary>
    Private Sub CreateInputDimensionLines()
        Dim p1 As vp_Point = polygon.Point(IIf(SupportIsTop, 4, 3))
        Dim p2 As vp_Point = polygon.Point(IIf(SupportIsTop, 3, 4))
        Dim xOffset As Double = 0

        Dim diml As New vp_Dimensional_Line(Viewport)
        diml.ID = "co"
        ' co hangs down from the upper face by Co; cu, below, rises from the lower face by Cu.
        diml.SetValue(p1.X, p2.Y - slab.Co.Value(measurementUnit), p2.X, p2.Y, "")
        diml.allowEdit = True
        diml.allowMouseOver = True
        diml.allowMouseClick = True
        Me.Add(diml)

        Dim dimlU As New vp_Dimensional_Line(Viewport)
        dimlU.ID = "cu"
        dimlU.SetValue(p1.X, p1.Y, p2.X, p1.Y + slab.Cu.Value(measurementUnit), "")
        dimlU.allowEdit = True
        dimlU.allowMouseOver = True
        dimlU.allowMouseClick = True

        Me.Add(dimlU)

        xOffset = xOffset + dimlU.Height

        Dim dimlDmX As New vp_Dimensional_Line(Viewport)
        dimlDmX.ID = "dmX"
        ' dm is measured down from the upper face with the stub on top and up from the lower face
        ' otherwise.
        If SupportIsTop Then
            dimlDmX.SetValue(p1.X + xOffset, p2.Y - slab.dm.Value(measurementUnit), p2.X + xOffset, p2.Y, "")
        Else
            dimlDmX.SetValue(p1.X + xOffset, p1.Y, p2.X + xOffset, p1.Y + slab.dm.Value(measurementUnit), "")
        End If
        dimlDmX.allowEdit = True
        dimlDmX.allowMouseOver = True
        dimlDmX.allowMouseClick = True
        Me.Add(dimlDmX)

        xOffset = xOffset + dimlDmX.Height

        ' The dmY line is added only for design codes containing "SIA".
        If m_position.Common.DesignCode.Contains("SIA") Then
            Dim dimlDmY As New vp_Dimensional_Line(Viewport)
            dimlDmY.ID = "dmY"
            If SupportIsTop Then
                dimlDmY.SetValue(p1.X + xOffset, p2.Y - slab.DmY.Value(measurementUnit), p2.X + xOffset, p2.Y, "")
            Else
                dimlDmY.SetValue(p1.X + xOffset, p1.Y, p2.X + xOffset, p1.Y + slab.DmY.Value(measurementUnit), "")
            End If
            dimlDmY.allowEdit = True
            dimlDmY.allowMouseOver = True
            dimlDmY.allowMouseClick = True
            Me.Add(dimlDmY)
            xOffset = xOffset + dimlDmY.Height
        End If

        Dim dimlH As New vp_Dimensional_Line(Viewport)
        dimlH.ID = "h"
        dimlH.SetValue(p1.X + xOffset, p1.Y, p2.X + xOffset, p2.Y, "")
        dimlH.allowEdit = True
        dimlH.allowMouseOver = True
        dimlH.allowMouseClick = True
        Me.Add(dimlH)
    End Sub
#End Region
    ''' <summary>
    ''' Binds only the children present when it runs. vp_Dimensional_Line objects and subclasses
    ''' follow DimensionLineColor; the strip rectangle follows SlabColor.
    ''' </summary>
    Protected Overrides Sub setColorsAndBindings(colorController As ColorProxyController)
        ASFrame.Extensions.GuardExtensions.ThrowIfNull(colorController, NameOf(colorController))

        For index = 0 To Collection.Count - 1
            Dim v = Collection.Item(index)
            If GetType(vp_Dimensional_Line).IsAssignableFrom(v.GetType()) Then
                Dim line = DirectCast(v, vp_Dimensional_Line)
                line.LineColor = colorController.DimensionLineColor
                ' line is declared inside the loop body, so each lambda captures its own line
                ' rather than the last one.
                m_bindings.AddOneWay(Of Color)(Function() colorController.DimensionLineColor, Function() line.LineColor, Nothing)
            Else
                If v Is rectangle Then
                    rectangle.FillColor = colorController.SlabColor
                    m_bindings.AddOneWay(Of Color)(Function() colorController.SlabColor, Function() rectangle.FillColor, Nothing)
                End If

            End If
        Next
    End Sub
End Class
