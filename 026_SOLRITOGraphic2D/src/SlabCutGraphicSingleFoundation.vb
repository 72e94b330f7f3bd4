' Draws a 2D section through a single foundation slab with a column stub standing on it, and
' annotates it with dimension lines for covers, heights, bar positions and shear-head elements.
' initPolygon builds the outline and the optional penetration line, and caches the slab and
' support rectangles. The later dimension routines position everything from those cached
' rectangles, so initPolygon must run before MoveBar or SetHdbZDimesnionLines. Each dimensioning
' entry point first clears the dimension lines it previously added, then adds new ones and
' recomputes bounds. Modify redraws the outline together with the editable input dimensions.
Imports HDBZ.Graphic2D
Imports SOLRITO.Contracts.Calculation
Imports SOLRITO.Project
Imports SellaVia.Measurement
Imports SellaVia.Math
Imports System.Drawing
Imports SellaVia.ViewGraphic

Public Class SlabCutGraphicSingleFoundation
    Inherits ASlabCutGraphicBase
    ''' <summary>
    ''' Closed outline of the column stub plus the slab, eight points, rebuilt on every initPolygon
    ''' call.
    ''' </summary>
    Private m_polyLine As vp_PolyLine
    ''' <summary>
    ''' Height of the column stub drawn above the slab; it is converted to the current measurement
    ''' unit wherever it is used.
    ''' </summary>
    Private m_supportHeigh As Linear = Linear.Create(0.5, Linear.m)
    ''' <summary>
    ''' Open three-segment U shape that marks how deep the column reaches into the slab.
    ''' </summary>
    Private m_penetrationLine As vp_PolyLine
    ''' <summary>
    ''' Forwarded to SteelShearHead2DFactory whenever a shear-head cut is built for positioning.
    ''' </summary>
    Private m_withEventHandling As Boolean

    Sub New(viewport As vp_Viewport, serviceContainer As SOLRITO.Contracts.IApplicationService, withEventHandling As Boolean)
        MyBase.New(viewport, serviceContainer)
        m_withEventHandling = withEventHandling
    End Sub

    ''' <summary>
    ''' The outline is traced from the column's right face at the stub top. Each SetPointDelta
    ''' offsets from the previous point, which the closing geometry bears out. Example: a=0.4, LX=2,
    ''' h=0.5, stub 0.5 gives
    ''' (0.2,0.75),(0.2,0.25),(1,0.25),(1,-0.25),(-1,-0.25),(-1,0.25),(-0.2,0.25),(-0.2,0.75).
    ''' </summary>
    Protected Overrides Sub initPolygon(ByVal geoCase As Integer)
        Clear()
        m_polyLine = New vp_PolyLine
        Add(m_polyLine)
        m_polyLine.CreatePoints(8)
        m_penetrationLine = New vp_PolyLine
        m_penetrationLine.CreatePoints(4)
        Add(m_penetrationLine)

        Dim slab As Slab = m_position.Geometry.Slab
        Dim column As Project.Column = m_position.Geometry.Column

        m_polyLine.SetPoint(0, column.a(measurementUnit) / 2, slab.h.Value(measurementUnit) / 2 + m_supportHeigh.Value(measurementUnit))
        m_polyLine.SetPointDelta(1, 0, -m_supportHeigh.Value(measurementUnit))
        ' From the column face to the slab's right edge, LX/2 - a/2, so the column ends up centred
        ' on the slab.
        m_polyLine.SetPointDelta(2, slab.SingleFoundationLX(measurementUnit) / 2 - column.a(measurementUnit) / 2, 0)
        m_polyLine.SetPointDelta(3, 0, -slab.h.Value(measurementUnit))
        m_polyLine.SetPointDelta(4, -slab.SingleFoundationLX(measurementUnit), 0)
        m_polyLine.SetPointDelta(5, 0, slab.h.Value(measurementUnit))
        m_polyLine.SetPointDelta(6, slab.SingleFoundationLX(measurementUnit) / 2 - column.a(measurementUnit) / 2, 0)
        m_polyLine.SetPointDelta(7, 0, m_supportHeigh.Value(measurementUnit))

        ' Point(1) is read before either line is moved, so the penetration U starts at the
        ' column's right face on the slab top. Both lines are then shifted by the same amount.
        m_penetrationLine.SetPoint(0, m_polyLine.Point(1).X, m_polyLine.Point(1).Y)
        m_penetrationLine.SetPointDelta(1, 0, -column.PenetrationDepth(measurementUnit))
        m_penetrationLine.SetPointDelta(2, -column.a(measurementUnit), 0)
        m_penetrationLine.SetPointDelta(3, 0, column.PenetrationDepth(measurementUnit))

        ' Shifts the drawing right by half the foundation length, so its left edge sits at x=0.
        m_polyLine.Move(slab.SingleFoundationLX(measurementUnit) / 2, 0)
        m_penetrationLine.Move(slab.SingleFoundationLX(measurementUnit) / 2, 0)
        ' The penetration line stays in the collection even when hidden; setVerticalDimensionLines
        ' checks Visible before dimensioning it.
        m_penetrationLine.Visible = IsPenetrationLineVisible()
        ' Both rectangles keep the unshifted, centred coordinates with Y at the top edge.
        ' RectangleF.Bottom is therefore Y+Height, e.g. h/2+h, not the slab underside.
        SlabPoints = New RectangleF(CSng(-slab.SingleFoundationLX(measurementUnit) / 2), CSng(slab.h.Value(measurementUnit) / 2), CSng(slab.SingleFoundationLX(measurementUnit)), CSng(slab.h.Value(measurementUnit)))
        SupportPoints = New RectangleF(CSng(-column.a(measurementUnit) / 2), CSng(slab.h.Value(measurementUnit) / 2 + m_supportHeigh.Value(measurementUnit)), CSng(column.a(measurementUnit)), CSng(m_supportHeigh.Value(measurementUnit)))
    End Sub

    ''' <summary>
    ''' Places the bar at the right slab edge plus half the column width, at cover distance from the
    ''' bottom for lower bars or from the top for upper bars, then redraws the dimension lines for
    ''' it.
    ''' </summary>
    Public Overrides Sub MoveBar(ByRef bar As BarCutCollection)
        Dim barPoint As New PointD
        ' SlabPoints.Width/2 + SupportPoints.Right = LX/2 + a/2.
        barPoint.X = SlabPoints.Width / 2 + SupportPoints.Right
        barPoint.Y = CDbl(IIf(bar.isDown, -SlabPoints.Height / 2, SlabPoints.Height / 2))
        With barPoint
            ' Example: h=0.5, cu=0.05 gives Y=-0.25+0.05=-0.2 for a lower bar; co=0.04 gives
            ' 0.25-0.04=0.21 for an upper bar.
            .Y += CDbl(IIf(bar.isDown, m_position.Geometry.Slab.Cu.Value(measurementUnit), -m_position.Geometry.Slab.Co.Value(measurementUnit)))
            ' Extends the bar's left side by the column width.
            bar.EnableLeft(-SupportPoints.Width)
            bar.MoveTo(barPoint.X, barPoint.Y)
            setDimensionLines(bar)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the whole graphic no matter which property changed.
    ''' </summary>
    Public Overrides Sub Modify(changedProperty As String)
        initPolygon(m_position.Common.UnitCase)
        CreateInputDimensionLines()
        SetBounds()
    End Sub

    ''' <summary>
    ''' Vertical lines must be added before SetBounds so the legend position below them takes them
    ''' into account.
    ''' </summary>
    Protected Sub setDimensionLines(bars As BarCutCollection)
        ClearDimLines()
        setVerticalDimensionLines(bars)
        setAnchorDimensionLines(bars)
        SetBounds()
        ' The legend goes at x=0 and at the lower of Bounds.Bottom and Bounds.Top minus 65
        ' (support on top) or 15 (otherwise).
        LegendInsertPoint = New SellaVia.ViewGraphic.vp_Point(0, Math.Min(Bounds.Bottom, Bounds.Top - CDbl(IIf(SupportIsTop, 65, 15))))
    End Sub

    ''' <summary>
    ''' Stacks the vertical chains outward. The bar-height chain comes first, and its ElementHeigth
    ''' becomes the x offset of the slab-height chain. If bars are missing or empty, the offset
    ''' stays 0.
    ''' </summary>
    Private Sub setVerticalDimensionLines(bars As BarCutCollection)
        Dim hBars As Double = 0
        If bars IsNot Nothing Then
            If bars.Collection.Count > 0 Then
                hBars = setHeightDimensionLines(bars).ElementHeigth
            End If
        End If
        hBars += setSlabHeightDimensionLines(hBars).ElementHeigth
        Dim steelShearHeadCut As ASteelShearHeadCut = Nothing
        ' A shear-head cut is created here only to read its Bounds for positioning; the cut itself
        ' is never added to this graphic.
        If m_position.Results IsNot Nothing Then
            If TypeOf m_position.Results Is Contracts.Calculation.ISteelShearHeadResults Then
                steelShearHeadCut = New SteelShearHead2DFactory(ServiceContainer, m_withEventHandling).createSteelShearHeadCut(Viewport, CType(m_position.Results, Contracts.Calculation.ISteelShearHeadResults), m_position)
            End If
        End If
        Dim dimStreeShearHead As New vp_Dimensional_Line(Viewport)
        Dim dimSlabHead As New vp_Dimensional_Line(Viewport)
        Dim dimPenetration As New vp_Dimensional_Line(Viewport)
        If steelShearHeadCut IsNot Nothing Then
            Me.Add(dimStreeShearHead)
            ' The end Y, SlabPoints.Bottom - 2*Height, works out to h/2+h-2h = -h/2, the slab
            ' underside.
            dimStreeShearHead.SetValue(steelShearHeadCut.Bounds.Left, steelShearHeadCut.Bounds.Bottom - steelShearHeadCut.Bounds.Height, steelShearHeadCut.Bounds.Left, SlabPoints.Bottom - SlabPoints.Height * 2, String.Empty)
            ' The slab-to-head dimension is skipped when the head's lower edge already coincides
            ' with the slab top.
            If Math.Abs(steelShearHeadCut.Bounds.Bottom - SlabPoints.Y) > Double.Epsilon Then
                Me.Add(dimSlabHead)
                dimSlabHead.SetValue(steelShearHeadCut.Bounds.Left, SlabPoints.Y, steelShearHeadCut.Bounds.Left, steelShearHeadCut.Bounds.Bottom, String.Empty)
            End If
        End If

        If m_penetrationLine IsNot Nothing Then
            If m_penetrationLine.Visible AndAlso m_penetrationLine.Count >= 2 Then
                Me.Add(dimPenetration)
                ' Measures along the penetration U's first vertical leg. The endpoints are swapped
                ' when the support is on top so the line reads in the same direction as the other
                ' dimensions.
                Dim p1 As vp_Point = m_penetrationLine.Point(CInt(IIf(SupportIsTop, 1, 0)))
                Dim p2 As vp_Point = m_penetrationLine.Point(CInt(IIf(SupportIsTop, 0, 1)))
                dimPenetration.SetValue(p1.X, p1.Y, p2.X, p2.Y, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the chain along the right edge for the last bar in the collection: anchor height,
    ''' optional bar height for RandBuegel, and the cover on the bar's side of the slab.
    ''' </summary>
    Private Function setHeightDimensionLines(bars As BarCutCollection) As DimensionLines
        Dim parts As New List(Of DimensionLinePart)
        Dim dimensionLines As New DimensionLines(Viewport, ServiceContainer)
        Dim bar As BarCut = bars(bars.Collection.Count - 1) 'only one bar per slab height
        Dim hBars As Double = 0
        With m_position.Geometry.Slab
            ' For a lower bar the chain starts high so that its parts end at the slab height.
            ' Example: h=0.5, cu=0.05, anchor=0.1, not RandBuegel: start 0.35, anchor part
            ' 0.35–0.45, cu part 0.45–0.5.
            If bar.isDown Then
                hBars = SlabPoints.Height - (.Cu.Value(measurementUnit) + bar.AnchorHeigth)
                If m_position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.RandBuegel Then
                    hBars -= bar.BarHeight
                End If
                parts.Add(New DimensionLinePart(hBars, bar.AnchorHeigth, String.Empty, False, ""))
                hBars += bar.AnchorHeigth
                If m_position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.RandBuegel Then
                    parts.Add(New DimensionLinePart(hBars, bar.BarHeight, String.Empty, False, ""))
                    hBars += bar.BarHeight
                End If
                parts.Add(New DimensionLinePart(hBars, .Cu.Value(measurementUnit), String.Empty, False, ""))
            Else
                ' For an upper bar the chain starts at 0: co first, then the optional bar height,
                ' then the anchor height.
                parts.Add(New DimensionLinePart(hBars, .Co.Value(measurementUnit), String.Empty, False, ""))
                hBars += .Co.Value(measurementUnit)
                If m_position.Arrangement.Art = Contracts.EnumDictionary.HDBArt.RandBuegel Then
                    parts.Add(New DimensionLinePart(hBars, bar.BarHeight, String.Empty, False, ""))
                    hBars += bar.BarHeight
                End If
                parts.Add(New DimensionLinePart(hBars, bar.AnchorHeigth, String.Empty, False, ""))
            End If
            dimensionLines.setValues(SlabPoints.Width, SlabPoints.Top, parts, False)
        End With
        Me.Add(dimensionLines)
        Return dimensionLines
    End Function

    ''' <summary>
    ''' A single part the size of the slab height, shifted outward by marginX so it clears the bar
    ''' chain.
    ''' </summary>
    Private Function setSlabHeightDimensionLines(marginX As Double) As DimensionLines
        Dim parts As New List(Of DimensionLinePart)
        Dim dimensionLines As New DimensionLines(Viewport, ServiceContainer)
        parts.Add(New DimensionLinePart(SlabPoints.Height / 2, SlabPoints.Height, String.Empty, False, ""))
        dimensionLines.setValues(SlabPoints.Width + marginX, -SlabPoints.Bottom, parts, False, False)
        Me.Add(dimensionLines)
        Return dimensionLines
    End Function

    Private Sub setAnchorDimensionLines(bars As BarCutCollection)
        setRightAnchorDimensionLines(bars)
    End Sub

    ''' <summary>
    ''' Builds chain B from the bar spacings of the first half of the collection, and chain C below
    ''' it for the total span. marginX starts with the shear head's column supernatant, if any, plus
    ''' the first bar's Distance.
    ''' </summary>
    Private Sub setRightAnchorDimensionLines(bars As BarCutCollection)
        Dim marginX As Double = 0
        Dim hDist As Double = 0
        Dim dimB As New DimensionLines(Viewport, ServiceContainer)
        Dim partsB As New List(Of DimensionLinePart)
        Dim dimC As New DimensionLines(Viewport, ServiceContainer)
        Dim partsC As New List(Of DimensionLinePart)
        Dim steelShearHeadCut As ASteelShearHeadCut = Nothing
        If m_position.Results IsNot Nothing Then
            If TypeOf m_position.Results Is Contracts.Calculation.ISteelShearHeadResults Then
                steelShearHeadCut = New SteelShearHead2DFactory(ServiceContainer, m_withEventHandling).createSteelShearHeadCut(Viewport, CType(m_position.Results, Contracts.Calculation.ISteelShearHeadResults), m_position)
            End If
        End If
        If steelShearHeadCut IsNot Nothing Then
            marginX += steelShearHeadCut.ColumnSupernatant
        End If

        Dim k As Integer
        ' Integer division: with 4 bars, k runs 0 and 1. With fewer than 2 bars the loop body
        ' never runs.
        For k = 0 To bars.Count \ 2 - 1
            Dim bar As BarCut = bars(k)
            If k = 0 Then
                marginX += bar.Distance
            End If
            For j = 0 To bar.Count - 1
                Dim distance = bar(j).Distance
                ' The first segment of the first bar also carries the margin. The first segment of
                ' each later bar carries the gap left by the previous bar's LastDistance.
                If k = 0 AndAlso j = 0 Then
                    distance += marginX
                ElseIf j = 0 AndAlso k > 0 Then
                    distance += bars(k - 1).LastDistance
                End If
                partsB.Add(New DimensionLinePart(hDist, distance, String.Empty, True, ""))
                hDist += distance
            Next
        Next
        ' After the For exits, k is one past the last index used. Stepping back gives the last
        ' processed bar, or -1 when nothing ran, e.g. 4 bars give k=1.
        k -= 1
        If k >= 0 Then
            Dim barR As BarCut = bars(k)
            If m_position.Arrangement.Art <> Contracts.EnumDictionary.HDBArt.Balken Then
                partsB.Add(New DimensionLinePart(hDist, barR.LastDistance, String.Empty, True, ""))
            End If
            ' The sign of marginX selects the total chain: from 0 when positive; split into a
            ' negative part plus a remainder when negative; from the first bar's Distance when it
            ' is exactly 0.
            If marginX > 0 Then
                partsC.Add(New DimensionLinePart(0, marginX, String.Empty, True, ""))
            ElseIf marginX < 0 Then
                partsC.Add(New DimensionLinePart(marginX, Math.Abs(marginX), String.Empty, True, ""))
                partsC.Add(New DimensionLinePart(0, marginX + barR.Width - barR.LastDistance, String.Empty, True, ""))
            Else 'marginX=0
                partsC.Add(New DimensionLinePart(bars(0).Distance + marginX, barR.Distance + barR.Width - barR.LastDistance, String.Empty, True, ""))
            End If
        End If
        ' Chain B sits at (LX+a)/2 on the slab underside, and chain C is placed below it by B's
        ' height.
        dimB.setValues((SlabPoints.Width + SupportPoints.Width) / 2, -SlabPoints.Height / 2, partsB, False)
        Me.Add(dimB)
        dimC.setValues((SlabPoints.Width + SupportPoints.Width) / 2, -SlabPoints.Height / 2 - dimB.ElementHeigth, partsC, False)
        Me.Add(dimC)
    End Sub

    ''' <summary>
    ''' Removes every dimension-line child while keeping outline and bars. Mouse handling is
    ''' switched off before each child is cleared.
    ''' </summary>
    Private Sub ClearDimLines()
        Dim i As Integer = 0
        While i < Collection.Count
            If TypeOf Collection.Item(i) Is DimensionLines OrElse TypeOf Collection.Item(i) Is vp_Dimensional_Line Then
                If TypeOf Collection.Item(i) Is IMouseClick Then
                    With CType(Collection.Item(i), IMouseClick)
                        .allowMouseOver = False
                        .allowMouseClick = False
                    End With
                End If
                Collection.Item(i).Clear()
                Collection.RemoveAt(i)
                ' Compensates for RemoveAt shifting the next element into index i, so no element
                ' is skipped.
                i -= 1
            End If
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' True only when the design code contains "SIA 262" or equals "EC2SWE" or "ETA", and the
    ''' column's penetration depth is positive. Without a position it is false.
    ''' </summary>
    Private Function IsPenetrationLineVisible() As Boolean
        If m_position IsNot Nothing Then
            If m_position.Common.DesignCode.Contains("SIA 262") OrElse m_position.Common.DesignCode = "EC2SWE" OrElse m_position.Common.DesignCode = "ETA" Then
                Return m_position.Geometry.Column.PenetrationDepth(measurementUnit) > 0
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds the editable dimensions along the slab's right edge, reading outline points after the
    ''' shift. Each successive line moves outward by the accumulated Height in w.
    ''' </summary>
    Private Sub CreateInputDimensionLines()
        ClearDimLines()
        Dim slab As Slab = m_position.Geometry.Slab
        ' Point(3) is the lower right slab corner and Point(2) the upper right one.
        Dim P1 As vp_Point = m_polyLine.Point(3)
        Dim P2 As vp_Point = m_polyLine.Point(2)
        Dim w As Double = 0

        Dim dimCo As New vp_Dimensional_Line(Viewport)
        With dimCo
            .ID = "co"
            ' co hangs down from the slab top and cu rises from the underside, so both share x
            ' offset 0 without overlapping.
            .SetValue(P1.X, P2.Y - slab.Co.Value(measurementUnit), P2.X, P2.Y, "")
            .allowEdit = True
            .allowMouseOver = True
            .allowMouseClick = True
        End With
        Me.Add(dimCo)

        Dim dimCu As New vp_Dimensional_Line(Viewport)
        With dimCu
            .ID = "cu"
            .SetValue(P1.X, P1.Y, P2.X, P1.Y + slab.Cu.Value(measurementUnit), "")
            .allowEdit = True
            .allowMouseOver = True
            .allowMouseClick = True
        End With
        Me.Add(dimCu)

        ' Only dimCu's height is added: co and cu occupy the same column, so one width covers
        ' both.
        w += dimCu.Height

        Dim dimDmX As New vp_Dimensional_Line(Viewport)
        With dimDmX
            .ID = "dmX"
            If SupportIsTop Then
                .SetValue(P1.X + w, P2.Y - slab.dm.Value(measurementUnit), P2.X + w, P2.Y, "")
            Else
                .SetValue(P1.X + w, P1.Y, P2.X + w, P1.Y + slab.dm.Value(measurementUnit), "")
            End If
            .allowEdit = True
            .allowMouseOver = True
            .allowMouseClick = True
        End With
        Me.Add(dimDmX)
        w += dimDmX.Height

        ' The second effective depth, dmY, is shown only when the design code contains "SIA".
        If m_position.Common.DesignCode.Contains("SIA") Then
            Dim dimM As New vp_Dimensional_Line(Viewport)
            With dimM
                .ID = "dmY"
                If SupportIsTop Then
                    .SetValue(P1.X + w, P2.Y - slab.DmY.Value(measurementUnit), P2.X + w, P2.Y, "")
                Else
                    .SetValue(P1.X + w, P1.Y, P2.X + w, P1.Y + slab.DmY.Value(measurementUnit), "")
                End If
                .allowEdit = True
                .allowMouseOver = True
                .allowMouseClick = True
            End With
            Me.Add(dimM)
            w += dimM.Height
        End If

        Dim dimH As New vp_Dimensional_Line(Viewport)
        With dimH
            .ID = "h"
            .SetValue(P1.X + w, P1.Y, P2.X + w, P2.Y, "")
            .allowEdit = True
            .allowMouseOver = True
            .allowMouseClick = True
        End With
        Me.Add(dimH)
    End Sub

    ''' <summary>
    ''' Dimensions the shear-head elements: one horizontal chain of spacings from the column face, a
    ''' total line below it, and vertical cover and height chains on the right when the elements
    ''' have height.
    ''' </summary>
    Public Overrides Sub SetHdbZDimesnionLines(ByRef hdbz As HDBZCutCollection)
        Dim slab As Slab = m_position.Geometry.Slab
        ClearDimLines()
        Dim tmpDimLines As New DimensionLines(Viewport, ServiceContainer)
        Dim listTmpDimParts As New List(Of DimensionLinePart)
        Dim tmpDimLines1 As New DimensionLines(Viewport, ServiceContainer)
        Dim listTmpDimParts1 As New List(Of DimensionLinePart)
        Dim startPos As Double = 0
        Dim dimPosX As Double = 0
        ' Example: a=0.4, distances 0.3, 0.5, 0.8 give parts (0.2,0.1), (0.3,0.2), (0.5,0.3) and
        ' dimPosX=0.6, the span from the column face to the last element.
        For Each obj As HDBZCut In hdbz.Collection
            If hdbz.Collection.IndexOf(obj) = 0 Then
                Dim gradt As Double = obj.Distance - m_position.Geometry.Column.a(measurementUnit) / 2
                dimPosX += gradt
                listTmpDimParts.Add(New DimensionLinePart(m_position.Geometry.Column.a(measurementUnit) / 2, gradt, String.Empty, True, ""))
                startPos = obj.Distance
            ElseIf obj.Distance > 0 Then
                Dim gradt As Double = obj.Distance - startPos
                dimPosX += gradt
                listTmpDimParts.Add(New DimensionLinePart(startPos, gradt, String.Empty, True, ""))
                startPos = obj.Distance
            End If
        Next
        ' Right - Width/2 is the outline's horizontal centre, which is also the column axis.
        tmpDimLines.setValues(m_polyLine.Bounds.Right - m_polyLine.Bounds.Width / 2, -slab.h.Value(measurementUnit) / 2, listTmpDimParts, False)
        Me.Add(tmpDimLines)
        listTmpDimParts1.Add(New DimensionLinePart(0, dimPosX, String.Empty, True, ""))
        ' With the outline starting at x=0, Right/2 + a/2 is the column's right face, where the
        ' total spacing line begins.
        tmpDimLines1.setValues(m_polyLine.Bounds.Right / 2 + m_position.Geometry.Column.a(measurementUnit) / 2, -slab.h.Value(measurementUnit) / 2 - tmpDimLines.ElementHeigth, listTmpDimParts1, False)
        Me.Add(tmpDimLines1)

        ' The vertical extent of the shear-head elements; the vertical chains are drawn only when
        ' it is positive.
        Dim slabWidth As Double = hdbz.Bounds.Height
        Dim dimLinesRight As New DimensionLines(Viewport, ServiceContainer)
        Dim dimLinesLeft As New DimensionLines(Viewport, ServiceContainer)
        If slabWidth > 0 Then
            Dim tmpDimPartsRight As New List(Of DimensionLinePart)
            tmpDimPartsRight.Add(New DimensionLinePart(0, slab.Co.Value(measurementUnit), String.Empty, False, ""))
            tmpDimPartsRight.Add(New DimensionLinePart(slab.Co.Value(measurementUnit), slabWidth - slab.Cu.Value(measurementUnit), String.Empty, False, ""))
            tmpDimPartsRight.Add(New DimensionLinePart(slab.Co.Value(measurementUnit) + slabWidth - slab.Cu.Value(measurementUnit), slab.Cu.Value(measurementUnit), String.Empty, False, ""))
            dimLinesRight.setValues(m_polyLine.Bounds.Right, slab.h.Value(measurementUnit) / 2, tmpDimPartsRight, False)
            Me.Add(dimLinesRight)

            Dim tmpDimPartsLeft As New List(Of DimensionLinePart)
            tmpDimPartsLeft.Add(New DimensionLinePart(0, slab.h.Value(measurementUnit), String.Empty, False, ""))
            dimLinesLeft.setValues(m_polyLine.Bounds.Right + dimLinesRight.ElementHeigth, slab.h.Value(measurementUnit) / 2, tmpDimPartsLeft, False)
            Me.Add(dimLinesLeft)
        End If
        SetBounds()
        ' The legend goes at the outline's left edge, below the slab's half height and the two
        ' right-hand vertical chains.
        LegendInsertPoint = New SellaVia.ViewGraphic.vp_Point(m_polyLine.Bounds.Left, Bounds.Top - slab.h.Value(measurementUnit) / 2 - dimLinesRight.ElementHeigth - dimLinesLeft.ElementHeigth)
    End Sub
End Class
