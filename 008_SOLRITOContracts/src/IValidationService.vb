Imports System.ComponentModel


''' <summary> The meat of Validationpart(s) </summary>
Public Interface IValidationService
    Inherits IAttachableService(Of IValidationServiceFocusListener)
    Inherits IAttachableService(Of IValidationServiceMessageListener)
    Inherits IValidationServiceFocusListener
    Inherits SellaVia.Common.IView
    Inherits IService

    ''' <summary> refresh messages </summary>
    Sub refresh()

    ''' <summary> If True no errormessage are present from which blocking could be expected </summary>
    ReadOnly Property IsSuccess As Boolean

    ''' <summary> True if messages exits with the warning flag </summary>
    ReadOnly Property HasWarnings As Boolean

    ''' <summary> All messages with satisfied conditions and receiptions </summary>
    ReadOnly Property Messages As IEnumerable(Of IValidationMessage)

    ''' <summary> Lets you know whether the service has been activated via user preferences. </summary>
    ''' <returns></returns>
    Property Enabled As Boolean

    ''' <summary>
    ''' Counterpart of RemoveExternalMessage; the message arrives already built, with its own
    ''' ID, Type and Text.
    ''' </summary>
    Sub AddExternalMessage(validationMessage As IValidationMessage)

    ''' <summary>
    ''' Takes an IValidationMessage like AddExternalMessage; how a match is found is left to the
    ''' implementation.
    ''' </summary>
    Sub RemoveExternalMessage(validationMessage As IValidationMessage)

End Interface

''' <summary>
''' Attached separately from focus listeners, since the service inherits IAttachableService once
''' for each listener type.
''' </summary>
Public Interface IValidationServiceMessageListener
    Inherits IServiceListener
    ''' <summary> changed messages triggers </summary>
    Sub OnMessageChanged(sender As Object, args As EventArgs)

End Interface

''' <summary>
''' The service itself inherits this interface, so it also handles focus changes. sender is
''' ByRef, so an implementation that assigns to it changes the caller's variable.
''' </summary>
Public Interface IValidationServiceFocusListener
    Inherits IServiceListener
    ''' <summary> focus change will be handled </summary>
    Sub OnFocusChanged(ByRef sender As Object, propertyName As String)

End Interface
