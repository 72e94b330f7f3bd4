''' <summary>
''' Bit flags for the edges of a cell, combined with Or.
''' </summary>
<Flags()>
Friend Enum EFrameCell
    none = 0
    left = 1
    right = 2
    top = 4
    bottom = 8
End Enum
