' A circular column model that adds d and Radius to the column geometry.
Imports SellaVia.Math

Namespace Geometry
Public Interface IColumnCircleModel
    Inherits IColumnGeometryModel
   
    ReadOnly Property d() As Double

    ReadOnly Property Radius() As Double

End Interface
End Namespace
