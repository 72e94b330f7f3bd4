' Ties a 2D picture view to shared controllers and application services. Visibility buttons mirror
' a graphic controller, and the status label shows and changes the linear unit held by the
' measurement controller. Right-clicking a picture element opens an edit menu that copies, inserts
' or deletes stud rails or HDBZ positions through the arrangement service and the view
' controller's HDBPosition model. The Picture setter attaches the form as mouse observer on the
' viewport. Load arranges the toolstrips and resolves the services that the later handlers read.
' During a distance measurement the arrangement service is frozen, and afterwards its previous
' IsFrozen state is put back.
Imports System.ComponentModel
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Common
Imports SellaVia.Measurement
Imports SellaVia.ViewGraphic
Imports HdbZ.Contracts

Partial Public Class frmHDBViewEdit
    Implements INotifyPropertyChanged, IMouseOverObserver, IMouseClickObserver, IGraphic2D
    ''' <summary>
    ''' Raised through OnPropertyChanged. GraphicMeasurement_PropertyChanged relays each measurement
    ''' controller change here under the same property name, so binders of LinearUnit see unit
    ''' changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Set in the constructor from the graphic. Toolbar clicks write its flags and
    ''' SetHDB2DVisibilityButtons reads them back, so the buttons show its state rather than holding
    ''' their own.
    ''' </summary>
    Private VisibilityController As IHDB2DGraphicController = Nothing
    ''' <summary>
    ''' Obtained from GetInstance when the form is created. Its LinearUnit is what the status label
    ''' shows and what the unit menu changes.
    ''' </summary>
    Private MeasurementController As HDB2DMeasurementController = HDB2DMeasurementController.GetInstance
    Private _CCS As New CoordinateSystem(New Point(10, 10), New Point(50, 50), 2, "y", "x")
    ''' <summary>
    ''' Created on the first click of the composite button, and created again if Display throws.
    ''' </summary>
    Private wComposite As CompositeView
    ''' <summary>
    ''' Holds ViewBox's own context menu while the edit menu is open. EditContextMenuStrip_Closed
    ''' puts it back.
    ''' </summary>
    Private _OldContextMenu As ContextMenuStrip
    ''' <summary>
    ''' After a right-click at most one of this field and _SelectedPictureElementHDBZ is set,
    ''' because MouseClick clears the other. The edit menu actions act on whichever one is set.
    ''' </summary>
    Private _SelectedPictureElement As IStudRail = Nothing
    Private _SelectedPictureElementHDBZ As IHDBZPosition = Nothing

    ''' <summary>
    ''' Filled by CopyStudRail. While either copy field is non-Nothing, the Insert menu item is
    ''' enabled.
    ''' </summary>
    Private _CopyStudRail As IStudRail = Nothing
    Private _CopyElementHDBZ As IHDBZPosition = Nothing
    ''' <summary>
    ''' Resolved in Load and Nothing before that. The measurement handlers skip their work while it
    ''' is Nothing.
    ''' </summary>
    Private _ArrangementService As IArrangementService = Nothing
    Private _ReinforcementGridService As IReinforcementGridService = Nothing
    Private m_graphic2D As Graphic2D

