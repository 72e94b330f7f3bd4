' A support model with settable slab width, slab height and support depth.
Namespace Geometry
Public Interface ISupportHDBSModel
    Inherits IGeometryModel

    Property SlabWidth() As Double

    Property SlabHeight() As Double

    Property SupportDepth() As Double

End Interface
End Namespace
