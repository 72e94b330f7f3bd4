' A column outline for the plan, expandable in a property grid.
Imports SellaVia.Math

Namespace Geometry
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
Public Interface IColumnPlanGeometry
    ReadOnly Property Contour As IPolygon
End Interface
End Namespace
