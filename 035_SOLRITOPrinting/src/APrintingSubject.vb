Imports SOLRITO.Contracts
Imports SellaVia

''' <summary>
''' Base of the printed subjects (results, parts list, order list). A subject lays out all its
''' rows from row 1 in every Draw; the page frame draws only the rows of the page being printed,
''' and the page of the last row laid out is the subject's page count.
''' </summary>
Friend MustInherit Class APrintingSubject
    Implements IPrintingSubject

    Protected Sub New(printer As Print_PHYSICAL, pageFrame As PageFrame, serviceContainer As IApplicationService)
        Me.Printer = printer
        Me.PageFrame = pageFrame
        Me.ServiceContainer = serviceContainer
    End Sub

    Protected ReadOnly Property Printer As Print_PHYSICAL

    Protected ReadOnly Property PageFrame As PageFrame

    Protected ReadOnly Property ServiceContainer As IApplicationService

    Public Property ColorBlackWhite As Boolean Implements IPrintingSubject.ColorBlackWhite

    Public Property OptimizedForFax As Boolean Implements IPrintingSubject.OptimizedForFax

    ''' <summary>
    ''' The page the row stands on after the last Draw. A part laid out only on its own page (the
    ''' drawing of the results) has moved the row onto that page, so it is counted before it is
    ''' drawn.
    ''' </summary>
    Public ReadOnly Property PageCount As Integer Implements IPrintingSubject.PageCount
        Get
            Return System.Math.Max(1, PageFrame.PageOfRow(PageFrame.Row))
        End Get
    End Property

    Friend MustOverride Sub Draw(g As Graphics, Page As Integer) Implements IPrintingSubject.Draw

End Class