#Region "Control"
    ''' <summary>
    ''' The graphic must supply a non-Nothing HDB2DGraphicController that implements
    ''' INotifyPropertyChanged. Otherwise the DirectCast or the AddHandler below fails and the form
    ''' cannot be built.
    ''' </summary>
    Public Sub New(graphic As Graphic2D)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_graphic2D = graphic
        VisibilityController = graphic.HDB2DGraphicController
        AddHandler DirectCast(VisibilityController, INotifyPropertyChanged).PropertyChanged, AddressOf VisibilityController_PropertyChanged
        AddHandler MeasurementController.PropertyChanged, AddressOf GraphicMeasurement_PropertyChanged

    End Sub



    ''' <summary>
    ''' Shadows the base Picture so that event subscriptions move with it. Assigning the same
    ''' instance does nothing. Otherwise the form detaches from the old viewport and measure events,
    ''' assigns the new picture, and attaches to it.
    ''' </summary>
    Public Overloads Property Picture As vp_Picture
        Get
            Return MyBase.Picture
        End Get
        Set(value As vp_Picture)
            If (MyBase.Picture IsNot value) Then
                If Not MyBase.Picture Is Nothing Then
                    ' Picture here still returns the old MyBase.Picture, because the assignment
                    ' happens later. That is why this detaches from the old viewport.
                    DirectCast(Picture.Viewport, IMouseOverHandler).Detach(Me)
                    DirectCast(Picture.Viewport, IMouseClickHandler).Detach(Me)
                End If
                If Not MyBase.Picture Is Nothing Then
                    RemoveHandler MyBase.Picture.MeasureDistance.Started, AddressOf MeasureDistance_Started
                    RemoveHandler MyBase.Picture.MeasureDistance.Stoped, AddressOf MeasureDistance_Stoped
                End If

                MyBase.Picture = value

                If Not MyBase.Picture Is Nothing Then
                    DirectCast(Picture.Viewport, IMouseOverHandler).Attach(Me)
                    DirectCast(Picture.Viewport, IMouseClickHandler).Attach(Me)
                    AddHandler MyBase.Picture.MeasureDistance.Started, AddressOf MeasureDistance_Started
                    AddHandler MyBase.Picture.MeasureDistance.Stoped, AddressOf MeasureDistance_Stoped
                    ' Export file names offered by the picture's context menu come from
                    ' GetFileName, so they name the current position.
                    Me.Picture.ContextMenuProvider.GetFileName = AddressOf Me.GetFileName
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' Takes the two designer toolstrips off the form and adds them to the top panel, to the right
    ''' of the toolstrips already there. Then it syncs the buttons, shows the unit symbol and
    ''' resolves the services.
    ''' </summary>
    Private Sub frmHDBViewEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AutoFocus = False
        ShowCoverOnly = True
        Me.Controls.Remove(VisibilityToolStrip)
        Me.Controls.Remove(ToolsToolStrip)

        'Finde rechten Punkt der TOPToolStripPanel absolut
        Dim topRight As New Point(0, 0)
        ' Finds the rightmost edge and the largest Top among the toolstrips in the panel. Example:
        ' strips at Left 0 with Width 200 and at Left 200 with Width 150, both at Top 0, give
        ' topRight (350, 0).
        For Each comp As Control In ToolStripContainer1.TopToolStripPanel.Controls
            If TypeOf comp Is ToolStrip Then
                If comp.Left + comp.Width > topRight.X Then topRight.X = comp.Left + comp.Width
                If comp.Top > topRight.Y Then topRight.Y = comp.Top
            End If
        Next
        'Visibility links und oben neben Toolstrip
        VisibilityToolStrip.Left = topRight.X
        VisibilityToolStrip.Top = topRight.Y
        ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.VisibilityToolStrip)
        'Tools neben Visibility
        topRight.X = topRight.X + VisibilityToolStrip.Width
        ' Continues the example: a visibility strip of Width 120 puts the tools strip at (470, 0).
        ToolsToolStrip.Location = topRight
        ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.ToolsToolStrip)
        SetHDB2DVisibilityButtons()
        ToolStripStatusLabel1.Text = MeasurementController.LinearUnit.Symbol
        AddHandler ToolStripStatusLabel1.MouseDown, AddressOf ToolStripStatusLabel1_MouseDown
        AddHandler ViewBox.Paint, AddressOf paint_coordinateSystem
        ' Resolved here rather than in the constructor. If no arrangement service is registered,
        ' it stays Nothing and freezing during measurement is skipped.
        _ArrangementService = DirectCast(ApplicationServices.GetInstance().GetService(GetType(IArrangementService)), IArrangementService)

        _ReinforcementGridService = DirectCast(ApplicationServices.GetInstance().GetService(GetType(IReinforcementGridService)), IReinforcementGridService)
        ' The handler is attached only when the service exists, so
        ' ReinforcementGridService_PropertyChanged never runs against Nothing.
        If Not _ReinforcementGridService Is Nothing Then
            AddHandler _ReinforcementGridService.PropertyChanged, AddressOf ReinforcementGridService_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Restores the IsFrozen value that MeasureDistance_Started saved. A service that was already
    ''' frozen before the measurement therefore stays frozen.
    ''' </summary>
    Private Sub MeasureDistance_Stoped(sender As Object, e As EventArgs)
        If Not _ArrangementService Is Nothing Then
            _ArrangementService.IsFrozen = m_IsFrozen
        End If
    End Sub

    ''' <summary>
    ''' Holds the service's IsFrozen value from the start of a measurement until it stops.
    ''' </summary>
    Dim m_IsFrozen As Boolean = False
    ''' <summary>
    ''' Saves the current flag first and then forces a freeze, so the arrangement stays fixed while
    ''' distances are measured.
    ''' </summary>
    Private Sub MeasureDistance_Started(sender As Object, e As EventArgs)
        If Not _ArrangementService Is Nothing Then
            m_IsFrozen = _ArrangementService.IsFrozen
            _ArrangementService.IsFrozen = True
        End If
    End Sub

    ''' <summary>
    ''' Reuses one composite window. On any exception from Display, a new window is created and the
    ''' display is tried once more. An exception from that retry propagates.
    ''' </summary>
    Private Sub CompositeToolStripButton_Click(sender As Object, e As EventArgs) Handles CompositeToolStripButton.Click
        If wComposite Is Nothing Then wComposite = New CompositeView
        Try
            wComposite.Display(m_graphic2D.Picture)
        Catch ex As Exception
            wComposite = New CompositeView
            wComposite.Display(m_graphic2D.Picture)
        End Try

        wComposite.Activate()
    End Sub
