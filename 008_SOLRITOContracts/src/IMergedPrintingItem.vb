' Printable item that receives a service container and is set up through Init with a position,
' subject, options and page frame. Print matches the PrintDocument.PrintPage handler signature.
Imports System.Drawing.Printing

Public Interface IMergedPrintingItem
    Property ServiceContainer As IApplicationService
    Sub Init(ByVal position As IPosition, ByVal subject As EPrintSubject, ByVal options As IPrintOption, ByVal pageFrame As SellaVia.PageFrame)
    Sub Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)

End Interface
