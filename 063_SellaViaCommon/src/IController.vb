''' <summary>
''' Holds the current model, forwards its changes (ModelPropertyChanged) as PropertyChanged to the
''' attached views.
''' </summary>
Public Interface IController
    Inherits INotifyPropertyChanged

    ReadOnly Property Name As String
    Property Enabled As Boolean
    Property Model As IModel

    Sub Attach(ByVal view As IView)
    Sub Detach(ByVal view As IView)
    Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    Sub Refresh()
End Interface