#End Region

#Region "MouseOverObserver"
    ''' <summary>
    ''' With nothing under the cursor, the tooltip is cleared and only a Hand cursor is reset, so
    ''' cursors set elsewhere survive. Editable objects get the Hand cursor and return before any
    ''' tooltip. A stud-rail Tag shows its Marking as the tooltip. Any other object leaves the
    ''' cursor and tooltip unchanged.
    ''' </summary>
    Public Sub MouseOverChanged(sender As Object, e As MouseOverEventArgs) Implements IMouseOverObserver.MouseOverChanged
        If e.MouseOverObject Is Nothing Then
            ToolTip1.SetToolTip(ViewBox, Nothing)
            If ViewBox.Cursor = Cursors.Hand Then ViewBox.Cursor = Cursors.Default
            Return
        End If
        If TypeOf (e.MouseOverObject) Is IEditable Then
            ViewBox.Cursor = Cursors.Hand
            Return
        End If
        If TypeOf e.MouseOverObject.Tag Is IStudRail Then
            Dim studRail As IStudRail = DirectCast(e.MouseOverObject.Tag, IStudRail)
            If Not studRail Is Nothing Then
                ToolTip1.SetToolTip(ViewBox, studRail.Marking)
            End If
        End If
    End Sub
#End Region

