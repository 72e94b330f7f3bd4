Imports SellaVia.Common

Public Interface IRequesting
    ''' <summary>
    ''' Declared with a parameter list, so VB generates the RequestingEventHandler delegate
    ''' implicitly.
    ''' </summary>
    Event Requesting(sender As Object, e As RequestEventArgs)
    'context sensitive information could be asked for. This is passed in achieved class

End Interface
