' The slab plan: its contour and the plan geometry of each opening.
Imports SellaVia.Math

Namespace Geometry
Public Interface ISlabPlanGeometry
    ReadOnly Property Contour() As IPolygon
    ReadOnly Property Openings() As List(Of IOpeningPlanGeometry)


End Interface
End Namespace
