' Draws a 2D section of a slab position from a slab cut, one reinforcement graphic (bar
' collection, lattice girder or HDBz collection, chosen by product and arrangement art), an
' optional steel shear head and a numbered legend. Init or InitPrinting builds the picture from an
' HDBPosition. After that, the calculation service's Calculated and Cleared events swap the
' reinforcement graphic, rebuild the shear head and renumber the legend, while Modify forwards
' property changes to the slab. Focus events for slab properties highlight the matching dimension
' line inside the slab. Init must run before any handler or Modify, since they all read the stored
' position or the slab it creates.
Imports SellaVia.ViewGraphic
Imports Pririra.Graphic2D
Imports SOLRITO.Contracts
Imports HdbZ.Contracts
Imports SellaVia.Common
Imports ASFrame.Extensions
Imports System.ComponentModel
Imports SellaVia.Measurement
Imports SOLRITO.Project
Imports SOLRITO.Contracts.Calculation
Imports HdbZ.Graphic2D

Public Class GeoCut
    Inherits AbstractBindingPartPicture
    Implements IGraphic

    Protected ReadOnly m_measurementUnit As MeasurementUnit(Of Linear) = Linear.cm

    Dim viewController As IViewController = Nothing

    Private m_slab As ISlabCutGraphic = Nothing

    Private bar As BarCutCollection = Nothing
    Private hdbz As HDBZCutCollection = Nothing

    Private m_steelShearHead As ASteelShearHeadCut = Nothing

    ''' <summary>
    ''' Unit case of the position, copied from Common.UnitCase on each Init.
    ''' </summary>
    Private geoCase As Integer

    ''' <summary>
    ''' True only while InitPrinting runs; it is set at its start and reset at its end.
    ''' </summary>
    Private isPrinting As Boolean = False

    Private steelShearHeadFactory As SteelShearHead2DFactory

    ''' <summary>
    ''' Position currently drawn, set by Init and read by setSlab, setLegend and the calculation
    ''' handler, so none of these may run before the first Init.
    ''' </summary>
    Private position As HDBPosition

    Private m_legend As List(Of PositionMarking)

    Private m_LatticeGirder As LatticeGirderCut

    Private calculationService As ICalculationService = Nothing

    Private focusService As IFocusService

    ''' <summary>
    ''' Width the highlighted dimension line had before highlighting, restored when highlighting
    ''' ends; it holds one saved value only.
    ''' </summary>
    Private m_dimensionLine_LineWith As cLineWith

    ''' <summary>
    ''' Highlight width: the default cLineWith multiplied by 3.
    ''' </summary>
    Private m_SelectedDimensionLine_LineWith As cLineWith = New cLineWith() * 3.0F
    ''' <summary>
    ''' Property name of the currently highlighted dimension line, or empty when none is
    ''' highlighted.
    ''' </summary>
    Private m_SelectedDimensionLine As String = String.Empty
    ''' <summary>
    ''' Color the highlighted line had before, restored on unhighlight; red only until the first
    ''' highlight stores a real value.
    ''' </summary>
    Private m_OldDimensionLineColor As Color = Color.Red


    ''' <summary>
    ''' When false, no calculation or focus handlers are attached, and the same flag is handed to
    ''' the bar collection, the slab graphics and the shear head factory.
    ''' </summary>
    Private m_withEventHandling As Boolean

    ''' <summary>
    ''' All three reinforcement graphics are created up front, so Init and the calculation handler
    ''' only move them in and out of the collection; subscriptions need both the flag and the
    ''' service to be present.
    ''' </summary>
    Public Sub New(_Viewport As vp_Viewport, serviceContainer As IApplicationService, withEventHandling As Boolean)
        MyBase.New(_Viewport, serviceContainer)
        Me.steelShearHeadFactory = New SteelShearHead2DFactory(serviceContainer, withEventHandling)
        Me.m_withEventHandling = withEventHandling

        viewController = serviceContainer.GetService(Of SOLRITO.Contracts.IViewController)()

        bar = New BarCutCollection(_Viewport, serviceContainer, m_withEventHandling)

        hdbz = New HDBZCutCollection(_Viewport, m_serviceProvider)

        m_LatticeGirder = Pririra.Graphic2D.Factories.CutFactory.CreateLatticeGirderCut(_Viewport, m_serviceProvider)

        Me.calculationService = serviceContainer.GetService(Of ICalculationService)()
        If m_withEventHandling Then
            If (Me.calculationService IsNot Nothing) Then
                AddHandler Me.calculationService.Calculated, AddressOf Me.calculated
                AddHandler Me.calculationService.Cleared, AddressOf Me.calculationCleared
            End If
        End If

        Me.focusService = serviceContainer.GetService(Of IFocusService)()
        If m_withEventHandling Then
            If (Me.focusService IsNot Nothing) Then
                AddHandler Me.focusService.GotFocus, AddressOf Me.OnGotFocus
                AddHandler Me.focusService.LostFocus, AddressOf Me.OnLostFocus
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes the constructor's subscriptions under the same flag and null checks so the services
    ''' stop calling this picture, and disposes the bar collection.
    ''' </summary>
    Public Sub Dispose()
        If m_withEventHandling Then
            If (Me.calculationService IsNot Nothing) Then
                RemoveHandler Me.calculationService.Calculated, AddressOf Me.calculated
                RemoveHandler Me.calculationService.Cleared, AddressOf Me.calculationCleared
            End If
        End If

        If bar IsNot Nothing Then bar.Dispose()

        If m_withEventHandling Then
            If (Me.focusService IsNot Nothing) Then
                RemoveHandler Me.focusService.GotFocus, AddressOf Me.OnGotFocus
                RemoveHandler Me.focusService.LostFocus, AddressOf Me.OnLostFocus
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replacing the head removes the old one from the drawing and inserts the new one at index 0
    ''' of the collection with its marking shown.
    ''' </summary>
    Public Property SteelShearHead As ASteelShearHeadCut
        <DebuggerStepThrough()>
        Get
            Return Me.m_steelShearHead
        End Get
        Set(value As ASteelShearHeadCut)
            If (Me.SteelShearHead IsNot Nothing) Then
                Me.Remove(Me.SteelShearHead)
            End If
            Me.m_steelShearHead = value
            If (Me.SteelShearHead IsNot Nothing) Then
                Me.Collection.Insert(0, Me.SteelShearHead)

                Me.SteelShearHead.IsMarkingVisibible = True

                ' Every non-null assignment shifts each bar sideways by the head's column
                ' supernatant, relative to the bar's current position: with a supernatant of 5, a
                ' left-to-right bar moves +5 in X and any other bar moves −5. Assigning Nothing
                ' only removes the head and leaves the bars in place.
                If bar IsNot Nothing Then
                    Dim n As Integer = bar.Count - 1
                    For i As Integer = 0 To n
                        If Me.bar.Item(i).FromLeftToRight = True Then
                            Me.bar.Item(i).Move(Me.SteelShearHead.ColumnSupernatant, 0)

                        Else
                            Me.bar.Item(i).Move(-Me.SteelShearHead.ColumnSupernatant, 0)
                        End If

                    Next


                End If


            End If

        End Set
    End Property

    ''' <summary>
    ''' Assigning a list removes every entry of the previous list from the drawing and adds every
    ''' entry of the new one; setLegend assigns an empty list and then adds the entries one by one.
    ''' </summary>
    Private Property Legend As List(Of PositionMarking)
        Get
            Return Me.m_legend
        End Get
        Set(value As List(Of PositionMarking))
            If (Me.Legend IsNot Nothing) Then
                For Each item In Me.Legend
                    Me.Remove(item)
                Next
            End If
            Me.m_legend = value
            If (Me.Legend IsNot Nothing) Then
                For Each item In Me.Legend
                    Me.Add(item)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' A new slab is added and initialised with the current position only if it is not yet in the
    ''' collection, so position must be set before assigning; assigning Nothing just removes the old
    ''' slab.
    ''' </summary>
    Private Property Slab As ISlabCutGraphic
        <DebuggerStepThrough()>
        Get
            Return Me.m_slab
        End Get
        Set(value As ISlabCutGraphic)

            If (Me.Slab IsNot Nothing) Then
                Me.Remove(Me.Slab.AsVp_Element)
            End If
            Me.m_slab = value
            If (Me.Slab IsNot Nothing) Then
                If Not Me.Collection.Contains(Me.Slab.AsVp_Element) Then
                    Me.Add(Me.Slab.AsVp_Element)
                    Me.Slab.Init(position)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Also drops the slab, so the next setSlab always creates a fresh slab instance whatever the
    ''' slab type.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()

        Slab = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds the whole picture: it clears it, selects the slab, then decides the reinforcement
    ''' graphic. The bar collection is added and initialised first and is taken out again for DKM,
    ''' or for HDB with HDBz art.
    ''' </summary>
    Public Sub Init(ByRef position As HDBPosition) Implements IGraphic.Init
        Clear()

        Me.position = position
        Me.geoCase = Me.position.Common.UnitCase

        setSlab()

        Me.Add(bar)
        bar.Init(Me.position)

        If position.Common.Product = EProduct.DKM Then
            Me.Remove(bar)
            Me.Remove(hdbz)
            Me.Add(m_LatticeGirder)
            Me.m_LatticeGirder.Init(Me.position)
        End If

        If (position.Common.Product = EProduct.HDB) And (position.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBz)) Then
            Me.Remove(bar)
            Me.Remove(m_LatticeGirder)
            Me.Add(hdbz)
            Me.hdbz.Init(Me.position)
        End If

        ' Initialises the slab again after the reinforcement graphic is chosen; setSlab has
        ' already initialised a newly created slab once.
        Me.Slab.Init(position)

        ' The factory gets the results cast to ISteelShearHeadResults, which is Nothing when the
        ' results are of another type.
        Me.SteelShearHead = steelShearHeadFactory.createSteelShearHeadCut(Me.Viewport, TryCast(position.Results, ISteelShearHeadResults), position)

        ' Legend and Reset come last, so the numbering sees the final bar, shear head and HDBz
        ' legends.
        setLegend()
        Reset()
    End Sub

    ''' <summary>
    ''' Takes the position from the view controller's model rather than from a parameter, runs Init,
    ''' then applies the specification both through Modify and to the slab's own InitPrinting.
    ''' </summary>
    Public Sub InitPrinting(ByVal specification As String) Implements IGraphicBase.InitPrinting
        Me.isPrinting = True
        ' Both casts throw if the view controller is not an IController or its model is not an
        ' HDBPosition.
        Dim position As HDBPosition = CType(CType(ServiceContainer.GetService(Of SOLRITO.Contracts.IViewController)(), IController).Model, HDBPosition)
        Me.Init(position)
        ' The specification is passed as a changed property name, so a value of "Slab.SlabType"
        ' makes Modify reselect the slab.
        Modify(specification)
        setSlab()

        Me.Slab.InitPrinting(specification)

        ' Unlike Init, the reinforcement is built fully here without waiting for a Calculated
        ' event: the bars get their arrangement, are positioned by the slab, and show their
        ' legend.
        If (position.Common.Product = EProduct.HDB) And Not (position.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBz)) Then
            bar.CreateArrangement()

            Me.Slab.MoveBar(bar)

            bar.IsLegendVisible = True

        ElseIf position.Common.Product = EProduct.DKM Then
            m_LatticeGirder.Modify()
            ' The lattice girder and its dimension lines are shown only when the calculation
            ' status is OK.
            Me.Slab.SetLatticeGirderDimLines(m_LatticeGirder, calculationService.Status.OK)
            m_LatticeGirder.Visible = calculationService.Status.OK
        ElseIf (position.Common.Product = EProduct.HDB) And (position.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBz)) Then
            hdbz.Modify()
            Me.Slab.SetHdbZDimesnionLines(hdbz)
        End If

        ' Replaces the head made in Init now that the reinforcement is positioned; the setter
        ' shifts the bars once more by the column supernatant.
        Me.SteelShearHead = steelShearHeadFactory.createSteelShearHeadCut(Me.Viewport, TryCast(position.Results, ISteelShearHeadResults), position)

        setLegend()
        Me.isPrinting = False

    End Sub

    ''' <summary>
    ''' Numbers legend entries continuously across the bar, shear head and HDBz legends. Numbering
    ''' starts at 1 at the slab's legend insert point and each entry steps down 1.5 entry heights.
    ''' With entries 10 high, the second sits 15 below the first; if the bars give two entries, the
    ''' shear head's first entry is numbered 3.
    ''' </summary>
    Private Sub setLegend()
        Dim A As vp_Point

        Dim i As Integer = 1
        ' Works on a clone, so moving A down leaves the slab's own insert point where it is.
        A = Me.Slab.LegendInsertPoint.Clone

        ' Assigning the new list removes the previous entries from the drawing through the Legend
        ' setter.
        Me.Legend = New List(Of PositionMarking)

        ' Bar and HDBz legends are read whether or not that graphic is currently drawn; only
        ' Nothing legends are skipped.
        If (bar IsNot Nothing) Then

            If (bar.Legend IsNot Nothing) Then
                For Each item As String In bar.Legend
                    Dim pm As New PositionMarking
                    Me.Add(pm)
                    Me.Legend.Add(pm)
                    pm.SetValues(A, i.ToString, item)
                    i += 1
                    A.Y -= pm.Bounds.Height * 1.5
                Next
            End If
        End If

        If (Me.SteelShearHead IsNot Nothing) Then

            If (Me.SteelShearHead.Legend IsNot Nothing) Then
                For Each item As String In Me.SteelShearHead.Legend
                    Dim pm As New PositionMarking

                    Me.Add(pm)
                    Me.Legend.Add(pm)
                    pm.SetValues(A, i.ToString, item)
                    i += 1
                    A.Y -= pm.Bounds.Height * 1.5
                Next

                ' For SSD arrangements, an extra note about inclined bars is added, except for
                ' bottom plates and single foundations.
                If (Me.position.Arrangement.Art = EnumDictionary.HDBArt.SSD) And (Not (position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.BottomPlate)) And (Not (position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation)) Then
                    ' The note takes the next number after the shear head entries.
                    Dim pm As New PositionMarking

                    Me.Add(pm)
                    Me.Legend.Add(pm)
                    pm.SetValues(A, i.ToString, My.Resources.InclinedBarsNotShown)
                    i += 1
                    A.Y -= pm.Bounds.Height * 1.5

                End If
            End If

        End If

        If (Me.hdbz IsNot Nothing) Then
            If (hdbz.Legend) IsNot Nothing Then
                For Each item As String In hdbz.Legend
                    Dim pm As New PositionMarking

                    Me.Add(pm)
                    Me.Legend.Add(pm)
                    pm.SetValues(A, i.ToString, item)
                    i += 1
                    A.Y -= pm.Bounds.Height * 1.5
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only a slab type change can swap the slab class; every change, that one included, is then
    ''' forwarded to the slab, which must already exist.
    ''' </summary>
    Public Sub Modify(ByVal changedProperty As String) Implements IGraphicBase.Modify

        If String.Equals(changedProperty, "Slab.SlabType") Then
            setSlab()
        End If

        Slab.Modify(changedProperty)

    End Sub
    ''' <summary>
    ''' Moves whichever reinforcement graphic is in the collection out and puts in the one matching
    ''' the product and arrangement art, then updates it against the new results. The swap happens
    ''' only when the old graphic is found, so a picture already showing the right graphic keeps it.
    ''' </summary>
    Private Sub calculated(ByVal sender As Object, ByVal e As EventArgs)

        ' Ordinary HDB arrangements use the bar collection, positioned by the slab.
        If (position.Common.Product = EProduct.HDB) And Not (position.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBz)) Then

            If Me.Collection.Contains(Me.m_LatticeGirder) Then
                Me.Remove(Me.m_LatticeGirder)
                Me.Add(bar)
            End If

            'hdbz
            If Me.Collection.Contains(Me.hdbz) Then
                Me.Remove(Me.hdbz)
                Me.Add(bar)
            End If

            Slab.MoveBar(bar)

        ElseIf position.Common.Product = EProduct.DKM Then
            ' DKM uses the lattice girder, which is initialised only when it has just been swapped
            ' in.
            If Me.Collection.Contains(Me.bar) Then
                Me.Remove(bar)
                Me.Add(m_LatticeGirder)
                m_LatticeGirder.Init(Me.position)
            End If

            If Me.Collection.Contains(Me.hdbz) Then
                Me.Remove(Me.hdbz)
                Me.Add(m_LatticeGirder)
                m_LatticeGirder.Init(Me.position)

            End If

            ' Modify and the dimension lines run on every calculation; the girder stays hidden
            ' unless the status is OK.
            m_LatticeGirder.Modify()
            Me.Slab.SetLatticeGirderDimLines(m_LatticeGirder, calculationService.Status.OK)
            m_LatticeGirder.Visible = calculationService.Status.OK

        ElseIf (position.Common.Product = EProduct.HDB) And (position.Arrangement.Art.Equals(EnumDictionary.HDBArt.HDBz)) Then

            ' HDB with HDBz art uses the HDBz collection, initialised only when just swapped in.
            If Me.Collection.Contains(Me.bar) Then
                Me.Remove(bar)
                Me.Add(hdbz)
                hdbz.Init(Me.position)
            End If

            If Me.Collection.Contains(Me.m_LatticeGirder) Then
                Me.Remove(m_LatticeGirder)
                Me.Add(hdbz)
                hdbz.Init(Me.position)
            End If
            hdbz.Modify()
            Me.Slab.SetHdbZDimesnionLines(hdbz)

        End If

        ' The head is rebuilt from the new results on every calculation, and the legend follows so
        ' its numbering matches.
        Me.SteelShearHead = steelShearHeadFactory.createSteelShearHeadCut(Me.Viewport, TryCast(position.Results, ISteelShearHeadResults), position)

        setLegend()

    End Sub

    ''' <summary>
    ''' Empties the lattice girder, the HDBz graphic and its legend, and drops the shear head; the
    ''' bar collection is left as it is, so the rebuilt legend still lists its entries.
    ''' </summary>
    Private Sub calculationCleared(ByVal sender As Object, ByVal e As EventArgs)
        m_LatticeGirder.Clear()

        hdbz.Clear()
        If hdbz.Legend IsNot Nothing Then
            hdbz.Legend.Clear()
        End If

        Me.SteelShearHead = Nothing

        setLegend()

    End Sub

    ''' <summary>
    ''' Picks the single foundation slab graphic for single foundations and SlabCut for every other
    ''' slab type. A new one is created only when the current slab is absent or of the other type,
    ''' so repeated calls keep the existing slab and its state.
    ''' </summary>
    Private Sub setSlab()
        If Me.position.Geometry.Slab.SlabType = EnumDictionary.SlabTyp.SingleFoundation Then
            If Not (TypeOf (Me.Slab) Is SlabCutGraphicSingleFoundation) Then
                Me.Slab = New SlabCutGraphicSingleFoundation(Me.Viewport, ServiceContainer, m_withEventHandling)
            End If
        Else
            If Not (TypeOf (Me.Slab) Is SlabCut) Then
                Me.Slab = New SlabCut(Me.Viewport, ServiceContainer, m_withEventHandling)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Overload that records no property name for the line.
    ''' </summary>
    Private Sub HighlightDimensionLine(highlight As Boolean, item As vp_Dimensional_Line, bringToFrontContainer As vp_PartPicture)
        HighlightDimensionLine(highlight, item, bringToFrontContainer, String.Empty)
    End Sub

    ''' <summary>
    ''' Highlighting saves the line's color and width into single fields, and unhighlighting
    ''' restores them, so calls must come in highlight/unhighlight pairs for one line at a time. A
    ''' second highlight first would save blue and the wide width as the values to restore.
    ''' </summary>
    Private Sub HighlightDimensionLine(highlight As Boolean, item As vp_Dimensional_Line, bringToFrontContainer As vp_PartPicture, propertyName As String)
        ' Without a viewport cover or a found line, only the selection name is cleared and nothing
        ' is drawn.
        If Me.Viewport.Cover Is Nothing Or item Is Nothing Then
            Me.m_SelectedDimensionLine = String.Empty
            Return
        End If
        If highlight Then
            m_SelectedDimensionLine = propertyName
            Me.m_OldDimensionLineColor = item.LineColor
            item.LineColor = Color.Blue
            Me.m_dimensionLine_LineWith = item.LineWidth
            item.LineWidth = Me.m_SelectedDimensionLine_LineWith
            item.Text.Color = item.LineColor
            ' Brings the line to the front of its container and the container to the front of this
            ' picture, then refreshes the viewport.
            If bringToFrontContainer IsNot Nothing Then
                bringToFrontContainer.BringToFront(item)
            End If
            Me.BringToFront(bringToFrontContainer)
            Me.Viewport.Refresh()
        Else
            Me.m_SelectedDimensionLine = String.Empty
            item.LineColor = Me.m_OldDimensionLineColor
            item.LineWidth = Me.m_dimensionLine_LineWith
            ' Text goes back to black rather than to a saved color.
            item.Text.Color = Color.Black
            If bringToFrontContainer IsNot Nothing Then
                bringToFrontContainer.BringToFront(item)
            End If
            Me.BringToFront(bringToFrontContainer)
            Me.Viewport.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Handles only events raised with a Nothing sender and PropertyChangedEventArgs. Each known
    ''' slab property name maps to the ID of a dimension line in the slab's collection: Slab.dm to
    ''' dmX, Slab.DmY to dmY, the others by their suffix. Other names are ignored.
    ''' </summary>
    Private Sub OnGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        If sender IsNot Nothing Then
            Return
        End If
        If TypeOf e Is PropertyChangedEventArgs Then
            Select Case DirectCast(e, PropertyChangedEventArgs).PropertyName
                Case "Slab.h"
                    ' m_slab must be a vp_PartPicture or DirectCast throws; FirstOrDefault gives
                    ' Nothing when no line has the ID, which HighlightDimensionLine treats as no
                    ' selection.
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "h"))
                    Me.HighlightDimensionLine(True, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.h")
                Case "Slab.dm"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "dmX"))
                    Me.HighlightDimensionLine(True, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.dm")
                Case "Slab.DmY"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "dmY"))
                    Me.HighlightDimensionLine(True, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.DmY")
                Case "Slab.co"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "co"))
                    Me.HighlightDimensionLine(True, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.co")
                Case "Slab.cu"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "cu"))
                    Me.HighlightDimensionLine(True, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.cu")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Mirror of OnGotFocus with the same name-to-ID mapping, restoring the line instead of
    ''' highlighting it.
    ''' </summary>
    Private Sub OnLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If sender IsNot Nothing Then
            Return
        End If
        If TypeOf e Is PropertyChangedEventArgs Then
            Select Case DirectCast(e, PropertyChangedEventArgs).PropertyName
                Case "Slab.h"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "h"))
                    Me.HighlightDimensionLine(False, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.h")
                Case "Slab.dm"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "dmX"))
                    Me.HighlightDimensionLine(False, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.dm")
                Case "Slab.DmY"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "dmY"))
                    Me.HighlightDimensionLine(False, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.DmY")
                Case "Slab.co"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "co"))
                    Me.HighlightDimensionLine(False, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.co")
                Case "Slab.cu"
                    Dim item As vp_Dimensional_Line = [Enumerable].FirstOrDefault(Of vp_Dimensional_Line)([Enumerable].Where(Of vp_Dimensional_Line)([Enumerable].OfType(Of vp_Dimensional_Line)(DirectCast(Me.m_slab, vp_PartPicture).Collection), Function(d) d.ID = "cu"))
                    Me.HighlightDimensionLine(False, item, DirectCast(Me.m_slab, vp_PartPicture), "Slab.cu")
            End Select
        End If
    End Sub

End Class
