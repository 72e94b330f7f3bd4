' Merged-printing service that shows output with or without preview and can cancel progress. It
' reports information messages and progress through start, changed and end events.
Imports SellaVia.Common

Public Interface IMergedPrintingService
    Inherits IService

    Event InformationChanged As NotifyInformationEventHandler
    Event ProgressStart As EventHandler
    Event ProgressChanged As System.ComponentModel.ProgressChangedEventHandler
    Event ProgressEnd As EventHandler

    Sub Show(ByVal withPreview As Boolean, ByVal paramter As Object)
    Sub CancelProgress()

End Interface
