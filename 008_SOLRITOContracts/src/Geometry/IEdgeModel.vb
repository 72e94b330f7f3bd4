' A settable edge with r, an angle and a Positive or Negative direction.
Imports SellaVia.Math

Namespace Geometry
Public Interface IEdgeModel
    Property r() As Double

    Property Angle() As Double

    Property Direction() As EMathDirection
End Interface
End Namespace
