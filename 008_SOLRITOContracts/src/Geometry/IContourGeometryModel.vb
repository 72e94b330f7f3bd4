' A minimal contract for any type that exposes a polygon contour.
Imports SellaVia.Math

Namespace Geometry
Public Interface IContourGeometryModel
    ReadOnly Property Contour() As IPolygon
End Interface
End Namespace
