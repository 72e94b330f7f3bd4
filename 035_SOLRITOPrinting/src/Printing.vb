Imports System.Drawing.Imaging
Imports System.IO
Imports SOLRITO.Contracts
Imports ASFrame.Extensions

''' <summary>
''' The program's printing service: prints, previews and saves as page images the results of the
''' current position (the model of the view controller), the parts list or the order list, all
''' through one PrintingItem, made on first use. Merged printing (028) hands its own print
''' document's pages to the same item through Init and Print(sender, e). PrintingFactory
''' registers it.
''' </summary>
Public Class Printing
    Implements IPrintingService

    Private m_item As PrintingItem
    Private m_serviceContainer As IApplicationService
    Private ReadOnly m_images As New List(Of Image)

    Private ReadOnly Property Item As PrintingItem
        Get
            If m_item Is Nothing Then m_item = New PrintingItem With {.ServiceContainer = m_serviceContainer}
            Return m_item
        End Get
    End Property

    Public Sub OnApplicationServiceLoadFinished(sender As IApplicationService) Implements IService.OnApplicationServiceLoadFinished
        ServiceContainer = sender
    End Sub

    Public Property ServiceContainer As IApplicationService Implements IMergedPrintingItem.ServiceContainer
        Get
            Return m_serviceContainer
        End Get
        Set(value As IApplicationService)
            m_serviceContainer = value
            If m_item IsNot Nothing Then m_item.ServiceContainer = value
        End Set
    End Property

    Public ReadOnly Property Options As IPrintOption Implements IPrintingService.Options
        Get
            Return Item.PrintOptions
        End Get
    End Property

    ''' <summary>
    ''' The page images of the last PrintImagesRefresh.
    ''' </summary>
    Public ReadOnly Property ResultPrintImages As IList(Of Image) Implements IPrintingService.ResultPrintImages
        Get
            Return m_images
        End Get
    End Property

    Public Overloads Sub Print(subject As EPrintSubject) Implements IPrintingService.Print
        Item.Print(subject, CurrentPosition, ServiceContainer)
    End Sub

    Public Sub PreView(subject As EPrintSubject) Implements IPrintingService.PreView
        Item.Preview(subject, CurrentPosition, ServiceContainer)
    End Sub

    Public Sub PageSettings() Implements IPrintingService.PageSettings
        Item.ShowPageSettingDialog()
    End Sub

    ''' <summary>
    ''' Saves every page as an EMF file prefix1.emf, prefix2.emf, ... in the folder path.
    ''' </summary>
    Public Sub PrintEmf(subject As EPrintSubject, path As String, prefix As String) Implements IPrintingService.PrintEmf
        Dim pages = Item.PrintEMF(subject, CurrentPosition, ServiceContainer)
        For i As Integer = 0 To pages.Count - 1
            pages(i).Save(IO.Path.Combine(path, $"{prefix}{i + 1}.emf"), ImageFormat.Emf)
            pages(i).Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Saves the pages as images in the format of the file's extension (png, jpg, gif or emf):
    ''' the first page under the file name, each further page n with "_n" before the extension.
    ''' </summary>
    Public Sub PrintImage(subject As EPrintSubject, path As String) Implements IPrintingService.PrintImage
        Dim pages = Item.PrintEMF(subject, CurrentPosition, ServiceContainer)
        Dim format As ImageFormat
        Select Case IO.Path.GetExtension(path).ToLowerInvariant()
            Case ".jpg", ".jpeg" : format = ImageFormat.Jpeg
            Case ".gif" : format = ImageFormat.Gif
            Case ".emf" : format = ImageFormat.Emf
            Case Else : format = ImageFormat.Png
        End Select
        For i As Integer = 0 To pages.Count - 1
            Dim file = If(i = 0, path, IO.Path.Combine(IO.Path.GetDirectoryName(path), $"{IO.Path.GetFileNameWithoutExtension(path)}_{i + 1}{IO.Path.GetExtension(path)}"))
            pages(i).Save(file, format)
            pages(i).Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Renders the results of the current position again into ResultPrintImages, disposing the
    ''' images held before.
    ''' </summary>
    Public Sub PrintImagesRefresh() Implements IPrintingService.PrintImagesRefresh
        For Each image In m_images
            image.Dispose()
        Next
        m_images.Clear()
        m_images.AddRange(Item.PrintEMF(EPrintSubject.Results, CurrentPosition, ServiceContainer))
    End Sub

    ''' <summary>
    ''' Prepares the item to draw the subject of the position into a foreign print document with
    ''' the given options and page frame; Print then draws one page each call.
    ''' </summary>
    Public Sub Init(position As IPosition, subject As EPrintSubject, options As IPrintOption, pageFrame As SellaVia.PageFrame) Implements IMergedPrintingItem.Init
        Item.Init(position, subject, options, pageFrame)
    End Sub

    Public Overloads Sub Print(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Implements IMergedPrintingItem.Print
        Item.Print(sender, e)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each image In m_images
            image.Dispose()
        Next
        m_images.Clear()
    End Sub

    ''' <summary>
    ''' The position the view controller shows.
    ''' </summary>
    Private ReadOnly Property CurrentPosition As IPosition
        Get
            Return TryCast(TryCast(ServiceContainer?.GetService(Of IViewController)(), SellaVia.Common.IController)?.Model, IPosition)
        End Get
    End Property

End Class
