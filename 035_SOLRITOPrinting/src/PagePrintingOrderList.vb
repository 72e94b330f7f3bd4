' Prints an order list: a large title, a block of list, company and delivery data, then a table of
' positions with count, marking and accessory rows. When any element's design code mentions SIA
' 262, it also prints a strip of three embedded pictures at the page bottom. The constructor reads
' the address data and elements from the order-list service and sets the SIA flag once. Draw then
' walks the elements with m_elementIndex, calling DrawAddressData and DrawPositionsTableHeader
' first and repeating the table header after each page break. printImage loads its pictures
' through getImageStream from resources embedded in this assembly.
Imports System.Collections.Generic

Imports SOLRITO.Contracts
Imports SOLRITO.Results
Imports SellaVia
Imports SellaVia.Measurement
Imports ASFrame.Extensions

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Reflection


''' <summary>
''' Class for describing kind pf orderlist print.
''' </summary>
Friend Class PagePrintingOrderList : Inherits APrintingSubject

    ''' <summary>
    ''' Data for Printing
    ''' </summary>
    Private AddressData As IOrderListAddressData

    ''' <summary>
    ''' The list order is the print order; consecutive elements with the same Position are grouped
    ''' under one position label.
    ''' </summary>
    Private Elements As IList(Of IOrderListElement)

    ' Indicator, if a SIA image is in the list and should be printed
    Private m_listContainsSIA As Boolean = False
    ' markers the actual position for the orderlist element array.
    Private m_elementIndex As Integer = 0

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PagePrintingOrderList"/> class.
    ''' </summary>
    ''' <param name="printer">The printer.</param>
    ''' <param name="pageFrame">The page frame.</param>
    ''' <param name="serviceContainer">The service container.</param>
    Public Sub New(printer As Print_PHYSICAL, pageFrame As PageFrame, serviceContainer As IApplicationService)

        MyBase.New(printer, pageFrame, serviceContainer)
        Dim service = serviceContainer.GetService(Of IOrderListService)
        AddressData = service.AddressData
        Elements = service.Elements

        Dim e As IEnumerator(Of IOrderListElement)
        'Auf Vorhandensein der SIA Bilder überprüfen
        If Not Elements Is Nothing Then
            Try
                e = Elements.GetEnumerator()
                While (e.MoveNext())
                    ' The flag becomes True once any element's DesignCode contains "SIA 262" and
                    ' never resets, so one matching element is enough to make Draw close pages
                    ' early and print the images.
                    m_listContainsSIA = e.Current.DesignCode.Contains("SIA 262") OrElse m_listContainsSIA
                End While
            Finally
                ' The enumerator is disposed even when reading DesignCode throws.
                If e IsNot Nothing Then e.Dispose()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Draws the specified drawing context.
    ''' </summary>
    ''' <param name="g">The drawing context.</param>
    ''' <param name="Page">The page.</param>
    Friend Overrides Sub Draw(ByVal g As Graphics, ByVal Page As Integer)

        With PageFrame

            ' The element walk restarts from the first element on each call, so the whole layout,
            ' including its page breaks, is replayed for whichever Page is requested.
            m_elementIndex = 0
            Dim actualPosition As String = String.Empty
            Dim first As Boolean = True
            Dim accessoryTabs() As Single = {30, 45, 115}
            ' Total height kept for the picture block at the page bottom; printImage takes two
            ' text rows of it for the caption.
            Dim heightImage As Double = 30
            Dim imagePrinting As Boolean = False

            'Breite für alle Elemente in Prozent ermitteln.
            Dim widthFactor = (.ClientBound.Width / 158)
            ' Tab positions are given for a client width of 158 and scaled to the real width: with
            ' a client width of 316, {30, 45, 115} becomes {60, 90, 230}.
            For i = 0 To accessoryTabs.Length - 1
                accessoryTabs(i) *= widthFactor
            Next

            Dim addressDataTabs() As Single = {30, 90, 120}
            widthFactor = (.ClientBound.Width / 158)
            For i = 0 To addressDataTabs.Length - 1
                addressDataTabs(i) *= widthFactor
            Next


            Dim fontReference = .Font
            Dim fontBig = New Font("Arial", 16, FontStyle.Bold)
            .Font = fontBig

            'Printing the header
            .OutTextRow(g, $"{My.Resources.OrderListRessource.HALFENHDBOrderList}")
            ' The previous font is restored before the big one is disposed, so PageFrame never
            ' keeps a disposed font.
            .Font = fontReference
            fontBig.Dispose()
            .Row += 1
            .LineRow(g)

            'Printing the addressdata
            DrawAddressData(g, addressDataTabs)

            'Drawing the table header of the Positions
            DrawPositionsTableHeader(g, accessoryTabs)

            While m_elementIndex < Elements.Count
                Dim element = Elements(m_elementIndex)

                'Drawing the position and the solid line if the position is different from the actual position.
                If Not actualPosition.Equals(element.Position) Then
                    If Not first Then .LineRow(g, 0.125, DashStyle.Dot, Color.Gray)
                    .OutTextRow(g, element.Position, False)
                    actualPosition = element.Position
                End If

                'Drawing the count and the element
                .OutTextRowf(g, $"</TAB[{(accessoryTabs(0) + 5):0}]/>{element.Count}", False)
                ' The marking ends the row only when the element has no accessories; otherwise the
                ' first accessory is written on the same row at the third tab, and each accessory
                ' then ends its own row.
                .OutTextRowf(g, $"</TAB[{accessoryTabs(1):0}]/>{element.Marking}", element.Accessories.Count = 0)

                ' Each accessory is tested against the three interfaces separately. An accessory
                ' of any other type prints nothing, and one that implements several of them prints
                ' one row for each.
                For Each accessory In element.Accessories
                    If TypeOf accessory Is IAccessorySpacer Then
                        .OutTextRowf(g, $"</TAB[{accessoryTabs(2):0}]/>{DirectCast(accessory, IAccessorySpacer).Count} x {DirectCast(accessory, IAccessorySpacer).Marking}")
                    End If
                    If TypeOf accessory Is IAccessoryClampingBracket Then
                        .OutTextRowf(g, $"</TAB[{accessoryTabs(2):0}]/>{DirectCast(accessory, IAccessoryClampingBracket).Count} x {DirectCast(accessory, IAccessoryClampingBracket).Marking}")
                    End If
                    If TypeOf accessory Is IAccessoryInfoText Then
                        .OutTextRowf(g, $"</TAB[{accessoryTabs(2):0}]/>{DirectCast(accessory, IAccessoryInfoText).Text}")
                    End If
                Next

                first = False
                ' The index moves on before the page-end test, so the test can tell whether
                ' elements remain. With SIA images, the page is closed once the rows left are at
                ' most heightImage / HeightRow + HeightRow; with HeightRow 5 that is 30 / 5 + 5 =
                ' 11. Without SIA images, the page closes when fewer than two rows remain.
                m_elementIndex += 1

                'Completing the page if the list contains SIA components which should be printed or if the end of the page is nearer than 2 rows.
                If (m_listContainsSIA AndAlso ((.RowDistanceToPageEnd() <= heightImage / .HeightRow + .HeightRow)) Or
                        (.RowDistanceToPageEnd() < 2)) Then 'page full + Überlauf

                    ' Bild ausgeben 
                    If (.PageOfRow(.Row) = Page) Then
                        ' The images are drawn only when the page being closed is the requested
                        ' Page. imagePrinting then stops the call after the loop from drawing them
                        ' a second time.
                        printImage(g, Page, heightImage)
                        imagePrinting = True
                    End If

                    ' After the last element no new page is started, so no page is left holding
                    ' only a header. Resetting first suppresses the dotted rule above the first
                    ' group on the new page.
                    If m_elementIndex < Elements.Count Then
                        .NewPage()
                        DrawPositionsTableHeader(g, accessoryTabs)
                        first = True
                    End If
                End If
            End While

            ' Covers the page the list ends on when that page was not closed inside the loop;
            ' printImage itself does nothing when the list has no SIA elements.
            If Not imagePrinting Then printImage(g, Page, heightImage)

        End With


    End Sub

    ''' <summary>
    ''' Writes the four column titles in bold on one row at the scaled tabs, then advances a row and
    ''' draws a rule; Tabs must hold at least three entries.
    ''' </summary>
    Private Sub DrawPositionsTableHeader(g As Graphics, Tabs As Single())
        With PageFrame
            .OutTextRowf(g, $"</BOLD/{My.Resources.OrderListRessource.Pos}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(0):0}]/></BOLD/{My.Resources.OrderListRessource.Count}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(1):0}]/></BOLD/{My.Resources.OrderListRessource.Description}/>", False)
            .OutTextRowf(g, $"</TAB[{Tabs(2):0}]/></BOLD/{My.Resources.OrderListRessource.Accessories}/>", False)
            .Row += 1
            .LineRow(g)
        End With
    End Sub

    ''' <summary>
    ''' Lays out label and value pairs: a label at the margin, its value at AddressTabs(0), a second
    ''' label at AddressTabs(1) and its value at AddressTabs(2). Rules separate the list data, the
    ''' company data and the two-column delivery block, and two blank rows are left before the
    ''' table.
    ''' </summary>
    Private Sub DrawAddressData(g As Graphics, AddressTabs As Single())
        With PageFrame
            .OutTextRowf(g, $"{My.Resources.OrderListRessource.ListNo}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.ListNo}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(1):0}]/>{My.Resources.OrderListRessource.DrawingNo}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(2):0}]/>{AddressData.DrawingNo}", False)

            .Row += 1
            .LineRow(g)

            .OutTextRowf(g, $"{My.Resources.OrderListRessource.Company}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Company.Name}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(1):0}]/>{My.Resources.OrderListRessource.PersonInCharge}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(2):0}]/>{AddressData.Company.Person}", False)

            .Row += 1
            .OutTextRowf(g, $"{My.Resources.OrderListRessource.Street}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Company.Street}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(1):0}]/>{My.Resources.OrderListRessource.PhoneNo}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(2):0}]/>{AddressData.Company.Phone}", False)

            .Row += 1
            .OutTextRowf(g, $"{My.Resources.OrderListRessource.PostalCode}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Company.PostalCode}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(1):0}]/>{My.Resources.OrderListRessource.TelefaxNo}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(2):0}]/>{AddressData.Company.Fax}", False)

            .Row += 1
            .LineRow(g)

            .OutTextRowf(g, $"{My.Resources.OrderListRessource.DeliveryAddress}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Delivery.Name}", False)

            .Row += 1
            .OutTextRowf(g, $"{My.Resources.OrderListRessource.Street}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Delivery.Street}", False)

            .Row += 1
            .OutTextRowf(g, $"{My.Resources.OrderListRessource.PostalCode}", False)
            .OutTextRowf(g, $"</TAB[{AddressTabs(0):0}]/>{AddressData.Delivery.PostalCode}", False)

            .Row += 1
            .LineRow(g)

            .Row += 2

        End With
    End Sub

    ''' <summary>
    ''' Printing the SIA images
    ''' </summary>
    Private Sub printImage(g As Graphics, Page As Integer, height As Double)

        If m_listContainsSIA Then
            'Bild ausgeben
            Dim width = PageFrame.ClientBound.Width / 3
            ' Moves the current row so that the caption rows and the images end at the client
            ' bottom: Bottom - height - 3 rows, for example 280 - 30 - 3 * 5 = 235.
            PageFrame.SetRowAtCurrentY(PageFrame.ClientBound.Bottom - height - (3 * PageFrame.HeightRow))
            PageFrame.LineRowPage(g)
            PageFrame.OutTextRowf(g, $"</BOLD/{My.Resources.OrderListRessource.StudLayout}({My.Resources.OrderListRessource.CrossSection}):/>")
            PageFrame.OutTextRow(False)
            ' The three captions sit at thirds of the client width, matching the x positions of
            ' the images drawn below.
            PageFrame.OutTextRowf(g, $"</TAB/{width * 0}/>{My.Resources.OrderListRessource.HDBShearRail}</TAB/{width * 1}/>{My.Resources.OrderListRessource.RISSStudRail}</TAB/{width * 2}/>{My.Resources.OrderListRessource.CombinationHDBEuropilz}")
            ' The two caption rows are taken off the image height, so with HeightRow 5 the
            ' pictures are drawn 30 - 10 = 20 high.
            height -= 2 * PageFrame.HeightRow

            Dim stream0 = getImageStream("SIA.OrderList.0.jpg")
            Dim stream1 = getImageStream("SIA.OrderList.1.jpg")
            Dim stream2 = getImageStream("SIA.OrderList.2.jpg")
            Dim img0 = Image.FromStream(stream0)
            Dim img1 = Image.FromStream(stream1)
            Dim img2 = Image.FromStream(stream2)


            ' Each picture keeps its aspect ratio at the reduced height: a 400 x 200 image drawn
            ' 20 high becomes 40 wide and starts at the left edge of its third.
            Dim w As Single = height * (img0.Width / img0.Height)
            Dim x As Single = PageFrame.ClientBound.Left + (width * 0)
            g.DrawImage(img0, x, PageFrame.Current.Y, w, CSng(height))
            w = height * (img1.Width / img1.Height)
            x = PageFrame.ClientBound.Left + (width * 1)
            g.DrawImage(img1, x, PageFrame.Current.Y, w, CSng(height))
            w = height * (img2.Width / img2.Height)
            x = PageFrame.ClientBound.Left + (width * 2)
            g.DrawImage(img2, x, PageFrame.Current.Y, w, CSng(height))

            ' The images are disposed before their streams, because GDI+ needs the source stream
            ' open for as long as an image loaded with Image.FromStream is in use.
            img0.Dispose()
            img1.Dispose()
            img2.Dispose()
            stream0.Dispose()
            stream1.Dispose()
            stream2.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Ermittelt den Inputstream eines Embedded Ressource.
    ''' </summary>
    Private Function getImageStream(ByVal file As String) As Stream
        ' The resource name is the assembly's simple name, meaning the text of FullName before the
        ' first comma, followed by the file name. For example, "Printing" and
        ' "SIA.OrderList.0.jpg" give "Printing.SIA.OrderList.0.jpg".
        Dim baseName = GetType(PagePrintingOrderList).Assembly.FullName.Split(","c)(0).Trim
        Dim resourceName = String.Format("{0}.{1}", baseName, file)
        Return GetType(PagePrintingOrderList).Assembly.GetManifestResourceStream(resourceName)
    End Function

End Class
