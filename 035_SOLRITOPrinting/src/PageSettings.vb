Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports SellaVia

''' <summary>
''' The page setup of the printouts: shows the page setup dialog for the document's paper and the
''' printer's margins (millimetres), then keeps them: margins and paper name go to the settings,
''' the printer takes the new margin bounds and the page frame is laid out again.
''' </summary>
Public Class PageSettings

    ''' <summary>
    ''' Margins counts hundredths of an inch: 100 / 25.4 ≈ 3.937 per millimetre.
    ''' </summary>
    Private Const HundredthInchPerMm As Double = 100 / 25.4

    ''' <summary>
    ''' The printer, document and frame are the caller's objects; on OK this class changes them in
    ''' place.
    ''' </summary>
    Private ReadOnly m_printer As Print_PHYSICAL
    Private ReadOnly m_document As PrintDocument
    Private ReadOnly m_frame As PageFrame

    Public Sub New(printer As Print_PHYSICAL, document As PrintDocument, frame As PageFrame)
        m_printer = printer
        m_document = document
        m_frame = frame
    End Sub

    Public Function ShowDialog() As DialogResult
        ' The dialog edits a clone, so Cancel leaves the document's default settings untouched. On
        ' OK only the paper size and orientation are copied back.
        Dim page = CType(m_document.DefaultPageSettings.Clone(), System.Drawing.Printing.PageSettings)
        ' The printer keeps whole millimetres; 10 mm becomes Round(39.37) = 39 hundredths of an
        ' inch.
        page.Margins = New Margins(ToHundredthInch(m_printer.Margins.Left), ToHundredthInch(m_printer.Margins.Right), ToHundredthInch(m_printer.Margins.Top), ToHundredthInch(m_printer.Margins.Bottom))

        Using dialog As New PageSetupDialog With {.Document = m_document, .PageSettings = page, .EnableMetric = True}
            Dim result = dialog.ShowDialog()
            If result = DialogResult.OK Then
                ' The round trip keeps whole-millimetre values: 39 becomes Round(9.906) = 10 mm
                ' again.
                m_printer.Margins.Left = ToMm(page.Margins.Left)
                m_printer.Margins.Right = ToMm(page.Margins.Right)
                m_printer.Margins.Top = ToMm(page.Margins.Top)
                m_printer.Margins.Bottom = ToMm(page.Margins.Bottom)
                m_document.DefaultPageSettings.PaperSize = page.PaperSize
                m_document.DefaultPageSettings.Landscape = page.Landscape

                ' The values are stored as strings under the "Margins" section, and the paper is
                ' stored by its name, not its size.
                Setting.SetValue("Margins", "Left", m_printer.Margins.Left.ToString())
                Setting.SetValue("Margins", "Right", m_printer.Margins.Right.ToString())
                Setting.SetValue("Margins", "Top", m_printer.Margins.Top.ToString())
                Setting.SetValue("Margins", "Bottom", m_printer.Margins.Bottom.ToString())
                Setting.SetValue("Margins", "PaperSize", page.PaperSize.PaperName)

                ' These two calls run only after the printer margins and the document paper are
                ' updated. The frame is initialised again with its current font.
                m_printer.SetMarginBounds(m_document)
                m_frame.Init(m_printer, m_frame.Font)
            End If
            ' The result is returned for every outcome; only OK changes anything.
            Return result
        End Using
    End Function

    Private Shared Function ToHundredthInch(mm As Integer) As Integer
        ' Math.Round rounds midpoints to the even number, so 2.5 becomes 2 and 3.5 becomes 4.
        Return CInt(System.Math.Round(mm * HundredthInchPerMm))
    End Function

    Private Shared Function ToMm(hundredthInch As Integer) As Integer
        Return CInt(System.Math.Round(hundredthInch / HundredthInchPerMm))
    End Function

End Class