#Region "VisibilityController"
    ''' <summary>
    ''' Any property change, whatever its name, re-reads all synced flags.
    ''' </summary>
    Private Sub VisibilityController_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        SetHDB2DVisibilityButtons()
    End Sub
    Private Sub SetHDB2DVisibilityButtons()
        PlanToolStripButton.Checked = VisibilityController.PlanVisibility
        CutToolStripButton.Checked = VisibilityController.CutVisibility
        ReinforcementGridToolStripButton.Checked = VisibilityController.ReinforcementGridVisibility
        MotionCorridorsToolStripButton.Checked = VisibilityController.PlanMotionCorridorsVisibility
        LayingAreasToolStripButton.Checked = VisibilityController.PlanLayingAreasVisibility
    End Sub
#End Region

#Region "GraphicMeasurement"
    ''' <summary>
    ''' Updates the label and re-raises the change under the same property name, so this form's
    ''' listeners see it as its own change.
    ''' </summary>
    Private Sub GraphicMeasurement_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ToolStripStatusLabel1.Text = MeasurementController.LinearUnit.Symbol
        OnPropertyChanged(e.PropertyName)
    End Sub

    ''' <summary>
    ''' Each branch flips one controller flag and returns. The button's Checked state is not set
    ''' here; it follows through VisibilityController_PropertyChanged when the controller reports
    ''' the change.
    ''' </summary>
    Private Sub VisibilityToolStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles VisibilityToolStrip.ItemClicked
        If e.ClickedItem Is PlanToolStripButton Then
            VisibilityController.PlanVisibility = Not VisibilityController.PlanVisibility
            Return
        End If
        If e.ClickedItem Is CutToolStripButton Then
            VisibilityController.CutVisibility = Not VisibilityController.CutVisibility
            Return
        End If
        If e.ClickedItem Is ReinforcementGridToolStripButton Then

            Return
        End If
        If e.ClickedItem Is ReinforcementGridOptionsToolStripButton Then
            If Not _ReinforcementGridService Is Nothing Then _ReinforcementGridService.ShowReinforcementGridOptionsDialog()
            Return
        End If
        If e.ClickedItem Is PerimeterToolStripButton Then
            VisibilityController.PerimeterVisibility = Not VisibilityController.PerimeterVisibility
            Return
        End If
        If e.ClickedItem Is MotionCorridorsToolStripButton Then
            VisibilityController.PlanMotionCorridorsVisibility = Not VisibilityController.PlanMotionCorridorsVisibility
            Return
        End If
        If e.ClickedItem Is LayingAreasToolStripButton Then
            VisibilityController.PlanLayingAreasVisibility = Not VisibilityController.PlanLayingAreasVisibility
            Return
        End If
    End Sub

    ''' <summary>
    ''' Reacts to the right button only. The click point is offset by the label's bounds within the
    ''' status strip so the menu opens at the cursor. Example: a label at X 300 clicked at e.X 10
    ''' opens the menu at X 310.
    ''' </summary>
    Private Sub ToolStripStatusLabel1_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Me.MeasureContextMenuStrip.Show(Me.StatusStrip1, New Point(ToolStripStatusLabel1.Bounds.X + e.X, ToolStripStatusLabel1.Bounds.Y + e.Y))
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the menu on every opening from the available unit symbols and checks the one equal
    ''' to the current unit's symbol. Clearing first keeps each item's index equal to its symbol's
    ''' index, which the DirectCast by index relies on.
    ''' </summary>
    Private Sub MeasureContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MeasureContextMenuStrip.Opening
        Dim symbols() As String = Nothing
        symbols = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).GetUnitSymbols

        Me.MeasureContextMenuStrip.Items.Clear()
        For index As Integer = 0 To symbols.GetUpperBound(0)
            Me.MeasureContextMenuStrip.Items.Add(New ToolStripMenuItem(symbols(index), Nothing, AddressOf MeasureToolStripMenuItem_Click))
            DirectCast(Me.MeasureContextMenuStrip.Items(index), ToolStripMenuItem).Checked = (symbols(index) = MeasurementController.LinearUnit.Symbol)

        Next
    End Sub
    ''' <summary>
    ''' Finds the unit whose symbol equals the clicked item's text. If several match, the last one
    ''' wins; if none match, the unit is unchanged. The status label is updated by
    ''' GraphicMeasurement_PropertyChanged, not here.
    ''' </summary>
    Private Sub MeasureToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim units() As MeasurementUnit = Nothing
        Dim symbol As String = DirectCast(sender, ToolStripMenuItem).Text
        units = MeasurementBase(Of Linear, MeasurementUnit(Of Linear)).GetUnits

        For index As Integer = 0 To units.GetUpperBound(0)
            If units(index).Symbol = symbol Then MeasurementController.LinearUnit = DirectCast(units(index), MeasurementUnit(Of Linear))
        Next

    End Sub

    Private Sub paint_coordinateSystem(sender As Object, e As PaintEventArgs)

    End Sub

#End Region

#Region "IGraphic"
    ''' <summary>
    ''' Maps command strings to button clicks. PerformClick raises the same ItemClicked handlers as
    ''' a user click. Unknown strings go to the base Execute. A Nothing parameter fails at ToString.
    ''' </summary>
    Public Overrides Sub Execute(parameter As Object)
        Select Case parameter.ToString
            Case "Cut"
                CutToolStripButton.PerformClick()
            Case "Plan"
                PlanToolStripButton.PerformClick()
            Case "ReinforcementGrid"
                ReinforcementGridToolStripButton.PerformClick()
            Case "ReinforcementGridOptions"
                ReinforcementGridOptionsToolStripButton.PerformClick()
            Case "Perimeter"
                PerimeterToolStripButton.PerformClick()
            Case "MotionCorridors"
                MotionCorridorsToolStripButton.PerformClick()
            Case "LayingAreas"
                LayingAreasToolStripButton.PerformClick()
            Case Else
                MyBase.Execute(parameter)
        End Select
    End Sub

    ''' <summary>
    ''' Stores nothing in the form. Reading and writing go straight to the measurement controller.
    ''' </summary>
    Public Property LinearUnit As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear) Implements IGraphic2D.LinearUnit
        Get
            Return MeasurementController.LinearUnit
        End Get
        Set(value As SellaVia.Measurement.MeasurementUnit(Of SellaVia.Measurement.Linear))
            MeasurementController.LinearUnit = value
        End Set
    End Property

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

