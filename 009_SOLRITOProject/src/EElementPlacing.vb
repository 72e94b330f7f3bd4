' Placement of an element, either UP or DOWN.
Option Explicit On
Option Infer Off
Public Enum EElementPlacing
    UP
    DOWN
End Enum
