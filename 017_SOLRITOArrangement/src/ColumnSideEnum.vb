''' <summary>
''' Combinable column sides: each value is its own bit, so Left Or Top equals 5.
''' </summary>
<Flags>
Friend Enum ColumnSideEnum As Short
    Left = 1
    Right = 2
    Top = 4
    Bottom = 8
End Enum