#Region "MouseClick"
    ''' <summary>
    ''' Runs only for right clicks over an object. ViewBox's own menu is saved and cleared so it
    ''' does not open alongside the edit menu. The object's Tag decides which selection field is
    ''' set; any other Tag clears both, leaving the menu actions with nothing to act on.
    ''' </summary>
    Public Sub MouseClick(sender As Object, e As SellaVia.ViewGraphic.MouseClickEventArgs) Implements IMouseClickObserver.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right And e.MouseOverObject IsNot Nothing Then
            _OldContextMenu = ViewBox.ContextMenuStrip
            ViewBox.ContextMenuStrip = Nothing
            If TypeOf (e.MouseOverObject.Tag) Is IStudRail Then
                _SelectedPictureElement = DirectCast(e.MouseOverObject.Tag, IStudRail)
                _SelectedPictureElementHDBZ = Nothing
            ElseIf TypeOf (e.MouseOverObject.Tag) Is IHDBZPosition Then
                _SelectedPictureElementHDBZ = DirectCast(e.MouseOverObject.Tag, IHDBZPosition)
                _SelectedPictureElement = Nothing
            Else
                _SelectedPictureElement = Nothing
                _SelectedPictureElementHDBZ = Nothing
            End If
            ' If the first Show did not leave the menu visible, it is shown a second time at the
            ' same point.
            EditContextMenuStrip.Show(ViewBox, New Point(e.X, e.Y))

            If Not EditContextMenuStrip.Visible Then
                EditContextMenuStrip.Show(ViewBox, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub EditContextMenuStrip_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles EditContextMenuStrip.Closed
        ViewBox.ContextMenuStrip = _OldContextMenu
    End Sub

    Private Sub EditContextMenuStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles EditContextMenuStrip.ItemClicked
        If e.ClickedItem Is CopyToolStripMenuItem Then
            CopyStudRail()
            Return
        End If
        If e.ClickedItem Is InsertToolStripMenuItem Then
            InsertStudRail()
            Return
        End If
        If e.ClickedItem Is DeleteToolStripMenuItem Then
            RemoveStudRail()
            Return
        End If
    End Sub

    ''' <summary>
    ''' A selected stud rail is removed through the arrangement service after a Yes answer, with No
    ''' as the default button. A selected HDBZ position goes to RemoveHDBZElement, which asks on its
    ''' own. Only one field is set after MouseClick, so only one prompt appears.
    ''' </summary>
    Private Sub RemoveStudRail()
        If Not _SelectedPictureElement Is Nothing Then
            If MessageBox.Show(My.Resources.WouldYouLikeToDeleteTheMarkedStudrail, My.Resources.Remove, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Dim arrangementService As IArrangementService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IArrangementService)), IArrangementService)
                If Not arrangementService Is Nothing Then arrangementService.RemoveElement(_SelectedPictureElement)
            End If
        End If
        If Not _SelectedPictureElementHDBZ Is Nothing Then
            RemoveHDBZElement()
        End If
    End Sub

    ''' <summary>
    ''' Removes the position from the model's CAD list and, when the results are ETADResults, from
    ''' their static arrangement. It then tells the arrangement service. The view controller's Model
    ''' must be an HDBPosition, or the CType throws.
    ''' </summary>
    Private Sub RemoveHDBZElement()
        If Not _SelectedPictureElementHDBZ Is Nothing Then
            If MessageBox.Show(My.Resources.WouldYouLikeToDeleteTheMarkedStudrail, My.Resources.Remove, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Dim viewController As IViewController = CType(ApplicationServices.GetInstance.GetService(GetType(IViewController)), IViewController)
                If Not IsNothing(viewController) Then
                    Dim currentPosition As HDBPosition = CType(viewController.Model, HDBPosition)
                    currentPosition.CAD.HdbZPositions.Remove(Me._SelectedPictureElementHDBZ)
                    If TypeOf (currentPosition.Results) Is HdbZ.Results.ETADResults Then
                        Dim etad As HdbZ.Results.ETADResults = CType(currentPosition.Results, HdbZ.Results.ETADResults)
                        DirectCast(etad.StaticResults, HdbZ.Contracts.IResults).Arrangement.Elements.Remove(_SelectedPictureElementHDBZ)
                    End If

                    Dim arrangementService As IArrangementService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IArrangementService)), IArrangementService)
                    If Not arrangementService Is Nothing Then arrangementService.RemoveElement(_SelectedPictureElementHDBZ)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clones the current selection into the matching copy field. The other copy field is left as
    ''' it was, so an earlier copy of the other kind remains.
    ''' </summary>
    Private Sub CopyStudRail()
        If Not _SelectedPictureElement Is Nothing Then
            _CopyStudRail = _SelectedPictureElement.Clone
        End If
        If Not _SelectedPictureElementHDBZ Is Nothing Then
            _CopyElementHDBZ = _SelectedPictureElementHDBZ.Clone
        End If

    End Sub

    ''' <summary>
    ''' Passes the stored copy and the selected rail to the arrangement service, with the selected
    ''' rail as the anchor. An HDBZ selection is handled by InsertElementHDBZ.
    ''' </summary>
    Private Sub InsertStudRail()
        If Not _SelectedPictureElement Is Nothing Then
            Dim arrangementService As IArrangementService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IArrangementService)), IArrangementService)
            If Not arrangementService Is Nothing Then arrangementService.InsertElement(_CopyStudRail, _SelectedPictureElement)
        End If
        If Not _SelectedPictureElementHDBZ Is Nothing Then
            InsertElementHDBZ()
        End If
    End Sub

    ''' <summary>
    ''' Works on a fresh clone of the stored copy, so repeated inserts add distinct objects. With no
    ''' stored copy, the selected element itself is cloned. The clone is given the selected
    ''' element's MotionCorridors object.
    ''' </summary>
    Private Sub InsertElementHDBZ()
        If Not _SelectedPictureElementHDBZ Is Nothing Then
            Dim storedCopy As IHDBZPosition = _CopyElementHDBZ
            If storedCopy IsNot Nothing Then
                _CopyElementHDBZ = storedCopy.Clone
            Else
                _CopyElementHDBZ = _SelectedPictureElementHDBZ.Clone
            End If
            _CopyElementHDBZ.MotionCorridors = _SelectedPictureElementHDBZ.MotionCorridors
            Dim viewController As IViewController = CType(ApplicationServices.GetInstance.GetService(GetType(IViewController)), IViewController)
            If Not IsNothing(viewController) Then
                Dim currentPosition As HDBPosition = CType(viewController.Model, HDBPosition)
                ' Inserts before the last entry. Example: with 3 entries the index is 2, so the
                ' copy becomes second to last and the old last entry stays last.
                currentPosition.CAD.HdbZPositions.Insert(currentPosition.CAD.HdbZPositions.Count - 1, Me._CopyElementHDBZ)


                If TypeOf (currentPosition.Results) Is HdbZ.Results.ETADResults Then
                    Dim etad As HdbZ.Results.ETADResults = CType(currentPosition.Results, HdbZ.Results.ETADResults)
                    ' Uses the same before-last position in the static results' arrangement,
                    ' keeping it parallel to the CAD list.
                    DirectCast(etad.StaticResults, HdbZ.Contracts.IResults).Arrangement.Elements.Insert(DirectCast(etad.StaticResults, HdbZ.Contracts.IResults).Arrangement.Elements.Count - 1, Me._CopyElementHDBZ)
                End If


                Dim arrangementService As IArrangementService = DirectCast(ApplicationServices.GetInstance.GetService(GetType(IArrangementService)), IArrangementService)

                ' Offsets the copy from the clicked element. If the direction is within 1 degree of 45 or
                ' 225, dX becomes 100. Example: angle 44.5 moves the copy by (100, 50).
                Dim dX As Double = 50.0
                Dim dY As Double = 50.0
                If System.Math.Abs(_SelectedPictureElementHDBZ.Direction.Angle - 45.0) < 1.0 Or System.Math.Abs(_SelectedPictureElementHDBZ.Direction.Angle - 225.0) < 1.0 Then dX = 100.0
                ' Example: insert point (1000, 2000) with angle 90 gives a target of (1050, 2050).
                ' DragDropStudRail is called only when MoveStudRail returns True, but
                ' InsertElement below runs either way.
                If _CopyElementHDBZ.MotionCorridors.MoveStudRail(_CopyElementHDBZ, 5.0, 5.0, New SellaVia.Math.Vector2D(_SelectedPictureElementHDBZ.InsertPoint.X + dX, _SelectedPictureElementHDBZ.InsertPoint.Y + dY)) Then
                    If Not arrangementService Is Nothing Then arrangementService.DragDropStudRail()
                End If

                If Not arrangementService Is Nothing Then arrangementService.InsertElement(_CopyElementHDBZ, _SelectedPictureElementHDBZ)
            End If
            ' Puts back the copy as it was before this insert, so the inserted clone is never
            ' reused. If nothing had been copied, the field returns to Nothing and Insert stays
            ' disabled.
            _CopyElementHDBZ = storedCopy
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the designer resource texts to the three items on every opening. Insert is enabled
    ''' when either kind of copy exists.
    ''' </summary>
    Private Sub EditContextMenuStrip_Opening(sender As Object, e As CancelEventArgs) Handles EditContextMenuStrip.Opening
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmHDBViewEdit))
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        resources.ApplyResources(Me.InsertToolStripMenuItem, "InsertToolStripMenuItem")
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")

        InsertToolStripMenuItem.Enabled = (Not _CopyStudRail Is Nothing) Or (Not _CopyElementHDBZ Is Nothing)
    End Sub


#End Region

    ''' <summary>
    ''' Gives "Position " followed by the model's Position, or just "Position" when no view
    ''' controller is registered. The model must be an HDBPosition, or the CType throws.
    ''' </summary>
    Protected Overloads Overrides Function GetFileName() As String
        Dim fileName As String
        Dim viewController As IViewController = CType(ApplicationServices.GetInstance.GetService(GetType(IViewController)), IViewController)
        If Not IsNothing(viewController) Then
            Dim currentPosition As HDBPosition = CType(viewController.Model, HDBPosition)
            fileName = $"Position {currentPosition.Position}"
        Else
            fileName = "Position"
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' Acts only on the "Reinforcement2DVisble" property name, copying the service's flag into the
    ''' visibility controller.
    ''' </summary>
    Private Sub ReinforcementGridService_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case "Reinforcement2DVisble"
                VisibilityController.ReinforcementGridVisibility = _ReinforcementGridService.Reinforcement2DVisble
        End Select
    End Sub
End Class
