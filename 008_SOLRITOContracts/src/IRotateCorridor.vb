' A corridor extended by a midpoint, a radius, a start angle and an end angle.
Imports ASFrame.Extensions
Imports SellaVia.Measurement
Imports SellaVia.Math


Public Interface IRotateCorridor
    Inherits ICorridor

    Property Midpoint As Vector2D

    Property Radius As Double

    Property StartAngle As Double

    Property EndAngle As Double

End Interface
