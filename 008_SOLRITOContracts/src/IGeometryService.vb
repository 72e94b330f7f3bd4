' Service exposing the current 3D geometry and raising property-change notifications.
Imports SOLRITO.Contracts.Geometry
Imports SellaVia.Common
Imports System.ComponentModel

Public Interface IGeometryService
    Inherits IService
    Inherits INotifyPropertyChanged
    ReadOnly Property Geometry3D As IGeometry3D
End Interface
