''' <summary>
''' A result with Left and Right sides, each holding the Doubles sa and sb.
''' </summary>
Public Interface IResultHDBS
    ReadOnly Property Left As IResultHDBSValues
    ReadOnly Property Right As IResultHDBSValues
End Interface

Public Interface IResultHDBSValues
    ReadOnly Property sa As Double
    ReadOnly Property sb As Double
End Interface
