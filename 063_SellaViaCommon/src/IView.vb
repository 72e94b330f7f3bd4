''' <summary>
''' A view attached to an IController receives the controller's property changes here.
''' </summary>
Public Interface IView
    Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
End Interface
