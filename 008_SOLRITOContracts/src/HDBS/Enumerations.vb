' Enumerations for HDBS input. EAnchorInputOption is a Flags enum of powers of two that can be
' combined, so AutoA Or InputB gives 17.
Namespace HDBS
Public Enum EMaterialTransversReinforcement
    GreaterOrEqual20Percent
    GreaterOrEqual50Percent
End Enum


<Flags>
Public Enum EAnchorInputOption
    AutoA = 1
    InputA = 2
    AutoB = 4
    BLikeA = 8
    InputB = 16
End Enum


Public Enum EAnchorAlignment
    Plumb
    Parallel
End Enum


Public Enum ESupportType
    EndSupport
    IntermediatesSupports
End Enum

Public Enum EShearReinforcementInputType
    Calculation
    InputAswReq
    InputVd
End Enum
End Namespace
