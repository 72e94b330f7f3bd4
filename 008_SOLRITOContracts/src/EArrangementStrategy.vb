''' <summary>
''' How the lattice girders (FDB II) of a position are arranged: by the arrangement rule, or with
''' the places near the column taken first.
''' </summary>
Public Enum EArrangementStrategy
    ByArrangementRule
    LocalPrioritized
End Enum
