' Hosts a drawing (vp_Picture) in a window with a tool strip, and turns toolbar clicks, keys, the
' mouse wheel and ICommand strings into calls on the picture and its viewport, such as zoom, copy,
' print, DXF export, font changes and distance measuring. Setting the Picture property binds the
' viewport to ViewBox and the shared background bitmap, and hooks DoEdit so that clicked objects
' open an edit form through EditController. Execute replays toolbar clicks, so commands and
' buttons take the same path through ToolStripButton_Click. Closing only hides the window until
' DoClose is set; a real close saves position, size and TopMost to Setting, and Load restores
' them.
Imports SellaVia.Windows
Imports SellaVia.Language
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Text
Imports SellaVia.Common
Public Class frmViewEdit2D
    Implements ICommand

    ''' <summary>
    ''' Off-screen buffer handed to the viewport in the Picture setter, sized once to the primary
    ''' monitor's maximized window size.
    ''' </summary>
    Private _BkBitmap As New Bitmap(SystemInformation.PrimaryMonitorMaximizedWindowSize.Width,
                                    SystemInformation.PrimaryMonitorMaximizedWindowSize.Height)
    ''' <summary>
    ''' Stays False until an owner sets DoClose; while False, closing the window only hides it.
    ''' </summary>
    Private _DoClose As Boolean = False
    Private _Picture As vp_Picture
    Private _Printer As New Print_PHYSICAL
    Private _PrinterMargins As Printing.Margins
    Private _WindowTransparent As Boolean = False

    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Any failure while reading the saved settings is swallowed, so the designer's position,
        ' size and TopMost values stay in effect.
        Try
            Left = Setting.GetValue(Name, "Left", Left)
            Top = Setting.GetValue(Name, "Top", Top)
            Height = Setting.GetValue(Name, "Height", Size.Height)
            Width = Setting.GetValue(Name, "Width", Size.Width)
            TopMost = Setting.GetValue(Name, "TopMost", False)
            TopMostToolStripButton.Checked = TopMost
        Catch
        End Try

        ' Routes every ToolStripButton on MainToolStrip to the single ToolStripButton_Click
        ' dispatcher; other item types get no handler.
        For Each TS As ToolStripItem In MainToolStrip.Items
            If TypeOf TS Is ToolStripButton Then
                AddHandler CType(TS, ToolStripButton).Click, AddressOf ToolStripButton_Click
            End If ' TypeOf TS Is ToolStripButton Then 
        Next

        If _Picture IsNot Nothing Then
            If _Picture.Viewport IsNot Nothing Then
                _Picture.Viewport.ZoomAll()
            End If
            AddHandler _Picture.MeasureDistance.Stoped, AddressOf MeasureDistance_Stoped

        End If

        ' Applies the current ShowCoverOnly value, because the property setter only does this when
        ' the value changes.
        SetShowCover()

    End Sub

    ''' <summary>
    ''' Returns True only when the scale dialog ends with OK, which callers require before they
    ''' preview or print.
    ''' </summary>
    Private Function Show_ScaleWindow(ByVal preViewOrPrint As PrintOrPreView) As Boolean
        Dim frmPrintScale As New frmPrintScale(preViewOrPrint)
        Dim blnShowScaleWindow As Boolean
        Dim docOld As Printing.PrintDocument

        docOld = _Printer.PrintDocument

        ' The printer's document is swapped to PrintDocument1 only while the dialog is open, and
        ' the previous document is put back afterwards.
        _Printer.PrintDocument = PrintDocument1

        ' 顯示視窗讓使用者選擇列印比例 
        blnShowScaleWindow = frmPrintScale.Display(_Picture, _Printer) = System.Windows.Forms.DialogResult.OK

        _Printer.PrintDocument = docOld

        Return blnShowScaleWindow

    End Function

    Private Sub frmView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If _Picture IsNot Nothing Then
        ' KeyData includes modifier keys, so Shift+Escape or Ctrl+F2, for example, match none of
        ' these cases.
        Select Case e.KeyData

            Case Keys.Escape
                _Picture.Viewport.Escape()
                e.Handled = True ' Disable key progress
            Case Keys.F2
                _Picture.Viewport.ZoomAll()
                e.Handled = True
            Case Keys.Add ' 沒有用
                _Picture.Viewport.ZoomCenter(0.25)
                e.Handled = True
            Case Keys.Subtract ' 沒有用
                _Picture.Viewport.ZoomCenter(-0.25)
                e.Handled = True
        End Select
        End If ' _Picture IsNot Nothing

        ' Runs even with no picture loaded; each press of Ctrl flips the window between 60% and
        ' full opacity.
        Select Case e.KeyCode
            Case Keys.ControlKey
                _WindowTransparent = Not _WindowTransparent
                If _WindowTransparent Then
                    Me.Opacity = 0.6
                Else
                    Me.Opacity = 1
                End If ' _WindowTransparent
        End Select


    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

        If _Picture IsNot Nothing Then
            MyBase.OnMouseWheel(e)

            ' A delta of zero counts as zooming in; the event and the content panel's offset are
            ' passed so the viewport can work with the mouse position.
            Select Case e.Delta
                Case Is >= 0
                    _Picture.Viewport.ZoomCenter(0.25, e, ToolStripContainer1.ContentPanel.Left,
                                                          ToolStripContainer1.ContentPanel.Top)
                Case Is < 0
                    _Picture.Viewport.ZoomCenter(-0.25, e, ToolStripContainer1.ContentPanel.Left,
                                                           ToolStripContainer1.ContentPanel.Top)

            End Select

        End If ' _Picture IsNot Nothing

    End Sub

    Private Sub frmView_Closing(sender As Object, e As System. _
                 ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Cancelling and hiding keeps the form and its picture alive for reuse, and in that case
        ' no settings are written.
        If Not _DoClose Then
            e.Cancel = True
            Me.Hide()
            Return
        End If

        ' Bounds are stored only in the Normal state, so a maximized or minimized size never
        ' replaces the saved restore size.
        If WindowState = FormWindowState.Normal Then
            Setting.SetValue(Name, "Left", Left.ToString)
            Setting.SetValue(Name, "Top", Top.ToString)
            Setting.SetValue(Name, "Height", Height.ToString)
            Setting.SetValue(Name, "Width", Width.ToString)

        End If ' WindowState = FormWindowState.Normal

        Setting.SetValue(Name, "TopMost", TopMostToolStripButton.Checked.ToString)

    End Sub

    Private Sub PrintDocument1_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' PrintPageEventArgs.HasMorePages is left at its default of False, so each print or
        ' preview run has exactly one page.
        _Picture.Print(Printer, e.Graphics)
    End Sub

    ''' <summary>
    ''' Optional controller; while it is Nothing, edit requests from the viewport are ignored.
    ''' </summary>
    Private _EditController As IEditController = Nothing

    Private Sub Viewport_DoEdit(sender As Object, e As MouseClickEventArgs)

        If _EditController IsNot Nothing Then
            ' The controller is first loaded with the ID and Tag of the object under the mouse,
            ' and then the edit form opens at that point in screen coordinates.
            _EditController.Init(e.MouseOverObject.ID, e.MouseOverObject.Tag)
            Dim frm As New frmEditValue(_EditController)
            frm.Display(ViewBox, ViewBox.PointToScreen(e.Location))
        End If ' _EditController IsNot Nothing

    End Sub

    Private Sub ToolStripButton_Click(sender As Object, e As System.EventArgs)
        If _Picture IsNot Nothing Then
            ' The dialog is created on every click, but only the DXF branch uses it.
            Dim saveFileDlg As New SaveFileDialog

            If sender Is ZoomAllToolStripButton Then
                _Picture.Viewport.ZoomAll()
            ElseIf sender Is ZoomPlusToolStripButton Then
                _Picture.Viewport.ZoomCenter(0.25)
            ElseIf sender Is ZoomMinusToolStripButton Then
                _Picture.Viewport.ZoomCenter(-0.25)
            ElseIf sender Is ZoomToolStripButton Then
                _Picture.Viewport.ZoomWindow = True
            ElseIf sender Is CopyToolStripButton Then
                _Picture.CopyToClipboard()
            ElseIf sender Is PreViewToolStripButton Then
                ' The viewport's black and white flag is saved here and restored below, so any
                ' change made while previewing does not carry over to the screen.
                Dim BlackWhite As Boolean = _Picture.Viewport.ColorBlackWhite
                Dim paperName As String

                ' TopMost is turned off while dialogs are open so they aren't covered by this
                ' window, and is then reset from the toolbar toggle.
                TopMost = False
                PrintPreviewDialog1.Text = My.Resources.Resources.Preview
                PrintPreviewDialog1.Icon = My.Resources.Resources.DalnonoIcon

                ' An empty saved name keeps the printer's default paper; otherwise the first size
                ' whose name matches exactly is chosen, and with no match the default stays.
                paperName = Setting.GetValue(Of String)("Margins", "PaperSize", String.Empty)
                If paperName.Length > 0 Then
                    For Each PaperSize As PaperSize In PrintDocument1.PrinterSettings.PaperSizes
                        If PaperSize.PaperName.Equals(paperName) Then
                            PrintDocument1.DefaultPageSettings.PaperSize = PaperSize
                            Exit For
                        End If ' PaperSize.PaperName.Equals(paperName)
                    Next PaperSize
                End If ' paperName.Length > 0

                ' The preview dialog is shown only if the user confirmed a scale.
                If Show_ScaleWindow(PrintOrPreView.PreView) Then PrintPreviewDialog1.ShowDialog()

                TopMost = TopMostToolStripButton.Checked
                _Picture.Viewport.ColorBlackWhite = BlackWhite

            ElseIf sender Is PrintToolStripButton Then
                ' Same sequence as the preview branch, except that PrintDocument1.Print sends the
                ' page to the printer.
                Dim BlackWhite As Boolean = _Picture.Viewport.ColorBlackWhite
                Dim paperName As String

                TopMost = False

                paperName = Setting.GetValue(Of String)("Margins", "PaperSize", String.Empty)
                If paperName.Length > 0 Then
                    For Each PaperSize As PaperSize In PrintDocument1.PrinterSettings.PaperSizes
                        If PaperSize.PaperName.Equals(paperName) Then
                            PrintDocument1.DefaultPageSettings.PaperSize = PaperSize
                            Exit For
                        End If ' PaperSize.PaperName.Equals(paperName)
                    Next PaperSize
                End If ' paperName.Length > 0

                If Show_ScaleWindow(PrintOrPreView.Print) Then PrintDocument1.Print()

                TopMost = TopMostToolStripButton.Checked
                _Picture.Viewport.ColorBlackWhite = BlackWhite

            ElseIf sender Is DXFToolStripButton Then
                saveFileDlg.Filter = "DXF-Format (*.DXF)|*.DXF"

                ' Every character from the set \ / : * ? " | < > in the suggested name becomes an
                ' underscore, e.g. "A/B:C" becomes "A_B_C"; the default GetFileName gives
                ' "Position".
                saveFileDlg.FileName = System.Text.RegularExpressions.Regex.Replace(GetFileName(), "\\|\/|\:|\*|\?|\""|\||\<|\>", "_")
                If saveFileDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    _Picture.DXF(saveFileDlg.FileName)
                End If ' saveFileDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK

            ElseIf sender Is TopMostToolStripButton Then
                TopMost = TopMostToolStripButton.Checked

            ElseIf sender Is FontToolStripButton Then
                Dim fontDlg As New FontDialog
                ' The dialog starts from the viewport's current font; the font changes and a
                ' ZoomAll follows only after OK.
                fontDlg.Font = _Picture.Viewport.Font
                If fontDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    _Picture.Viewport.Font = fontDlg.Font
                    _Picture.Viewport.ZoomAll()
                End If
            ElseIf sender Is FontSizeUpToolStripButton Then
                ' Each font size step, including the reset with 0, is followed by ZoomAll to refit
                ' the drawing.
                _Picture.Viewport.SetFontSize(+1)
                _Picture.Viewport.ZoomAll()
            ElseIf sender Is FontSizeDefaultToolStripButton Then
                _Picture.Viewport.SetFontSize(0)
                _Picture.Viewport.ZoomAll()
            ElseIf sender Is FontSizeDownToolStripButton Then
                _Picture.Viewport.SetFontSize(-1)
                _Picture.Viewport.ZoomAll()

            ElseIf sender Is MeasureDistanceToolStripButton Then
                ' The checked state of the button decides between starting a measurement and
                ' aborting one; MeasureDistance_Stoped clears it again at the end.
                If MeasureDistanceToolStripButton.Checked Then
                    _Picture.MeasureDistance.Start()
                Else
                    _Picture.MeasureDistance.AbortMeasure()
                End If ' MeasureDistanceToolStripButton.Checked

            End If
        End If
    End Sub

    ''' <summary>
    ''' When the form is activated, performs a click on any tool strip item in any panel of
    ''' ToolStripContainer1 that is in the selected state.
    ''' </summary>
    Private Sub frmViewEdit2D_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        For Each A As Control In ToolStripContainer1.Controls
            If TypeOf A Is ToolStripPanel Then
                With CType(A, ToolStripPanel)
                    For Each T As ToolStrip In .Controls

                        For Each TI As ToolStripItem In T.Items
                            If TI.Selected Then
                                TI.PerformClick()
                            End If
                        Next ' TI As ToolStripItem In T.Items
                    Next ' T As ToolStrip In .Controls
                End With ' A As ToolStripPanel
            End If
        Next A
    End Sub

    ''' <summary>
    ''' Raised when a measurement stops; results are shown only when a start point exists, and the
    ''' measure button is unchecked in every case.
    ''' </summary>
    Private Sub MeasureDistance_Stoped(sender As Object, e As EventArgs)

        If _Picture.MeasureDistance.StartPoint IsNot Nothing Then
            Dim dx As Double = _Picture.Viewport.LConv(_Picture.MeasureDistance.EndPoint.X - _Picture.MeasureDistance.StartPoint.X)
            Dim dy As Double = _Picture.Viewport.LConv(_Picture.MeasureDistance.EndPoint.Y - _Picture.MeasureDistance.StartPoint.Y)
            ' Angle in degrees from the X axis, from Atan2 of the converted deltas: for dx=3, dy=3
            ' it is 45; for dx=0, dy=-5 it is -90.
            Dim Degree As Double = System.Math.Atan2(dy, dx) * 180 / System.Math.PI
            Dim unit As String = _Picture.Viewport.UnitSymbol.Invoke

            Select Case True
                ' A 3D viewport also reports dz and the angles of dz against dx and against dy,
                ' using the same Atan2 conversion to degrees.
                Case TypeOf _Picture.Viewport Is vp_Viewport3D
                    Dim dz As Double = _Picture.Viewport.LConv(_Picture.MeasureDistance.EndPoint.Z - _Picture.MeasureDistance.StartPoint.Z)
                    Dim DegreeZ As Double = System.Math.Atan2(dz, dx) * 180 / System.Math.PI
                    Dim DegreeZY As Double = System.Math.Atan2(dz, dy) * 180 / System.Math.PI
                    MessageBox.Show(String.Format(My.Resources.Resources.TheDistanceIs3D,
                                                  vbNewLine, _Picture.Viewport.LConv(
                                                  _Picture.MeasureDistance.Distance), dx, dy, dz, Degree, DegreeZ, DegreeZY, unit),
                                    "Distance", MessageBoxButtons.OK)
                Case Else
                    MessageBox.Show(String.Format(My.Resources.Resources.TheDistanceIs2D,
                                                  vbNewLine, _Picture.Viewport.LConv(
                                                  _Picture.MeasureDistance.Distance), dx, dy, Degree, unit),
                                    My.Resources.Resources.Distance, MessageBoxButtons.OK)

            End Select
        End If ' _Picture.MeasureDistance.StartPoint IsNot Nothing

        ' Resets the toolbar toggle so the next click starts a new measurement instead of aborting
        ' one.
        MeasureDistanceToolStripButton.Checked = False

    End Sub

    Private Sub ViewBox_MouseClick(sender As Object, e As MouseEventArgs) Handles ViewBox.MouseClick

        ' Gives the form focus on a click in the view if it doesn't have focus already and can
        ' take it.
        If Not Me.Focused AndAlso Me.CanFocus Then

            Me.Focus()
        End If
    End Sub

    Private _AutoFocus As Boolean = True
    Private _ShowCoverOnly As Boolean = False

    Private Sub ViewBox_MouseEnter(sender As Object, e As EventArgs) Handles ViewBox.MouseEnter

        ' Hovering focuses the form too, but only while AutoFocus is True.
        If _AutoFocus AndAlso Not Me.Focused AndAlso Me.CanFocus Then

            Me.Focus()
        End If
    End Sub

    Public Property ShowCoverOnly() As Boolean
        Get
            Return _ShowCoverOnly
        End Get
        Set(value As Boolean)
            ' Only a real change reapplies the layout.
            If _ShowCoverOnly <> value Then
                _ShowCoverOnly = value
                SetShowCover()
            End If ' _ShowCoverOnly <> value
        End Set
    End Property

    Public Property AutoFocus() As Boolean
        Get
            Return _AutoFocus
        End Get
        Set(value As Boolean)
            _AutoFocus = value
        End Set
    End Property

    ''' <summary>
    ''' In cover mode, all four tool strip panels are hidden and the view loses its 3D border,
    ''' leaving the bare drawing.
    ''' </summary>
    Private Sub SetShowCover()
        ToolStripContainer1.TopToolStripPanelVisible = Not _ShowCoverOnly
        ToolStripContainer1.BottomToolStripPanelVisible = Not _ShowCoverOnly
        ToolStripContainer1.LeftToolStripPanelVisible = Not _ShowCoverOnly
        ToolStripContainer1.RightToolStripPanelVisible = Not _ShowCoverOnly

        If _ShowCoverOnly Then
            ViewBox.BorderStyle = BorderStyle.None
        Else
            ViewBox.BorderStyle = BorderStyle.Fixed3D
        End If

    End Sub

    Public Property EditController() As IEditController
        Get
            Return _EditController
        End Get
        Set(value As IEditController)
            _EditController = value
        End Set
    End Property

    Public Property DoClose() As Boolean
        Get
            Return _DoClose
        End Get
        Set(value As Boolean)
            _DoClose = value
        End Set
    End Property

    ''' <summary>
    ''' 設定視角物件   
    ''' </summary>
    ''' <value>視角物件</value>
    Public Property Picture() As vp_Picture
        Get
            Return _Picture
        End Get
        Set(value As vp_Picture)

            ' Detaches DoEdit from the previous viewport first, so it no longer opens edit forms
            ' for this window after the swap.
            If _Picture IsNot Nothing AndAlso _Picture.Viewport IsNot Nothing Then
                RemoveHandler _Picture.Viewport.DoEdit, AddressOf Viewport_DoEdit
            End If
            _Picture = value
            If _Picture.Viewport IsNot Nothing Then

                ' Binds the viewport to ViewBox and the shared background bitmap, sets a 20 by 20
                ' margin and sizes it to ViewBox's current client size.
                _Picture.Viewport.SetPictureControls(ViewBox, _BkBitmap)
                _Picture.Viewport.SetMargin(20, 20)
                _Picture.Viewport.Size(0, 0, ViewBox.Width, ViewBox.Height, False)
                _Picture.Viewport.Enabled = True

                AddHandler _Picture.Viewport.DoEdit, AddressOf Viewport_DoEdit

            End If
        End Set
    End Property

    ''' <summary>
    ''' 設定印表機物件
    ''' </summary>
    ''' <value>印表機物件</value>
    Public Property Printer() As Print_PHYSICAL
        Get
            Return _Printer
        End Get
        Set(value As Print_PHYSICAL)
            ' The printer's margins are captured at the time of assignment.
            _Printer = value
            _PrinterMargins = value.Margins
        End Set
    End Property

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Always True, so every command string is accepted.
    ''' </summary>
    Public Overridable Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Overridable Sub Execute(parameter As Object) Implements ICommand.Execute
        ' The trimmed parameter is matched case-sensitively to a toolbar button and that button's
        ' click is replayed; unknown strings do nothing.
        Select Case parameter.ToString.Trim
            Case "ZoomAll"
                ZoomAllToolStripButton.PerformClick()
            Case "ZoomPlus"
                ZoomPlusToolStripButton.PerformClick()
            Case "ZoomMinus"
                ZoomMinusToolStripButton.PerformClick()
            Case "Zoom"
                ZoomToolStripButton.PerformClick()
            Case "MeasureDistance"
                MeasureDistanceToolStripButton.PerformClick()
            Case "Copy"
                CopyToolStripButton.PerformClick()
            Case "PreView"
                PreViewToolStripButton.PerformClick()
            Case "Print"
                PrintToolStripButton.PerformClick()
            Case "DXF"
                DXFToolStripButton.PerformClick()
            Case "Font"
                FontToolStripButton.PerformClick()
            Case "FontBiggerSize"
                FontSizeUpToolStripButton.PerformClick()
            Case "FontDefaultSize"
                FontSizeDefaultToolStripButton.PerformClick()
            Case "FontLesserSize"
                FontSizeDownToolStripButton.PerformClick()
        End Select

    End Sub

    Protected Overridable Sub OnCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Base name suggested for DXF export; a derived form can override it.
    ''' </summary>
    Protected Overridable Function GetFileName() As String
        Return "Position"
    End Function

End Class
