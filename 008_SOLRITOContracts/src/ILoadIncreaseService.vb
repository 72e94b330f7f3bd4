' Service exposing the active load-increase provider and raising property-change notifications.
Imports System.ComponentModel
Imports SellaVia.Common

Public Interface ILoadIncreaseService
    Inherits IService
    Inherits INotifyPropertyChanged

#Region "Properties"
    ReadOnly Property LoadIncreaseProvider As ILoadIncreaseProvider
#End Region

End Interface
