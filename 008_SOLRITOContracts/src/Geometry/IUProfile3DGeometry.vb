' Like the HEB profile but without section values: insert point, unit direction, length and
' contour.
Imports SellaVia.Math
Namespace Geometry
Public Interface IUProfile3DGeometry

    ReadOnly Property InsertPoint As Vector2D

    ReadOnly Property Direction As UnitVector2D

    ReadOnly Property Length As Double

    ReadOnly Property Contour As IPolygon

End Interface
End Namespace
