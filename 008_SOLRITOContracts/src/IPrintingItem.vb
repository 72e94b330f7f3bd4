Imports System.Drawing

''' <summary>
''' Overloads keeps the inherited Print members of IMergedPrintingItem visible next to this one
''' instead of hiding them. PrintEMF returns its images, which are IDisposable.
''' </summary>
Public Interface IPrintingItem
    Inherits IMergedPrintingItem

    ''' <summary> options of the current printingitem </summary>
    Property PrintOptions As IPrintOption

    ''' <summary> printing subject position </summary>
    Overloads Sub Print(subject As EPrintSubject, position As IPosition, serviceContainer As IApplicationService)

    ''' <summary> Preview subject position </summary>
    Sub Preview(subject As EPrintSubject, position As IPosition, serviceContainer As IApplicationService)


    ''' <summary> Page Setting Dialog to Select Printer and Settings</summary>
    Sub ShowPageSettingDialog()

    ''' <summary> Return all <see cref="Image"/> to Emf Outputpath </summary>
    Function PrintEMF(subject As EPrintSubject, position As IPosition, serviceContainer As IApplicationService) As IList(Of Image)


End Interface
