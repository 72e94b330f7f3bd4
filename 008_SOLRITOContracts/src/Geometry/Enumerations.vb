' Enumerations for column shape, location, openings, math direction and dimension identifiers.
' Every member takes default numbering from zero in declaration order. Inserting or reordering
' entries therefore changes the integer value of every later member wherever those values are
' stored or compared.
Namespace Geometry
Public Enum EColumnShape
    Rectangular
    Circular
    Oval
End Enum


Public Enum EMathDirection
    Positive
    Negative
End Enum


Public Enum EColumnLocation
    Internal
    Edge
    Corner
    WallCorner
    WallEnd
End Enum

Public Enum EOpeningType
    ''' <summary>
    ''' Default and Virtual are bracketed because they are Visual Basic keywords.
    ''' </summary>
    [Default]
    Contructive
    [Virtual]

End Enum

Public Enum EOpeningShape
    Rectangular
    Circular
End Enum

Public Enum EOpeningLocation
    Inside
    Outside
    PartlyOutside
End Enum

Public Enum EIdentifier
    ColumnWidth
    ColumnHeight
    ColumnDiameter

    EdgeDistanceHorizontal
    EdgeDistanceVertical

    LengthOfInfluence

    Wallthickness


    u0
    u1
    uOut

    OpeningDistanceHorizontal
    OpeningDistanceVertical

    OpeningWidth
    OpeningHeight
    OpeningDiameter

    SlabTopConcreteCover
    SlabBottomConcreteCover

    EffectiveHeight


    AnchorDistance

    AnchorHeight


    SlabHeight

    ax
    ay
End Enum
End Namespace
