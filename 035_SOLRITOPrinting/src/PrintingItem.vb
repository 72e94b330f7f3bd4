' Builds, previews, prints and renders to images the pages of results, parts lists and order lists
' through one shared PrintDocument. The constructor loads printer, margin, paper and zoom settings
' and wires the document's BeginPrint, PrintPage and EndPrint events. Preview, Print and PrintEMF
' set the subject, position and service container, then start the document, whose events do the
' drawing. OnBeginPrint creates the page-drawing subject and frame texts, OnPrintPage draws frame,
' side notation and subject page by page with m_pageFrame.Page as the shared page counter, and
' OnEndPrint resets that counter and releases the subject.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports SOLRITO.Contracts
Imports SOLRITO.Project
Imports SellaVia
Imports SellaVia.Contact
Imports SellaVia.Data
Imports SellaVia.WPF.Controlls.PrintPreviewDialog
Imports System.Linq
Imports SellaVia.Setting
Imports System.Drawing
Imports ASFrame.Extensions
Imports Microsoft.VisualBasic

Public Class PrintingItem
    Implements IPrintingItem
    ''' <summary>
    ''' One document reused by every preview, print and image run; its PrinterSettings also carry
    ''' MaximumPage from one run to the next.
    ''' </summary>
    Private m_printDocument As PrintDocument = New System.Drawing.Printing.PrintDocument
    Private m_printer As Print_PHYSICAL = New Print_PHYSICAL
    ''' <summary>
    ''' Frame shared with the page subjects; its Page property is the running page counter advanced
    ''' by the print-page handlers, and Init may replace it with the caller's frame.
    ''' </summary>
    Private m_pageFrame As PageFrame = New PageFrame
    Private m_pageSettings As PageSettings
    Private m_printSubject As IPrintingSubject = Nothing
    Private printingService As IPrintingService
    Private m_printSideNotation As IPrintSideNotation
    Private m_serviceContainer As Contracts.IApplicationService
    Private m_CalculationService As ICalculationService = Nothing

    ''' <summary>
    ''' Preview zoom as a factor, where 1 means 100 percent; it is persisted as a percentage.
    ''' </summary>
    Private m_PreviewZoom As Double = 1

    Public Sub New()
        Dim oService As IOptionsService = SOLRITO.Project.ApplicationServices.GetInstance().GetService(Of IOptionsService)()

        If (oService IsNot Nothing) Then

            ' The option is used only when it is non-empty and matches an installed printer name
            ' exactly; otherwise the system default printer stays selected.
            If oService.AlternativeDefaultPrinter IsNot Nothing AndAlso oService.AlternativeDefaultPrinter.Value IsNot Nothing AndAlso oService.AlternativeDefaultPrinter.Value.Length > 0 Then

                'set alternativ printer from options
                For Each sPrinterName As String In PrinterSettings.InstalledPrinters
                    If sPrinterName = oService.AlternativeDefaultPrinter.Value Then
                        m_printDocument.PrinterSettings.PrinterName = sPrinterName
                        Exit For
                    End If
                Next
            End If

        End If


        ' Margins come from settings, defaulting to 25, 10, 10 and 20 for left, right, top and
        ' bottom.
        m_printer.Margins.Left = Setting.GetValue("Margins", "Left", 25)
        m_printer.Margins.Right = Setting.GetValue("Margins", "Right", 10)
        m_printer.Margins.Top = Setting.GetValue("Margins", "Top", 10)
        m_printer.Margins.Bottom = Setting.GetValue("Margins", "Bottom", 20)

        ' Stored as a percentage, so a saved 150 gives a zoom factor of 1.5 and the default 100
        ' gives 1.
        m_PreviewZoom = Setting.GetValue(Of Double)("PrintPreView", "Zoom", 100) / 100

        ' PaperSize 
        Dim sPaperSize As String = Setting.GetValue(Of String)("Margins", "PaperSize", String.Empty)
        ' An empty setting keeps the printer's default paper; otherwise the first paper size whose
        ' name matches exactly, with case counted, is used, and no match also leaves the default.
        If sPaperSize.Length > 0 Then
            Dim oPaperSize As PaperSize
            For Each oPaperSize In m_printDocument.PrinterSettings.PaperSizes
                If oPaperSize.PaperName.Equals(sPaperSize) Then
                    m_printDocument.DefaultPageSettings.PaperSize = oPaperSize
                    Exit For
                End If
            Next
        End If

        ' These handlers drive every run: Print, Preview and GetPrintImages all end in document
        ' printing, which raises BeginPrint, then PrintPage until HasMorePages is False, then
        ' EndPrint.
        AddHandler m_printDocument.BeginPrint, AddressOf OnBeginPrint
        AddHandler m_printDocument.PrintPage, AddressOf OnPrintPage
        AddHandler m_printDocument.EndPrint, AddressOf OnEndPrint 'to reset PrintDocument immediatly after cancel PrintDialog

        ' Runs after the margins are loaded and the paper size chosen, so both are in place when
        ' the bounds are set.
        m_printer.SetMarginBounds(m_printDocument)

        m_pageFrame.Init(m_printer, New Font("Arial", 9))
        ' The resource name is the assembly's simple name plus ".Meldator logo.png", so an
        ' assembly named "A.B" gives "A.B.Meldator logo.png". Loading fails if the image is
        ' not embedded under that name.
        Dim stRessource As String = String.Format("{0}.Meldator logo.png", GetType(PrintingItem).Assembly.FullName.Split(","c)(0).Trim)
        m_pageFrame.LogoBitmap = New Bitmap(GetType(PrintingItem).Assembly.GetManifestResourceStream(stRessource))
        m_pageSettings = New PageSettings(m_printer, m_printDocument, m_pageFrame)

        m_printOption = New PrintOptions()
    End Sub

    Public Property ServiceContainer As Contracts.IApplicationService Implements IPrintingItem.ServiceContainer
        Get
            Return m_serviceContainer
        End Get
        Set(value As Contracts.IApplicationService)
            m_serviceContainer = value
        End Set
    End Property

    Public Property PrintOptions As Contracts.IPrintOption Implements Contracts.IPrintingItem.PrintOptions
        Get
            Return m_printOption
        End Get
        Set(value As Contracts.IPrintOption)
            m_printOption = value
        End Set
    End Property

    Private Property PrintAction() As EPrintSubject
    Private Property CurrentPosition() As IPosition
    Private Property PrintObjectText() As String

    ''' <summary>
    ''' Prepares the item for drawing through the public Print page handler instead of the
    ''' document's own events: it keeps the given frame and builds the subject for the requested
    ''' kind. ServiceContainer must be set beforehand, because the calculation service is read from
    ''' it. A subject value not listed below leaves m_printSubject as it was.
    ''' </summary>
    Public Sub Init(position As Contracts.IPosition, subject As EPrintSubject, options As Contracts.IPrintOption, pageFrame As PageFrame) Implements Contracts.IPrintingItem.Init
        Me.CurrentPosition = position
        m_pageFrame = pageFrame
        PrintObjectText = String.Empty
        PrintAction = subject

        m_pageFrame.WaterMarkVisible = False

        m_CalculationService = Me.ServiceContainer.GetService(Of Contracts.ICalculationService)()

        Select Case Me.PrintAction
            Case EPrintSubject.Results
                Me.PrintObjectText = position.Name
                m_printSubject = New PagePrintingResults(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer, options)
                m_pageFrame.WaterMarkText = My.Resources.Resources.NotSuccessful
                ' The "not successful" watermark appears only when the calculation status is not
                ' OK.
                m_pageFrame.WaterMarkVisible = Not m_CalculationService.Status.OK

            Case EPrintSubject.PartsList
                Me.PrintObjectText = My.Resources.PartsListRessource.PartsList
                m_printSubject = New PagePrintingPartList(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer)

            Case EPrintSubject.OrderList
                Me.PrintObjectText = My.Resources.OrderListRessource.OrderList
                m_printSubject = New PagePrintingOrderList(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer)

        End Select

        Me.m_pageFrame.AddInfo = ""
        ' prepare image path
        Dim stRessource As String = String.Format("{0}.Meldator logo.png", GetType(PrintingItem).Assembly.FullName.Split(","c)(0).Trim)
        m_pageFrame.LogoBitmap = New Bitmap(GetType(PrintingItem).Assembly.GetManifestResourceStream(stRessource))

        Me.m_pageFrame.ColorBlackWhite = Me.m_printSubject.ColorBlackWhite

    End Sub

    ''' <summary>
    ''' call printsubject Draw
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Implements Contracts.IPrintingItem.Print

        ' The subject draws the frame's running counter for the all-pages and some-pages ranges;
        ' any other range passes page 0.
        Dim iPage As Integer = 0
        Select Case e.PageSettings.PrinterSettings.PrintRange
            Case PrintRange.AllPages, PrintRange.SomePages
                iPage = Me.m_pageFrame.Page
        End Select
        Me.m_printSubject.Draw(e.Graphics, iPage)
        Me.m_pageFrame.OutTextWatermark(e.Graphics)

        ' Updated after each page from the subject's page count, so a later print dialog can offer
        ' a page range.
        Me.m_printDocument.PrinterSettings.MaximumPage = Me.m_printSubject.PageCount

        ' Some pages continue until the counter reaches ToPage; all pages continue while the
        ' counter is below the subject's page count. The counter is advanced only after this
        ' decision.
        Select Case e.PageSettings.PrinterSettings.PrintRange
            Case PrintRange.SomePages
                e.HasMorePages = iPage < e.PageSettings.PrinterSettings.ToPage
            Case PrintRange.AllPages
                e.HasMorePages = Me.m_pageFrame.Page < Me.m_printSubject.PageCount
        End Select
        Me.m_pageFrame.Page += 1
    End Sub


    ''' <summary>
    ''' call printsubject and open a Preview
    ''' </summary>
    Public Sub Preview(subject As EPrintSubject, position As Contracts.IPosition, applicationService As Contracts.IApplicationService) Implements Contracts.IPrintingItem.Preview
        m_CalculationService = applicationService.GetService(Of Contracts.ICalculationService)()

        Dim bOK As Boolean = False
        PrintAction = subject
        ' Only results ask for options first; parts and order lists go straight to the preview,
        ' and a cancelled options dialog shows nothing.
        Select Case Me.PrintAction
            Case EPrintSubject.Results
                bOK = Me.showOptionDialog(m_printOption, Nothing, True)
            Case EPrintSubject.PartsList
                bOK = True
            Case EPrintSubject.OrderList
                bOK = True
        End Select

        CurrentPosition = position
        Me.ServiceContainer = applicationService

        If (bOK) Then
            ' The counter restarts at 1; the preview dialog then runs the document, so the event
            ' handlers render its pages.
            Me.m_pageFrame.Page = 1
            Me.m_pageFrame.Data_Project = applicationService.GetService(Of IDataElementService)().Root.Project

            Dim printpreview As WPFPrintPreviewDialog = New WPFPrintPreviewDialog
            printpreview.Document = Me.m_printDocument

            printpreview.Zoom = m_PreviewZoom

            printpreview.ShowInTaskbar = False
            printpreview.Owner = System.Windows.Application.Current.MainWindow

            printpreview.ShowDialog()

            ' A zoom changed in the dialog is saved as a percentage, so 1.25 is stored as "125";
            ' differences up to 0.001 count as unchanged to ignore floating-point noise.
            If System.Math.Abs(m_PreviewZoom - printpreview.Zoom) > 0.001 Then
                m_PreviewZoom = printpreview.Zoom

                SellaVia.Setting.SetValue("PrintPreView", "Zoom", (m_PreviewZoom * 100).ToString)
            End If

        End If

    End Sub


    ''' <summary>
    ''' print with printdialog to printer
    ''' </summary>
    Public Sub Print(subject As EPrintSubject, position As Contracts.IPosition, applicationService As Contracts.IApplicationService) Implements Contracts.IPrintingItem.Print

        m_CalculationService = applicationService.GetService(Of Contracts.ICalculationService)()


        PrintAction = subject
        CurrentPosition = position

        Me.ServiceContainer = applicationService

        'options dialog based on print action type
        Dim res As Boolean = showOptionDialog(m_printOption, m_printDocument, isPreview:=False)

        ' Cancelling the options dialog ends here with nothing printed.
        If (res) Then
            Dim myPrintDialog As New PrintDialog
            ' Assigning the document makes the dialog's PrinterSettings the document's own, so the
            ' page limits set below and the range the user picks are what the print handlers read.
            myPrintDialog.Document = Me.m_printDocument
            Me.m_pageFrame.Page = 1

            Me.m_pageFrame.Data_Project = applicationService.GetService(Of IDataElementService)().Root.Project

            myPrintDialog.PrinterSettings.MinimumPage = 1
            myPrintDialog.PrinterSettings.FromPage = myPrintDialog.PrinterSettings.MinimumPage
            ' MaximumPage is whatever the last run over this document left, since OnPrintPage sets
            ' it to the subject's page count; before any run it holds the PrinterSettings default.
            myPrintDialog.PrinterSettings.ToPage = myPrintDialog.PrinterSettings.MaximumPage

            ' A page range can be picked only when more than one page is known, for example after
            ' a three-page preview.
            If myPrintDialog.PrinterSettings.MaximumPage > myPrintDialog.PrinterSettings.MinimumPage Then myPrintDialog.AllowSomePages = True


            If myPrintDialog.ShowDialog() = DialogResult.OK Then
                If (myPrintDialog.AllowSomePages) Then
                    ' Starts the counter at the chosen first page when a range was allowed;
                    ' OnBeginPrint sets it again when the range is SomePages.
                    Me.m_pageFrame.Page = myPrintDialog.PrinterSettings.FromPage
                End If

                Try
                    ' Print errors are shown to the user in a message box instead of being passed
                    ' on.
                    m_printDocument.Print()
                Catch exception As Exception
                    MessageBox.Show(exception.Message, "Exception",
                             MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                ' The range is put back to the full span so the next dialog opens on all pages.
                myPrintDialog.PrinterSettings.FromPage = myPrintDialog.PrinterSettings.MinimumPage
                myPrintDialog.PrinterSettings.ToPage = myPrintDialog.PrinterSettings.MaximumPage

            End If
        End If
    End Sub
    Public Sub ShowPageSettingDialog() Implements Contracts.IPrintingItem.ShowPageSettingDialog
        Me.m_pageSettings.ShowDialog()
    End Sub
    ''' <summary>
    ''' Renders the pages to images without any dialog, using the current options, and returns them
    ''' in page order. The subject, position and service container are set here because OnBeginPrint
    ''' reads them when GetPrintImages starts the run.
    ''' </summary>
    Public Function PrintEMF(subject As EPrintSubject, position As Contracts.IPosition, applicationService As Contracts.IApplicationService) As IList(Of Drawing.Image) Implements Contracts.IPrintingItem.PrintEMF
        Me.ServiceContainer = applicationService

        m_CalculationService = applicationService.GetService(Of Contracts.ICalculationService)()
        Dim oService As SOLRITO.Contracts.ImbAECService = applicationService.GetService(Of Contracts.ImbAECService)()

        CurrentPosition = position
        PrintObjectText = String.Empty
        PrintAction = subject


        Me.m_pageFrame.Data_Project = applicationService.GetService(Of IDataElementService)().Root.Project

        Me.PrintObjectText = position.Name

        ' set landscape for MB
        If HdbData.StartProgramMode = EnumDictionary.ProgramMode.MB Or
            HdbData.StartProgramMode = EnumDictionary.ProgramMode.MBenf Then

            ' In the MB program modes the output always includes results, graphic and input and
            ' uses fixed margins instead of the saved ones; these margins stay on m_printer for
            ' later runs of this item.
            m_printOption.CalculationResults = True
            m_printOption.Graphic = True
            m_printOption.Input = True

            m_printer.Margins.Left = 25
            '3mm tollerance for decimal difference between mb/mbenf
            m_printer.Margins.Right = 5

            'setting 5, cuase mbBox pdf printer did not stop at the margin of the sheet
            m_printer.Margins.Top = 5
            m_printer.Margins.Bottom = 5

            For Each sPrinterName As String In PrinterSettings.InstalledPrinters
                ' The first installed printer whose name contains "mb-", "Mbfx" and the service
                ' version becomes the target; if none matches, the current printer stays.
                If sPrinterName.Contains("mb-") AndAlso sPrinterName.Contains("Mbfx") AndAlso sPrinterName.Contains(oService.Version) Then
                    'workaround to de/activate landscape
                    m_printDocument.PrinterSettings.PrinterName = sPrinterName
                    Exit For
                End If
            Next
        End If

        ' Bounds are recomputed after the margin and printer changes, and the frame re-initialised
        ' with the printer, before rendering starts at page 1.
        m_printer.SetDefaultMarginBounds(m_printDocument)

        m_pageFrame.Init(m_printer)

        Me.m_pageFrame.Page = 1

        Return GetPrintImages()
    End Function

    ''' <summary>
    ''' Runs at the start of every preview, print or image run and rebuilds the page subject from
    ''' the current action, position and options, since OnEndPrint drops the previous one.
    ''' </summary>
    Private Sub OnBeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs)


        PrintObjectText = String.Empty
        Me.m_pageFrame.WaterMarkVisible = False
        Select Case Me.PrintAction
            Case EPrintSubject.Results
                PrintObjectText = CurrentPosition.Name
                m_printSubject = New PagePrintingResults(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer, m_printOption)

                m_pageFrame.WaterMarkText = My.Resources.Resources.NotSuccessful
                Me.m_pageFrame.WaterMarkVisible = Not m_CalculationService.Status.OK

            Case EPrintSubject.PartsList
                Me.PrintObjectText = My.Resources.PartsListRessource.PartsList
                m_printSubject = New PagePrintingPartList(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer)

            Case EPrintSubject.OrderList
                Me.PrintObjectText = My.Resources.OrderListRessource.OrderList
                m_printSubject = New PagePrintingOrderList(Me.m_printer, Me.m_pageFrame, Me.ServiceContainer)

        End Select

        m_pageFrame.AddInfo = ""

        m_pageFrame.ColorBlackWhite = m_printSubject.ColorBlackWhite

        m_printDocument.DocumentName = "HDB"
        ' Reset before the first page; OnPrintPage replaces it with the subject's page count after
        ' each page is drawn.
        m_printDocument.PrinterSettings.MaximumPage = 1

        If (m_printDocument.PrinterSettings.PrintRange = PrintRange.SomePages) Then
            ' With a page range the counter starts at FromPage but never below 1, so FromPage 0
            ' starts at page 1.
            m_pageFrame.Page = System.Math.Max(1, (m_printDocument.PrinterSettings.FromPage))
        End If

        ' Side notation and date are read from the options on each run, so changes made in the
        ' options dialog take effect.
        m_printSideNotation = Me.PrintOptions.PrintSideNotation

        m_pageFrame.Date = Me.PrintOptions.Date

        SetAddressText()

    End Sub

    ''' <summary>
    ''' Builds the header label for a results page: the selected element's ancestor path, plus the
    ''' component name when a component is selected, then " - " and the position name. With no data
    ''' service, structure or selection the result is empty. Labels over 28 characters are shortened
    ''' from the left so their end stays visible.
    ''' </summary>
    Private Function GetComponentAndPositionNames(g As Graphics, position As SOLRITO.Project.HDBPosition) As String
        Dim positionString As String = String.Empty


        Dim dataService As Contracts.IDataElementService = Me.m_serviceContainer.GetService(Of Contracts.IDataElementService)()
        Dim oStructure As StructureData = dataService?.Root

        If Not oStructure Is Nothing AndAlso Not oStructure.SelectedElement Is Nothing Then


            If TypeOf (oStructure.SelectedElement) Is StructurePosition Then
                positionString = GetParentName(DirectCast(oStructure.SelectedElement, StructureElement)?.Parent)
            ElseIf TypeOf (oStructure.SelectedElement) Is StructureComponent Then
                Dim parentPath As String = GetParentName(DirectCast(oStructure.SelectedElement, StructureElement)?.Parent)

                ' Example: component "C" under parents "A" and "B" gives "A.B\C", and position
                ' "P1" then makes the label "A.B\C - P1".
                If parentPath.Length > 0 Then
                    positionString = String.Format("{0}\{1}", parentPath, DirectCast(oStructure.SelectedElement, DataElement).Text)
                Else
                    positionString = String.Format("{0}", DirectCast(oStructure.SelectedElement, DataElement).Text)
                End If
            End If

            ' An empty path, as from a top-level element without text, leaves just the position
            ' name.
            If String.IsNullOrEmpty(positionString) Then
                positionString = position.Name
            Else
                positionString = String.Format("{0} - {1}", positionString, position.Name)
            End If


            Dim iMaxLength As Integer = 28

            If positionString.Length > iMaxLength Then
                ' Without a Graphics the last 28 characters are kept behind "...", so a
                ' 30-character label becomes 31 characters long.
                If g Is Nothing Then
                    positionString = "..." & positionString.Substring((positionString.Length - iMaxLength))
                Else
                    ' Measuring is done in millimetres; the changed PageUnit and PageScale stay on
                    ' g for the drawing that follows in OnPrintPage.
                    g.PageUnit = GraphicsUnit.Millimeter
                    g.PageScale = 1

                    ' When wider than 65 mm, the kept tail grows one character at a time until
                    ' "..." plus the tail is too wide, and the last tail that still fitted is
                    ' used.
                    If g.MeasureString(positionString, m_pageFrame.Font).Width > 65 Then

                        For iTry As Integer = 1 To positionString.Length
                            If g.MeasureString("..." & positionString.Substring(positionString.Length - iTry), m_pageFrame.Font).Width > 65 Then
                                positionString = "..." & positionString.Substring((positionString.Length - iTry + 1))
                                Exit For
                            End If
                        Next

                    End If
                End If
            End If
        End If

            Return positionString

    End Function

    ''' <summary>
    ''' Returns the dotted path from the top ancestor down to parent, recursing upward while the
    ''' next parent exists and has text; B under A under an element with empty text gives "A.B".
    ''' parent must not be Nothing, because its Text is read first.
    ''' </summary>
    Private Function GetParentName(parent As StructureComponent) As String
        Dim parentName As String = DirectCast(parent, DataElement).Text

        If Not DirectCast(parent, StructureElement)?.Parent Is Nothing AndAlso DirectCast(DirectCast(parent, StructureElement).Parent, DataElement).Text.Length > 0 Then
            parentName = String.Format("{0}.{1}", GetParentName(DirectCast(parent, StructureElement).Parent), parentName)
        End If

        Return parentName

    End Function

    ''' <summary>
    ''' Draws one page: the frame with side notation and header label, then the subject's page and
    ''' the watermark, and decides whether another page follows.
    ''' </summary>
    Private Sub OnPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim iPage As Integer = 0

        Select Case e.PageSettings.PrinterSettings.PrintRange
            Case PrintRange.AllPages, PrintRange.SomePages
                iPage = Me.m_pageFrame.Page
        End Select

        If Me.PrintAction = EPrintSubject.Results Then
            ' Results rebuild the label on every page, because its shortening measures with that
            ' page's Graphics.
            Me.PrintObjectText = GetComponentAndPositionNames(e.Graphics, Me.CurrentPosition)
        End If

        ' The label is prefix, separator, number, separator, suffix, where each separator appears
        ' only beside a non-empty prefix or suffix and the number is SideStartNumber + page - 1;
        ' prefix "A", separator "-", start 5 and an empty suffix give "A-6" on page 2.
        If m_printSideNotation.Enabled Then
            Me.m_pageFrame.Draw(e.Graphics, String.Format("{0}{3}{1}{4}{2}", m_printSideNotation.SidePreFix, m_printSideNotation.SideStartNumber + iPage - 1, m_printSideNotation.SideSuffix, IIf(m_printSideNotation.SidePreFix.Length > 0, m_printSideNotation.Separator, String.Empty), IIf(m_printSideNotation.SideSuffix.Length > 0, m_printSideNotation.Separator, String.Empty)), PrintObjectText)
        Else
            Me.m_pageFrame.Draw(e.Graphics, String.Empty, PrintObjectText)
        End If

        ' draw results
        Me.m_printSubject.Draw(e.Graphics, iPage)
        Me.m_pageFrame.OutTextWatermark(e.Graphics)


        ' out results

        Me.m_printDocument.PrinterSettings.MaximumPage = Me.m_printSubject.PageCount

        ' Some pages stop once the counter reaches ToPage; all pages continue while the counter is
        ' below MaximumPage, just set to the page count, so with 3 pages, pages 1 and 2 report
        ' more and page 3 ends the run.
        Select Case e.PageSettings.PrinterSettings.PrintRange
            Case PrintRange.SomePages
                e.HasMorePages = iPage < e.PageSettings.PrinterSettings.ToPage
            Case PrintRange.AllPages
                e.HasMorePages = Me.m_pageFrame.Page < e.PageSettings.PrinterSettings.MaximumPage
        End Select

        ' Advanced after the test, so the next PrintPage call draws the following page.
        Me.m_pageFrame.Page += 1
    End Sub

    ''' <summary>
    ''' Leaves the item ready for the next run: the counter is back at 1 and there is no subject
    ''' until OnBeginPrint creates one.
    ''' </summary>
    Private Sub OnEndPrint(ByVal sender As Object, ByVal e As PrintEventArgs)
        Me.m_pageFrame.Page = 1
        Me.m_printSubject = Nothing

    End Sub

    Private m_printOption As Contracts.IPrintOption

    ''' <summary>
    ''' Shows the results options dialog and returns True only on OK. options is overwritten with
    ''' the dialog's PrintOptions whether or not the user confirmed.
    ''' </summary>
    Private Function showOptionDialog(ByRef options As Contracts.IPrintOption, printDocument As PrintDocument, isPreview As Boolean) As Boolean
        Dim bOK As Boolean = False

        Using dlg As ResultsPrintOptions = New ResultsPrintOptions(options, isPreview)
            ' Preview passes Nothing here; Print passes the shared document.
            dlg.PrintDocument = printDocument
            bOK = dlg.ShowDialog() = DialogResult.OK

            options = dlg.PrintOptions
        End Using

        Return bOK
    End Function

    ''' <summary>
    ''' Picks the address printed on the frame by the country ID in the options; if no country
    ''' matches, the "DE" entry is used, and if that is missing too the text is empty.
    ''' </summary>
    Private Sub SetAddressText()
        Dim allCountrys As List(Of IContactData) = DalnonoContact.CountryContacts.Countries

        Dim selCountry As IContactData = allCountrys.Where(Function(n) n.CountryID = Me.m_printOption.Address).FirstOrDefault

        If selCountry Is Nothing Then
            selCountry = allCountrys.Where(Function(n) n.CountryID = "DE").FirstOrDefault

            Me.m_pageFrame.TextDALNONO_LANLADEX = If(selCountry IsNot Nothing, selCountry.Address, String.Empty).ToString
        Else
            Me.m_pageFrame.TextDALNONO_LANLADEX = selCountry.Address
        End If

    End Sub

    ''' <summary>
    ''' Runs the document through a PreviewPrintController, so the same event handlers render into
    ''' page images instead of a printer, collects one image per page in order, and then restores
    ''' the previous controller so later Print calls reach the printer again.
    ''' </summary>
    Public Function GetPrintImages() As IList(Of Drawing.Image)
        Dim images As List(Of Drawing.Image) = New List(Of Drawing.Image)()

        ' save the current printcontroller
        Dim oldControl As PrintController = Me.m_printDocument.PrintController

        ' create a previewprint controller
        Dim myPreviewPrintController As New PreviewPrintController()

        ' assign the previewprintcontroller to the document
        Me.m_printDocument.PrintController = myPreviewPrintController

        ' now call the print method
        Me.m_printDocument.Print()

        ' retrieve the pageinfos
        Dim pageInfos As PreviewPageInfo() = myPreviewPrintController.GetPreviewPageInfo()
        ' A run that renders no pages gives an empty list.
        For i As Integer = 0 To pageInfos.GetUpperBound(0)
            images.Add(pageInfos(i).Image)
        Next

        ' restore the old printcontroller
        Me.m_printDocument.PrintController = oldControl

        Return images
    End Function


End Class
