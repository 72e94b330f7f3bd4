' A slab support model with settable width, height, support depth and a slab-width option.
Namespace Geometry
Public Interface ISlabSupportGeometryModel
    Inherits IGeometryModel

    Property SlabWidth() As Double

    Property SlabHeight() As Double

    Property SupportDepth() As Double

    Property SlabWidthOption() As ESlabWidthOption

End Interface
End Namespace
