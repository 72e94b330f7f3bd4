' An HEB profile placed by insert point, unit direction and length, with its section values and
' contour.
Imports SellaVia.Math
Namespace Geometry
Public Interface IHEBProfile3DGeometry

    ReadOnly Property InsertPoint As Vector2D

    ReadOnly Property Direction As UnitVector2D

    ReadOnly Property Length As Double

    ReadOnly Property ProfileValues As IHEBProfileValues

    ReadOnly Property Contour As IPolygon

End Interface
End Namespace
