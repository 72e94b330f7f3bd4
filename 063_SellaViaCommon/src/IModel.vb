''' <summary>
''' A model that a controller hands to its views; its changes reach them through PropertyChanged.
''' </summary>
Public Interface IModel
    Inherits INotifyPropertyChanged
End Interface
