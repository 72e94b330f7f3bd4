Imports System.Drawing.Printing

''' <summary>
''' Asks for the print scale, paper, orientation and black-and-white print before a preview or
''' print of a picture. The scale proposed is the smallest whole one at which the view fits the
''' page; OK sets it on the viewport and keeps the paper name in the settings.
''' </summary>
Friend Class frmPrintScale
    Inherits Form

    ''' <summary>
    ''' The scale is entered as the n of 1 : n, a whole number from 1 to 1000000; PageChanged writes
    ''' its proposal here and Display hands the final value to the viewport.
    ''' </summary>
    Private ReadOnly _ScaleEdit As New NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .Location = New Point(110, 12), .Width = 100}
    Private ReadOnly _PaperCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 42), .Width = 180}
    Private ReadOnly _LandscapeCheck As New CheckBox With {.Text = "Landscape", .Location = New Point(110, 72), .AutoSize = True}
    Private ReadOnly _BlackWhiteCheck As New CheckBox With {.Text = "Black and white", .Location = New Point(110, 98), .AutoSize = True}
    ''' <summary>
    ''' Display sets both fields before it fills the paper list, so the handlers the fill sets off
    ''' already see the printer.
    ''' </summary>
    Private _Picture As vp_Picture
    Private _Printer As Print_PHYSICAL

    Public Sub New(preViewOrPrint As PrintOrPreView)
        ' The title is reused as the OK button's caption, which gives "Print" or "Print preview".
        Text = If(preViewOrPrint = PrintOrPreView.Print, "Print", "Print preview")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(310, 170)
        Dim okButton As New Button With {.Text = Text, .DialogResult = DialogResult.OK, .Location = New Point(110, 130)}
        Dim cancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(200, 130)}
        ' With these two buttons, Enter confirms and Escape cancels; each button's DialogResult
        ' closes the dialog.
        AcceptButton = okButton
        Me.CancelButton = cancelButton
        Controls.AddRange({New Label With {.Text = "Scale 1 :", .Location = New Point(12, 14), .AutoSize = True},
                           New Label With {.Text = "Paper", .Location = New Point(12, 45), .AutoSize = True},
                           _ScaleEdit, _PaperCombo, _LandscapeCheck, _BlackWhiteCheck, okButton, cancelButton})
        ' These handlers are wired before any printer is known, which is why PageChanged returns
        ' early while _Printer is Nothing.
        AddHandler _PaperCombo.SelectedIndexChanged, AddressOf PageChanged
        AddHandler _LandscapeCheck.CheckedChanged, AddressOf PageChanged
    End Sub

    Public Function Display(picture As vp_Picture, printer As Print_PHYSICAL) As DialogResult
        _Picture = picture
        _Printer = printer
        ' These are the document's own default settings: PageChanged writes paper and orientation
        ' into them as the user changes them, not only on OK.
        Dim page As PageSettings = printer.PrintDocument.DefaultPageSettings
        Try
            ' Reading the paper sizes raises InvalidPrinterException when no printer is installed,
            ' which leaves the list empty or only partly filled.
            For Each size As PaperSize In printer.PrintDocument.PrinterSettings.PaperSizes
                _PaperCombo.Items.Add(size.PaperName)
            Next
            ' If the current paper name is not in the list, nothing is selected, and PageChanged
            ' then leaves the paper as it is.
            _PaperCombo.SelectedItem = page.PaperSize.PaperName
            _LandscapeCheck.Checked = page.Landscape
        Catch ex As InvalidPrinterException
            ' Without a printer the page keeps its default (A4 portrait).
        End Try
        _BlackWhiteCheck.Checked = picture.Viewport.ColorBlackWhite
        ' This call proposes a scale even when the fill above changed no selection, for example
        ' after the exception.
        PageChanged(Me, EventArgs.Empty)

        Dim result As DialogResult = ShowDialog()
        If result = DialogResult.OK Then
            picture.Viewport.PrintScale = CSng(_ScaleEdit.Value)
            picture.Viewport.ColorBlackWhite = _BlackWhiteCheck.Checked
            ' Only the paper name is stored in the settings; orientation and black-and-white are
            ' not.
            If _PaperCombo.SelectedItem IsNot Nothing Then Setting.SetValue("Margins", "PaperSize", CStr(_PaperCombo.SelectedItem))
        End If
        Return result
    End Function

    ''' <summary>Takes paper and orientation into the document and proposes the scale that fits.</summary>
    Private Sub PageChanged(sender As Object, e As EventArgs)
        If _Printer Is Nothing Then Return
        Dim page As PageSettings = _Printer.PrintDocument.DefaultPageSettings
        Try
            For Each size As PaperSize In _Printer.PrintDocument.PrinterSettings.PaperSizes
                ' With nothing selected, Equals finds no match and the paper stays unchanged; if
                ' two sizes share a name, the last one is taken.
                If size.PaperName.Equals(_PaperCombo.SelectedItem) Then page.PaperSize = size
            Next
            page.Landscape = _LandscapeCheck.Checked
        Catch ex As InvalidPrinterException
        End Try
        ' The margins are recomputed from the updated page before GetPrintScale_PageFrame reads
        ' the printer, so the proposal fits the paper just chosen.
        _Printer.SetMarginBounds(_Printer.PrintDocument)
        ' A proposal above the maximum is cut down to it: a computed 2500000 becomes 1 : 1000000.
        _ScaleEdit.Value = CDec(System.Math.Min(_ScaleEdit.Maximum, _Picture.Viewport.GetPrintScale_PageFrame(_Printer)))
    End Sub

End Class
