' A polygon held as a list of 2D points, expandable in a property grid.
Imports SellaVia.Math

Namespace Geometry
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IPolygon
    ReadOnly Property Points() As List(Of Vector2D)
End Interface
End Namespace
