' A wall-end column; unlike the internal-corner model, both of its values are settable.
Imports SellaVia.Math
Namespace Geometry
Public Interface IColumnWallendModel
    Inherits IColumnGeometryModel

    Property LengthOfInfluence() As Double

    Property Wallthickness() As Double

End Interface
End Namespace
