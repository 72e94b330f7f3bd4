''' <summary>
''' Sense of rotation for arc sections, either Positive or Negative.
''' </summary>
Friend Enum EMathDirection
    Positive = 0
    Negative = 1
End Enum
