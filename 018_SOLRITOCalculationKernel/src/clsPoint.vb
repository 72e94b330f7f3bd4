' A point type that adds no members of its own to PointD.
Imports SellaVia.Math

Public Class clsPoint
    Inherits PointD

End Class
