' A rectangular column model with four settable doubles: x, x1, y and y1.
Imports SellaVia.Math

Namespace Geometry
Public Interface IColumnRectangleModel
    Inherits IColumnGeometryModel

    Property x As Double

    Property x1 As Double

    Property y As Double

    Property y1 As Double
End Interface
End Namespace
