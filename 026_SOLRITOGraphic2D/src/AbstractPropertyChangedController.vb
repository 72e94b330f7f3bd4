' Base for controllers that announce property changes: subclasses call firePropertyChangedEvent to
' raise PropertyChanged with themselves as sender.
Imports System.ComponentModel

Public MustInherit Class AbstractPropertyChangedController
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Protected Sub firePropertyChangedEvent(ByVal args As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

End Class
