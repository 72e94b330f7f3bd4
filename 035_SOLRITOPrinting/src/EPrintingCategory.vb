''' <summary>
''' Printing categories with fixed integer values from 0 to 3.
''' </summary>
Public Enum EPrintingCategory
    HDB = 0
    FDB = 1
    HDB_S = 2
    HDB_Z = 3
End Enum
