' An internal-corner column with a read-only influence length and wall thickness.
Namespace Geometry
Public Interface IColumnInternalCornerModel
    Inherits IColumnGeometryModel
    ReadOnly Property LengthOfInfluence() As Double
    ReadOnly Property Wallthickness() As Double
End Interface
End Namespace
