' The plan geometry bundle for the slab, the column and the arrangement.
Imports SellaVia.Math

Namespace Geometry
Public Interface IPlanGeometry

    ReadOnly Property Slab() As ISlabPlanGeometry

    ReadOnly Property Column() As IColumnPlanGeometry

    ReadOnly Property Arrangement() As IArrangementPlanGeometry

End Interface
End Namespace
