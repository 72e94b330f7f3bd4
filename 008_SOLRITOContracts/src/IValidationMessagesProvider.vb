' Enumerable validation messages with a Changed event.
Imports SellaVia.Common


Public Interface IValidationMessagesProvider
    Inherits IEnumerable(Of IValidationMessage)

    Event Changed As EventHandler

End Interface
