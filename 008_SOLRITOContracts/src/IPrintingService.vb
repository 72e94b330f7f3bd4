Imports SellaVia.Common
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Drawing
Imports ASFrame.Extensions

''' <summary> A uniform service contract for printing results. </summary>
Public Interface IPrintingService
    Inherits IService
    Inherits IMergedPrintingItem

    ''' <summary> depending on <see cref="IPrintOption"/> You can Prinitng the stated Subject </summary>
    ''' <param name="subject"></param>
    Overloads Sub Print(subject As EPrintSubject)

    ''' <summary> depending on <see cref="IPrintOption"/> You can Preview the stated Subject </summary>
    ''' <param name="subject"></param>
    Sub PreView(subject As EPrintSubject)

    ''' <summary> shows the default Pagefolder Dialog </summary>
    Sub PageSettings()

    ''' <summary> Printingoptions for this option </summary>
    ''' <returns><see cref="IPrintOption"/></returns>
    ReadOnly Property Options As IPrintOption

    ''' <summary> saved the stated Subject like as Emf in the path </summary>
    ''' <param name="subject"></param>
    ''' <param name="path">Outputpath</param>
    ''' <param name="prefix">to distinct between the generated Pictures</param>
    Sub PrintEmf(subject As EPrintSubject, path As String, prefix As String)

    ''' <summary> Print a image </summary>
    ''' <param name="subject">...</param>
    ''' <param name="path">default pictures folder</param>
    Sub PrintImage(subject As EPrintSubject, path As String)

    ''' <summary> Results of printing subject </summary>
    ReadOnly Property ResultPrintImages As IList(Of Image)


    ''' <summary>
    ''' ResultPrintImages holds System.Drawing Image objects, which are IDisposable; images
    ''' dropped from that list without Dispose keep their GDI+ handles until finalization.
    ''' </summary>
    Sub PrintImagesRefresh()

End Interface
