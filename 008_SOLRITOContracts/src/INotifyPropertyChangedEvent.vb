' Declares the handler signature for events that pass NotifyInformationEventArgs.
Imports SellaVia.Math

Public Delegate Sub NotifyInformationEventHandler(ByVal sender As Object, args As NotifyInformationEventArgs)
