' Column contract exposing one writable IsAutoInfluence flag, with property-change notification
' inherited from INotifyPropertyChanged.
Imports System.ComponentModel

Public Interface IColumn
    Inherits INotifyPropertyChanged

    Property IsAutoInfluence As Boolean

End Interface
