Imports System.Drawing.Printing
Imports System.Linq
Imports System.Windows.Forms
Imports SOLRITO.Contracts
Imports SellaVia.Contact

''' <summary>
''' The options dialog shown before the results are printed or previewed: long or short printing,
''' the sections of a long printing, fax and black-and-white output, page numbering, date and the
''' address of the footer. It edits a copy of the options given; PrintOptions returns that copy,
''' changed only when the dialog was closed with OK.
''' </summary>
Public Class ResultsPrintOptions
    Inherits Form

    ''' <summary>
    ''' All reads and writes of the dialog go through this clone, never through the options passed
    ''' to the constructor.
    ''' </summary>
    Private ReadOnly m_options As IPrintOption
    ''' <summary>
    ''' Both radio buttons sit in the same panel, so checking one unchecks the other; only m_long is
    ''' read back on close.
    ''' </summary>
    Private ReadOnly m_long As New RadioButton With {.Text = "Long printing", .AutoSize = True}
    Private ReadOnly m_short As New RadioButton With {.Text = "Short printing", .AutoSize = True}
    Private ReadOnly m_input As New CheckBox With {.Text = "Input", .AutoSize = True}
    Private ReadOnly m_results As New CheckBox With {.Text = "Calculation results", .AutoSize = True}
    Private ReadOnly m_graphic As New CheckBox With {.Text = "Graphic", .AutoSize = True}
    Private ReadOnly m_fax As New CheckBox With {.Text = "Optimized for fax", .AutoSize = True}
    Private ReadOnly m_blackWhite As New CheckBox With {.Text = "Black and white", .AutoSize = True}
    Private ReadOnly m_numbering As New CheckBox With {.Text = "Page numbering", .AutoSize = True}
    Private ReadOnly m_prefix As New TextBox With {.Width = 60}
    ''' <summary>
    ''' The start number is limited to 0 to 100000 by the control itself.
    ''' </summary>
    Private ReadOnly m_start As New NumericUpDown With {.Minimum = 0, .Maximum = 100000, .Width = 60}
    Private ReadOnly m_suffix As New TextBox With {.Width = 60}
    Private ReadOnly m_separator As New TextBox With {.Width = 30}
    Private ReadOnly m_date As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    ''' <summary>
    ''' DropDownList allows only the listed country IDs, with no typed text.
    ''' </summary>
    Private ReadOnly m_address As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}

    Public Sub New(options As IPrintOption, isPreview As Boolean)
        m_options = CType(options.Clone(), IPrintOption)

        ' The title is "Preview" or "Print" here; the PrintDocument setter appends the printer
        ' name later.
        Text = If(isPreview, "Preview", "Print")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink

        ' A button with a DialogResult closes the form with that result. AcceptButton and
        ' CancelButton tie Enter and Escape to the two buttons.
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AcceptButton = ok
        CancelButton = cancel

        Dim layout As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(8)}
        ' The array order is the top-down order on screen. The last row holds OK and Cancel side
        ' by side, without labels.
        layout.Controls.AddRange(New Control() {m_long, m_short, m_input, m_results, m_graphic, m_fax, m_blackWhite, m_numbering,
                                 Row("Prefix", m_prefix, "Start", m_start), Row("Suffix", m_suffix, "Separator", m_separator),
                                 Row("Date", m_date, "Address", m_address), Row(Nothing, ok, Nothing, cancel)})
        Controls.Add(layout)

        ' The items are added before SelectedItem is set further down, so the stored address can
        ' be matched against them.
        m_address.Items.AddRange(DalnonoContact.CountryContacts.Countries.Select(Function(c) CObj(c.CountryID)).ToArray())
        m_long.Checked = m_options.LongPrinting
        ' Short printing is only the inverse of LongPrinting and is not stored on its own.
        m_short.Checked = Not m_options.LongPrinting
        m_input.Checked = m_options.Input
        m_results.Checked = m_options.CalculationResults
        m_graphic.Checked = m_options.Graphic
        m_fax.Checked = m_options.OptimizedForFax
        m_blackWhite.Checked = m_options.ColorBlackWhite
        m_numbering.Checked = m_options.PrintSideNotation.Enabled
        m_prefix.Text = m_options.PrintSideNotation.SidePreFix
        ' A negative stored start number becomes 0, because setting Value below Minimum throws.
        m_start.Value = Math.Max(m_start.Minimum, m_options.PrintSideNotation.SideStartNumber)
        m_suffix.Text = m_options.PrintSideNotation.SideSuffix
        m_separator.Text = m_options.PrintSideNotation.Separator
        m_date.Value = m_options.Date
        ' SelectedItem matches the stored address by equality against the country IDs.
        m_address.SelectedItem = m_options.Address
    End Sub

    ''' <summary>
    ''' The document to be printed; the dialog names its printer in the title.
    ''' </summary>
    Public Property PrintDocument As PrintDocument
        Get
            ' The backing field m_document is declared below the property.
            Return m_document
        End Get
        Set(value As PrintDocument)
            m_document = value
            ' The printer name is appended to the current title, so a second assignment adds a
            ' second name.
            If value IsNot Nothing Then Text = $"{Text} - {value.PrinterSettings.PrinterName}"
        End Set
    End Property
    Private m_document As PrintDocument

    Public ReadOnly Property PrintOptions As IPrintOption
        Get
            ' This returns the copy whatever the result, so the caller checks DialogResult to know
            ' whether it was edited.
            Return m_options
        End Get
    End Property

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Values are written back only for OK. Cancel, Escape or the close box leave the clone as
        ' it was loaded.
        If DialogResult = DialogResult.OK Then
            m_options.LongPrinting = m_long.Checked
            m_options.Input = m_input.Checked
            m_options.CalculationResults = m_results.Checked
            m_options.Graphic = m_graphic.Checked
            m_options.OptimizedForFax = m_fax.Checked
            m_options.ColorBlackWhite = m_blackWhite.Checked
            m_options.PrintSideNotation.Enabled = m_numbering.Checked
            m_options.PrintSideNotation.SidePreFix = m_prefix.Text
            ' Value is Decimal; the control's range keeps the CInt conversion within 0 to 100000.
            m_options.PrintSideNotation.SideStartNumber = CInt(m_start.Value)
            m_options.PrintSideNotation.SideSuffix = m_suffix.Text
            m_options.PrintSideNotation.Separator = m_separator.Text
            ' .Date drops the time of day that the picker may carry.
            m_options.Date = m_date.Value.Date
            ' With no country selected, the previous address is kept.
            If m_address.SelectedItem IsNot Nothing Then m_options.Address = CStr(m_address.SelectedItem)
        End If
        ' The base call raises FormClosed after the options are written, so its handlers see the
        ' new values.
        MyBase.OnFormClosed(e)
    End Sub

    Private Shared Function Row(label1 As String, control1 As Control, label2 As String, control2 As Control) As Control
        ' WrapContents False keeps each label on the same line as its control. A Nothing label is
        ' skipped.
        Dim panel As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
        If label1 IsNot Nothing Then panel.Controls.Add(New Label With {.Text = label1, .AutoSize = True})
        panel.Controls.Add(control1)
        If label2 IsNot Nothing Then panel.Controls.Add(New Label With {.Text = label2, .AutoSize = True})
        panel.Controls.Add(control2)
        Return panel
    End Function

End Class
