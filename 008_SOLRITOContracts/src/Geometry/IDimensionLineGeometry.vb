' A dimension line with start and end points, a distance, an EIdentifier, an editable flag and a
' Tag typed only as Object.
Imports SellaVia.Math

Namespace Geometry
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IDimensionLineGeometry

    ReadOnly Property ID() As EIdentifier

    ReadOnly Property IsEditable() As Boolean

    ReadOnly Property Start() As Vector2D

    ReadOnly Property [End]() As Vector2D

    ReadOnly Property Distance() As Double

    ReadOnly Property Tag() As Object

End Interface
End Namespace
